' Lets the user edit an email item's recipients, template and sent flag, and send it through the
' project manager control. Templates are loaded when the form activates, and the chosen template's
' sender, subject and HTML body are shown as a preview. Each address box is paired with a checkbox
' that adds or removes the customer's address, and Ignore flags stop those programmatic changes
' from re-triggering the paired handlers. Sending posts an interop message tagged with a fresh id.
' A reply carrying that id and the word "success" marks the item sent and saves it.
Imports System.Text.RegularExpressions

Public Class EditEmailDialog
    Private loadedCustomerEmail As Object = False
    Private mCustomerEmail As Object = String.Empty
    Private Templates As DataTable = Nothing
    ''' <summary>
    ''' Guard flags that are set around programmatic control changes so the matching handlers exit
    ''' at once instead of rewriting text or enabling Save.
    ''' </summary>
    Private IgnoreCheckChanged As Object = False
    Private IgnoreTextChanged As Object = False
    Private IgnoreSelectedIndexChanged As Object = False
    ''' <summary>
    ''' Id of the send request still waiting for a reply. It starts empty, so replies are only
    ''' accepted after btnSend_Click assigns a new id.
    ''' </summary>
    Private MyMsgId As Guid = New Guid
    ''' <summary>
    ''' Becomes True after the first template load, so later activations skip reloading.
    ''' btnEditTemplates_Click clears it so the next activation refreshes the list.
    ''' </summary>
    Private IgnoreActivated As Object = False
    Public Item As EmailItem
    Public WithEvents PMC As ProjectManagerControl = Nothing
    Public Subject As String = String.Empty
    ''' <summary>
    ''' Lets the caller know the item was saved here even if the dialog is cancelled afterwards.
    ''' </summary>
    Public SavedItemInDialog = False 'True if email dialog saved a previously unsaved item

#Region " Properties "
    ''' <summary>
    ''' Lazily reads the customer's address once per dialog. The flag is set before the lookup, so a
    ''' missing record or an empty CEMail leaves an empty string that is never retried.
    ''' </summary>
    Private ReadOnly Property CustomerEmail() As String
        Get
            If Not loadedCustomerEmail Then
                loadedCustomerEmail = True
                'Load customer email from customer record
                If Item IsNot Nothing AndAlso Item.DL IsNot Nothing AndAlso Item.ParentProject IsNot Nothing _
                AndAlso Item.ParentProject.ProjItem.CustomerId <> Guid.Empty Then
                    Dim row As DataRow = Item.DL.GetSingleCustomerRecord(Item.ParentProject.ProjItem.CustomerId)
                    If row IsNot Nothing AndAlso Not String.IsNullOrEmpty(row("CEMail").ToString) Then
                        mCustomerEmail = row("CEMail").ToString
                    End If
                End If
            End If
            Return mCustomerEmail
        End Get
    End Property
#End Region

#Region " Private Subs "
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        UpdateItem()
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub UpdateItem()
        ' Copies the controls back into the item. The subject goes to the dialog's own Subject
        ' field, not to the item.
        Item.TemplateId = cmbEmailTemplates.SelectedValue
        Item.Sent = chkSent.Checked
        Item.ToAddress = txtTo.Text
        Item.CC = txtCC.Text
        Item.BCC = txtBCC.Text
        Subject = txtSubject.Text
    End Sub
    Private Sub btn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnSend.MouseEnter, btnEditTemplates.MouseEnter, btnSave.MouseEnter, btnCancel.MouseEnter
        DirectCast(sender, Button).BackgroundImage = My.Resources.Highlight
    End Sub
    Private Sub btn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnSend.MouseLeave, btnEditTemplates.MouseLeave, btnSave.MouseLeave, btnCancel.MouseLeave
        DirectCast(sender, Button).BackgroundImage = Nothing
    End Sub
    Private Sub EditEmailDialog_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires whenever the form regains focus, so IgnoreActivated limits reloading to
        ' the first time and to the return from the template editor.
        If IgnoreActivated OrElse Item Is Nothing OrElse Item.DL Is Nothing Then Exit Sub

        'Get available email templates
        Templates = Item.DL.GetEmailTemplates()

        'Show available email templates
        IgnoreSelectedIndexChanged = True
        If Templates Is Nothing OrElse Templates.Rows.Count = 0 Then
            cmbEmailTemplates.DataSource = Nothing
            cmbEmailTemplates.DisplayMember = String.Empty
            cmbEmailTemplates.ValueMember = String.Empty
            cmbEmailTemplates.SelectedItem = Nothing
            ' The item names a template that can no longer be shown, so Save is enabled to let
            ' that change be stored.
            If Item.TemplateId <> Guid.Empty Then btnSave.Enabled = True
        Else
            cmbEmailTemplates.DataSource = Templates
            cmbEmailTemplates.DisplayMember = "TemplateName"
            cmbEmailTemplates.ValueMember = "Id"
            If Item.TemplateId <> Guid.Empty Then
                'Seek to current template
                Dim row As DataRow, found As Boolean = False
                ' Walks the bound DataRowView items to find the row whose Id equals the item's
                ' stored template.
                For Each rowView As DataRowView In cmbEmailTemplates.Items
                    row = rowView.Row
                    If row IsNot Nothing AndAlso CType(row("Id"), Guid) = Item.TemplateId Then
                        cmbEmailTemplates.SelectedItem = rowView
                        found = True
                        Exit For
                    End If
                Next
                ' The stored template no longer exists. Selecting the first one differs from what
                ' the item holds, so the dialog counts as changed.
                If Not found Then 'Not found, use first
                    cmbEmailTemplates.SelectedIndex = 0
                    btnSave.Enabled = True
                End If
            Else
                'Use first
                cmbEmailTemplates.SelectedIndex = 0
                btnSave.Enabled = True
            End If
        End If
        IgnoreSelectedIndexChanged = False

        ' Called directly because the selection handler was suppressed during binding.
        DisplayTemplateData()

        IgnoreActivated = True
    End Sub
    Private Sub EditEmailDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Item Is Nothing OrElse Item.DL Is Nothing Then Exit Sub

        ' The Send button appears only in DataEntry edit mode.
        If PMC IsNot Nothing AndAlso PMC.EditMode = FormEditMode.DataEntry Then btnSend.Visible = True

        txtTo.Text = Item.ToAddress
        txtCC.Text = Item.CC
        txtBCC.Text = Item.BCC
        chkSent.Checked = Item.Sent

        'Check to see if Customer Email checkbox should be checked
        IgnoreCheckChanged = True
        chkIncludeCustomerTo.Checked = ContainsCustomerEmail(Item.ToAddress)
        chkIncludeCustomerCC.Checked = ContainsCustomerEmail(Item.CC)
        chkIncludeCustomerBCC.Checked = ContainsCustomerEmail(Item.BCC)
        IgnoreCheckChanged = False
    End Sub
    Private Sub btnEditTemplates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditTemplates.Click
        'Open Editor Dialog to edit templates - on return from dialog, Activated will be called which will update the cmbEmailTemplate dropdown.
        If PMC Is Nothing Then Exit Sub
        ' Re-arms Activated so closing the editor dialog reloads the template dropdown.
        IgnoreActivated = False

        'Send Command to invoke the editor dialog
        PMC.InteropUserControl_SendMsg(My.Globals.InteropMsgType.EditEmailTemplates, Guid.Empty, String.Empty)
    End Sub
    Private Sub InteropMessageReceived(ByVal msgId As Guid, ByVal msg As String) Handles PMC.InteropUserControl_MessageReceived
        ' Only the reply to the outstanding request counts, and only if it contains "success" in
        ' any case. Clearing the id makes any repeat of the same reply ignored.
        If msgId <> Guid.Empty AndAlso msgId = MyMsgId AndAlso msg.IndexOf("success", StringComparison.OrdinalIgnoreCase) >= 0 Then
            MyMsgId = Guid.Empty

            ' If the item was not already marked sent, it is marked, saved and flagged as
            ' saved-in-dialog, and Save is disabled because nothing is pending.
            If Not chkSent.Checked Then
                chkSent.Checked = True
                UpdateItem()
                Item.Save()
                SavedItemInDialog = True
                btnSave.Enabled = False
            End If
            MsgBox("Email sent successfully.", MsgBoxStyle.Information, "Email Sent")
        End If
    End Sub
    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        If Item Is Nothing OrElse PMC Is Nothing OrElse Item.ParentProject Is Nothing Then Exit Sub

        If cmbEmailTemplates.SelectedIndex < 0 Then
            MsgBox("An email template must be selected to send email.  You may need to click Edit Templates and create one.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "No Email Template Selected!")
            Exit Sub
        End If

        If txtTo.Text.Trim.Length = 0 Then
            txtTo.Focus()
            MsgBox("A valid email To: address must be entered to send email.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "No To: Address Entered!")
            Exit Sub
        End If

        ' An enabled Save button doubles as the dirty flag. The item must be saved first,
        ' presumably so the receiver sees the current addresses when it reads the item by Id.
        If btnSave.Enabled Then
            'Ask user if they want to save the current item before sending.  If so, update and save it.
            If MsgBox("The current email item must be saved before the email can be sent.  Save it now and continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Save Email Item and Send?") <> MsgBoxResult.Yes Then Exit Sub
            UpdateItem()
            Item.Save()
            SavedItemInDialog = True
            btnSave.Enabled = False
        End If

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim customerId As String = String.Empty
            ' Left blank when the project has no customer, giving a payload such as "itemId|".
            If Item.ParentProject.ProjItem.CustomerId <> Guid.Empty Then customerId = Item.ParentProject.ProjItem.CustomerId.ToString
            MyMsgId = Guid.NewGuid 'Make new message guid - incoming results should match this guid and should be ignored if they do not
            ' The result arrives later through InteropMessageReceived. The cursor reset in Finally
            ' runs as soon as this call returns.
            PMC.InteropUserControl_SendMsg(My.Globals.InteropMsgType.SendProjectEmailSync, MyMsgId, String.Format("{0}|{1}", Item.Id.ToString, customerId)) 'Params = email item Id, customer Id
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub
    Private Sub cmbEmailTemplates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmailTemplates.SelectedIndexChanged
        If IgnoreSelectedIndexChanged Then Exit Sub
        DisplayTemplateData()
        ' A user-chosen template differs from the stored one, so Save is enabled.
        btnSave.Enabled = True
    End Sub
    Private Sub DisplayTemplateData()
        ' With no templates or no selection, the sender, subject and preview are blanked.
        If Templates Is Nothing OrElse Templates.Rows.Count = 0 OrElse cmbEmailTemplates.SelectedIndex < 0 Then
            txtFrom.Text = String.Empty
            txtSubject.Text = String.Empty
            If webTemplatePreview.Document IsNot Nothing Then
                ' If a page is already loaded it is rewritten in place with OpenNew. Otherwise
                ' DocumentText starts the first navigation.
                Dim html As HtmlDocument = webTemplatePreview.Document.OpenNew(True)
                If html IsNot Nothing Then html.Write("<html></html>")
            Else
                webTemplatePreview.DocumentText = "<html></html>"
            End If
        Else
            ' Indexes Templates.Rows by the combo's SelectedIndex, which relies on the bound list
            ' keeping the table's row order.
            txtFrom.Text = Templates.Rows(cmbEmailTemplates.SelectedIndex)("MsgFrom").ToString
            txtSubject.Text = Templates.Rows(cmbEmailTemplates.SelectedIndex)("MsgSubject").ToString
            If webTemplatePreview.Document IsNot Nothing Then
                Dim html As HtmlDocument = webTemplatePreview.Document.OpenNew(True)
                If html IsNot Nothing Then html.Write(Templates.Rows(cmbEmailTemplates.SelectedIndex)("MsgBody").ToString)
            Else
                webTemplatePreview.DocumentText = Templates.Rows(cmbEmailTemplates.SelectedIndex)("MsgBody").ToString
            End If
        End If
    End Sub
    Private Sub chkIncludeCustomer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIncludeCustomerTo.CheckedChanged, chkIncludeCustomerCC.CheckedChanged, chkIncludeCustomerBCC.CheckedChanged
        If IgnoreCheckChanged Then Exit Sub
        ' Maps the checkbox that raised the event to its address box. Any other sender leaves txt
        ' as Nothing and nothing happens.
        Dim chk As CheckBox = sender, txt As TextBox = Nothing
        If chk Is chkIncludeCustomerTo Then
            txt = txtTo
        ElseIf chk Is chkIncludeCustomerCC Then
            txt = txtCC
        ElseIf chk Is chkIncludeCustomerBCC Then
            txt = txtBCC
        End If
        If txt IsNot Nothing Then
            If chk.Checked Then
                AddCustomerEmail(txt)
            Else
                RemoveCustomerEmail(txt)
            End If
            btnSave.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Despite its name, this handler runs on Validated, so addresses are cleaned and checked when
    ''' focus leaves the box, not on every keystroke.
    ''' </summary>
    Private Sub txt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTo.Validated, txtCC.Validated, txtBCC.Validated
        If IgnoreTextChanged Then Exit Sub
        Dim txt As TextBox = sender, chk As CheckBox = Nothing
        txt.Text = CleanupAddress(txt.Text)
        ValidateAddress(txt)
        If txt Is txtTo Then
            chk = chkIncludeCustomerTo
        ElseIf txt Is txtCC Then
            chk = chkIncludeCustomerCC
        ElseIf txt Is txtBCC Then
            chk = chkIncludeCustomerBCC
        End If
        If chk IsNot Nothing Then
            'Set related checkbox to reflect text in textbox
            IgnoreCheckChanged = True
            ' Re-syncs the checkbox to whether the typed text still holds the customer address,
            ' without triggering the add or remove logic.
            chk.Checked = ContainsCustomerEmail(txt.Text)
            IgnoreCheckChanged = False
        End If
        btnSave.Enabled = True
    End Sub
#End Region

#Region " Private Functions "
    Private Function ContainsCustomerEmail(ByVal address As String) As Boolean
        ' This is a case-insensitive substring test, so any text containing the customer address
        ' counts. An empty customer address always yields False.
        If String.IsNullOrEmpty(address) OrElse String.IsNullOrEmpty(CustomerEmail) Then Return False
        Return address.IndexOf(CustomerEmail, StringComparison.OrdinalIgnoreCase) > -1
    End Function
    Private Sub AddCustomerEmail(ByVal txt As TextBox)
        IgnoreTextChanged = True
        If Not ContainsCustomerEmail(txt.Text) Then
            If txt.Text.Length > 0 Then
                txt.Text = txt.Text.Insert(0, CustomerEmail & "; ")
            Else
                txt.Text = CustomerEmail
            End If
            txt.Text = CleanupAddress(txt.Text)
        Else
            ' The address is already present, so it is only highlighted to show the user where it
            ' is.
            txt.Text = CleanupAddress(txt.Text)
            txt.Focus()
            txt.Select(txt.Text.IndexOf(CustomerEmail, StringComparison.OrdinalIgnoreCase), CustomerEmail.Length)
            txt.ScrollToCaret()
        End If
        IgnoreTextChanged = False
        ValidateAddress(txt)
    End Sub
    Private Sub RemoveCustomerEmail(ByVal txt As TextBox)
        IgnoreTextChanged = True
        If ContainsCustomerEmail(txt.Text) Then
            txt.Text = Regex.Replace(txt.Text, Regex.Escape(CustomerEmail), String.Empty, RegexOptions.IgnoreCase)
        End If
        txt.Text = CleanupAddress(txt.Text)
        txt.Focus()
        txt.Select(0, 0)
        IgnoreTextChanged = False
        ValidateAddress(txt)
    End Sub
    Private Sub ValidateAddress(ByVal txt As TextBox)
        ' Static locals capture the colours of the first box ever passed in. Those colours are
        ' reused to restore all three boxes on later calls.
        Static DefaultBackColor As Color = txt.BackColor
        Static DefaultForeColor As Color = txt.ForeColor
        Dim a As String() = txt.Text.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        ' Each ';'-separated entry needs at least one non-@ character, then an @, then anything.
        ' "bob" fails, while "bob@host" passes.
        Dim regex As New Regex("^(?<user>[^@]+)@(?<host>.+)$")
        For Each e As String In a
            If Not regex.Match(e).Success Then
                'Invalid email address
                txt.Focus()
                ' Selects the first occurrence of the bad entry and colours the box. It stops at
                ' the first failure, so later entries are not checked until this one passes.
                txt.Select(txt.Text.IndexOf(e, StringComparison.OrdinalIgnoreCase), e.Length)
                txt.ScrollToCaret()
                txt.BackColor = Color.Red
                txt.ForeColor = Color.White
                Exit Sub
            End If
        Next
        txt.BackColor = DefaultBackColor
        txt.ForeColor = DefaultForeColor
    End Sub
    Private Function CleanupAddress(ByVal text As String) As String
        text = text.Trim(" ", ";")
        text = text.Replace(",", ";")
        ' Runs of spaces are collapsed first so that each gap becomes exactly one separator.
        While text.IndexOf("  ") > -1
            text = text.Replace("  ", " ")
        End While
        While text.IndexOf(" ") > -1
            text = text.Replace(" ", ";")
        End While
        ' Loops until no doubled separator remains, because a single Replace pass leaves ";;"
        ' behind when it meets ";;;".
        While text.IndexOf(";;") > -1
            text = text.Replace(";;", ";")
        End While
        text = text.Trim(" ", ";")
        Return text
    End Function
#End Region
End Class
