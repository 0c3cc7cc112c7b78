''' <summary>
''' Dialog that shows the given text in a read-only, scrollable box.
''' </summary>
Public Class frmErrorMessage

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Matches the designer's CancelButton, so Esc and Close return the same result.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Public Sub New(ByVal errText As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.txtMessage.Text = errText
    End Sub


    ''' <summary>
    ''' Hover shows the highlight image, and MouseLeave clears it.
    ''' </summary>
    Private Sub btn_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.MouseEnter
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
    End Sub


    Private Sub btn_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
    End Sub
End Class
