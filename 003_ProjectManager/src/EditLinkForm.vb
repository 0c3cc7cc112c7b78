' Dialog for editing a single link, either typed as a web address or chosen as a file; LinkText
' carries the value in and out.
Imports System.Windows.Forms

Public Class EditLinkForm
    Public Property LinkText As String = Nothing

    Private Sub EditItemForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ToolTipCtlr As New ToolTip()

        ToolTipCtlr.SetToolTip(txtLinkPath, "Enter a web address or browse for a file.")
        txtLinkPath.Text = LinkText
        ' Setting Text above raises TextChanged, which enables Save, so Save is disabled
        ' afterwards and stays off until the user edits.
        btnSave.Enabled = False

    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs) Handles txtLinkPath.TextChanged
        btnSave.Enabled = True
        LinkText = txtLinkPath.Text
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnSave.MouseEnter, btnLinkBrowse.MouseEnter, btnCancel.MouseEnter
        DirectCast(sender, Button).BackgroundImage = My.Resources.Highlight
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnSave.MouseLeave, btnLinkBrowse.MouseLeave, btnCancel.MouseLeave
        DirectCast(sender, Button).BackgroundImage = Nothing
    End Sub

    Private Sub btnLinkBrowse_Click(sender As Object, e As EventArgs) Handles btnLinkBrowse.Click
        Dim dialog As New OpenFileDialog()
        Dim result = dialog.ShowDialog()
        If result = DialogResult.OK Then
            ' This goes through TextChanged, so a chosen file also updates LinkText and enables
            ' Save.
            txtLinkPath.Text = dialog.FileName
        End If
    End Sub

End Class
