Namespace ObraVan
Partial Public Class frmSmartFindBingAjax
    Inherits Form

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'frmSmartFindBingAjax
        '
        Me.ClientSize = New System.Drawing.Size(284, 261)
        Me.DoubleBuffered = True
        Me.Name = "frmSmartFindBingAjax"
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
