''' <summary>
''' A form that only runs its designer setup and has no other code.
''' </summary>
Friend Class frmTestBingStuff

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
