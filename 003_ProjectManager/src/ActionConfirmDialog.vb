''' <summary>
''' Asks the user before a triggered item's action goes to the container: the action (e.g. "Create
''' New Job", "Send Email") and the item that triggered it. OK lets the action go, Cancel skips it.
''' </summary>
Public Class ActionConfirmDialog
    Public Property ItemTriggered As ItemBase = Nothing
    Public Property ActionDescription As String = String.Empty

    Private Sub ActionConfirmDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = ActionDescription
        btnOK.Text = ActionDescription
        Dim label As String = If(ItemTriggered Is Nothing, String.Empty, ItemTriggered.ILabel)
        lblMessage.Text = String.Format("'{0}' is now ready.  {1}?", label, ActionDescription)
    End Sub

    Private Sub btn_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.MouseEnter, btnCancel.MouseEnter
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
    End Sub

    Private Sub btn_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.MouseLeave, btnCancel.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
    End Sub
End Class
