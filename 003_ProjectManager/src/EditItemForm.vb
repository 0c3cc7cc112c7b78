''' <summary>
''' Modal dialog that edits one project item on a clone, so nothing reaches the caller's item until
''' Save is clicked. Load copies OriginalItem into EditItem, fills the type list and label, then
''' UpdateControls shows only the panel that fits the current item type and loads its values. Change
''' handlers write straight into EditItem and enable Save; changing the type replaces EditItem with
''' a converted item and reruns UpdateControls. Save either hands the new item back through
''' OriginalItem or copies EditItem's values onto the existing one, then closes with OK.
''' OriginalItem and IsNewItem must be set before the form loads, and ParentControl before the type
''' can be changed.
''' </summary>
Public Class EditItemForm

    Public Property OriginalItem As ItemBase = Nothing
    Public Property ParentControl As ProjectManagerControl = Nothing
    ''' <summary>
    ''' When True, the type and text format can be chosen and Save starts enabled; when False, both
    ''' lists are locked and Save waits for an edit.
    ''' </summary>
    Public Property IsNewItem As Boolean = True

    Public Property Proj As Project = Nothing

#Region "Declarations"

    ''' <summary>
    ''' Working copy cloned from OriginalItem in Load; all edits apply here, and a type change
    ''' replaces it with the converted item.
    ''' </summary>
    Private EditItem As ItemBase = Nothing
    ''' <summary>
    ''' Raised while code itself sets the job item radio buttons and check box, so
    ''' RadioButtonJobItem_CheckedChanged ignores those events instead of writing them back and
    ''' enabling Save.
    ''' </summary>
    Private IgnoreJobItemCheck = False
    ''' <summary>
    ''' Same guard for the email item controls and RadioButtonEmailItem_CheckedChanged.
    ''' </summary>
    Private IgnoreEmailItemCheck = False

#End Region

    Public Sub New(ByVal project As Project)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Proj = project
    End Sub

    ''' <summary>
    ''' Callers must pass a Project; this parameterless constructor is private and leaves Proj as
    ''' Nothing.
    ''' </summary>
    Private Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Event Handlers"

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' A new item has no existing object to update, so the edited clone itself becomes
        ' OriginalItem; an existing item keeps its reference and receives EditItem's values, so
        ' holders of that reference see the change.
        If IsNewItem Then
            OriginalItem = EditItem
        Else
            ItemBase.Copy(EditItem, OriginalItem)
        End If
        ' Setting DialogResult closes the modal form with OK; cancelling never touches
        ' OriginalItem because edits only went to the clone.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub EditItemForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' OriginalItem must be set before the form is shown, since calling Clone on Nothing raises
        ' an exception.
        EditItem = OriginalItem.Clone

        ItemTypes.Items.Clear()
        ' Phase items cannot change type: the list holds only Phase and is disabled. Other items
        ' list every data type with the current one selected, which fires
        ' ItemTypes_SelectedIndexChanged; that handler exits because the type is unchanged.
        If EditItem.IType = ItemType.PhaseItem Then
            ItemTypes.Items.Add("Phase")
            ItemTypes.SelectedItem = "Phase"
            ItemTypes.Enabled = False
        Else
            ItemTypes.Items.AddRange(ItemBase.DataItemStringArray)
            ItemTypes.SelectedItem = ItemBase.ItemTypeToItemString(EditItem.IType)
            ItemTypes.Enabled = IsNewItem
        End If

        ItemLabel.Text = EditItem.ILabel

        UpdateControls()

        ' Set after the controls are filled, because setting ItemLabel.Text raises TextChanged and
        ' enables Save; this resets it so an existing item needs a real edit first.
        btnSave.Enabled = IsNewItem
        ' Create the ToolTip and associate with the Form container.
        Dim toolTip1 As New ToolTip()
        toolTip1.SetToolTip(ChoiceAddValue, "Enter text here and click the Add button.")
        toolTip1.SetToolTip(ChoicesGroupBox, "Enter text in the Add box and click the Add button.")
        toolTip1.SetToolTip(LinkGroupBox, "Enter a web address or browse for a file.")
        toolTip1.SetToolTip(LinkPath, "Enter a web address or browse for a file.")
    End Sub

    ''' <summary>
    ''' Each Update routine shows its panel only for its own types and hides it otherwise, so
    ''' running all of them after a type change leaves only the panel for the current type visible.
    ''' </summary>
    Private Sub UpdateControls()
        UpdateFormatTypes()
        UpdateChoices()
        UpdateLinks()
        UpdateNoSetup()
        UpdateJobItem()
        UpdateEmailItem()
    End Sub

    Private Sub UpdateNoSetup()
        Select Case EditItem.IType
            ' These types have no extra settings, so only a heading made of the type string plus "
            ' Item" is shown.
            Case ItemType.PhaseItem, ItemType.DateItem, ItemType.CheckItem, ItemType.LocationItem, ItemType.CustomerItem, ItemType.AssetItem, ItemType.EmployeeItem
                NoSetupGroupBox.Text = ItemBase.ItemTypeToItemString(EditItem.IType) + " Item"
                PanelNoSetup.Visible = True
            Case Else
                PanelNoSetup.Visible = False
        End Select
    End Sub

    Private Sub UpdateEmailItem()
        Select Case EditItem.IType
            Case ItemType.EmailItem
                PanelEmailItem.Visible = True

                ' IType says EmailItem but the object is another class: the controls are cleared
                ' and disabled under the ignore flag, then an exception stops the update.
                If Not TypeOf EditItem Is EmailItem Then
                    IgnoreEmailItemCheck = True
                    RadioButtonEmailItemEnable.Checked = False
                    RadioButtonEmailItemTrigger.Checked = False
                    chkEmailWasTriggered.Checked = False
                    chkEmailConfirmation.Checked = False
                    RadioButtonEmailItemEnable.Enabled = False
                    RadioButtonEmailItemTrigger.Enabled = False
                    chkEmailWasTriggered.Enabled = False
                    chkEmailConfirmation.Enabled = False
                    IgnoreEmailItemCheck = False
                    Throw New NotImplementedException("Ambiguous item type.")
                End If

                Dim ei As EmailItem = EditItem

                ' The flag stays raised while values load so the CheckedChanged handler does not
                ' treat them as edits; Enable is always the opposite of Trigger.
                IgnoreEmailItemCheck = True
                RadioButtonEmailItemTrigger.Checked = ei.IsTriggerCreate
                RadioButtonEmailItemEnable.Checked = Not RadioButtonEmailItemTrigger.Checked
                chkEmailWasTriggered.Checked = ei.HasBeenTriggered
                chkEmailConfirmation.Checked = ei.RequireConfirmation

                RadioButtonEmailItemEnable.Enabled = True
                RadioButtonEmailItemTrigger.Enabled = True
                chkEmailWasTriggered.Enabled = True
                chkEmailConfirmation.Enabled = True

                IgnoreEmailItemCheck = False

            Case Else
                PanelEmailItem.Visible = False
        End Select

    End Sub

    Private Sub UpdateJobItem()
        Select Case EditItem.IType
            Case ItemType.JobItem
                PanelJobItem.Visible = True

                ' IType says JobItem but the object is another class: the controls are cleared and
                ' disabled under the ignore flag, then an exception stops the update.
                If Not TypeOf EditItem Is JobItem Then
                    IgnoreJobItemCheck = True
                    RadioButtonJobItemEnable.Checked = False
                    RadioButtonJobItemTrigger.Checked = False
                    RadioButtonJobItemEnable.Enabled = False
                    RadioButtonJobItemTrigger.Enabled = False
                    chkJobWasTriggered.Enabled = False
                    IgnoreJobItemCheck = False
                    Throw New NotImplementedException("Ambiguous item type.")
                End If

                Dim ji As JobItem = EditItem

                IgnoreJobItemCheck = True
                RadioButtonJobItemTrigger.Checked = ji.IsTriggerCreate
                RadioButtonJobItemEnable.Checked = Not RadioButtonJobItemTrigger.Checked
                chkJobWasTriggered.Checked = ji.HasBeenTriggered

                RadioButtonJobItemEnable.Enabled = True
                RadioButtonJobItemTrigger.Enabled = True
                chkJobWasTriggered.Enabled = True

                IgnoreJobItemCheck = False

            Case Else
                PanelJobItem.Visible = False
        End Select
    End Sub

    Private Sub UpdateLinks()
        LinkPath.Clear()
        Select Case EditItem.IType
            Case ItemType.LinkItem
                ' A missing or empty value leaves the box empty after the Clear above.
                If Not String.IsNullOrEmpty(EditItem.IValue) Then LinkPath.Text = EditItem.IValue

                PanelLink.Visible = True
            Case Else
                PanelLink.Visible = False
        End Select
    End Sub

    Private Sub UpdateChoices()
        Choices.Items.Clear()
        ChoiceAddValue.Clear()

        Select Case EditItem.IType
            Case ItemType.ChoiceItem
                Dim choicesarr As String()
                ' The item stores its choices as one string; ComboBoxCell splits it into entries,
                ' and a Nothing result leaves the list empty.
                choicesarr = ComboBoxCell.ChoicesStringToStringArray(DirectCast(EditItem, ChoiceItem).Choices)
                If Not choicesarr Is Nothing Then
                    Choices.Items.AddRange(choicesarr)
                End If

                PanelChoice.Visible = True
                ' Delete is enabled only while an entry is selected.
                btnChoiceDelete.Enabled = Choices.SelectedIndex >= 0
            Case Else
                PanelChoice.Visible = False
        End Select
    End Sub

    Private Sub UpdateFormatTypes()
        FormatTypes.Items.Clear()

        Select Case EditItem.IType
            Case ItemType.TextItem
                PanelText.Visible = True

                ' IType says TextItem but the object is another class, so the format list is
                ' disabled and an exception stops the update.
                If Not TypeOf EditItem Is TextItem Then
                    FormatTypes.Enabled = False
                    Throw New NotImplementedException("Ambiguous item type.")
                End If

                Dim ti As TextItem = EditItem

                FormatTypes.Items.AddRange(TextCell.FormatDisplayStringArray)
                ' The item's stored format string is mapped to its display form to select it in
                ' the list.
                FormatTypes.SelectedItem = TextCell.FormatStringToFormatDisplayString(ti.FormatString)
                FormatTypes.Enabled = IsNewItem

            Case Else
                PanelText.Visible = False
        End Select
    End Sub

    Private Sub FormatTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FormatTypes.SelectedIndexChanged
        If Not TypeOf EditItem Is TextItem Then
            Throw New NotImplementedException("Unknown item type without formatting.")
        End If

        Dim ti As TextItem = EditItem

        Dim iformat As String = Nothing
        If Not ti.FormatString Is Nothing AndAlso ti.FormatString.Length > 0 Then iformat = ti.FormatString

        Dim seltext As String = TextCell.FormatDisplayStringToFormatString(FormatTypes.SelectedItem)

        ' Only a real difference from the current format is written to the item and enables Save.
        If seltext <> iformat Then
            ti.FormatString = seltext
            btnSave.Enabled = True
        End If
    End Sub

    Private Sub ItemTypes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemTypes.SelectedIndexChanged
        ' The selected display string is mapped back to an ItemType value.
        Dim selitemtype As ItemType = ItemBase.ItemStringToItemType(ItemTypes.SelectedItem)

        If selitemtype = EditItem.IType Then
            Exit Sub
        End If

        ' Also exits when the mapping yields the enum's default value, leaving EditItem unchanged.
        If selitemtype = Nothing Then
            Exit Sub
        End If

        ' convert item to new type
        EditItem = ItemConverter.Convert(EditItem, selitemtype, ParentControl.DL)
        ' EditItem now holds the converted item, so every panel is rebuilt from it.
        UpdateControls()
        btnSave.Enabled = True
    End Sub

    ''' <summary>
    ''' Label and link edits enable Save on each keystroke; their values reach EditItem only when
    ''' the box is validated.
    ''' </summary>
    Private Sub TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemLabel.TextChanged, LinkPath.TextChanged
        btnSave.Enabled = True
    End Sub

    Private Sub LinkPath_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles LinkPath.Validating
        Try
            Select Case EditItem.IType
                Case ItemType.LinkItem
                    If String.IsNullOrEmpty(LinkPath.Text) Then
                        EditItem.IValue = Nothing
                    Else
                        ' Empty text is stored as Nothing rather than as an empty string.
                        EditItem.IValue = LinkPath.Text
                    End If
            End Select
        Catch ex As Exception
            ' Cancelling keeps focus in the box when the item rejects the value, and the exception
            ' is passed on.
            e.Cancel = True
            Throw ex
        End Try
    End Sub

    Private Sub ItemLabel_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ItemLabel.Validating
        Try
            ' The label is copied into EditItem only here, when the box is validated.
            EditItem.ILabel = ItemLabel.Text
        Catch ex As Exception
            e.Cancel = True
            Throw ex
        End Try
    End Sub

    Private Sub btnChoiceAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChoiceAdd.Click
        ' Empty entries are ignored.
        If String.IsNullOrEmpty(ChoiceAddValue.Text) Then Exit Sub

        ' An exact duplicate is not added again; the existing entry is selected instead, so the
        ' list keeps unique values.
        If Choices.Items.Contains(ChoiceAddValue.Text) Then
            Choices.SelectedItem = ChoiceAddValue.Text
            Exit Sub
        End If

        Choices.Items.Add(ChoiceAddValue.Text)

        UpdateChoiceItemChoices()
    End Sub

    Private Sub btnLinkBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLinkBrowse.Click
        Dim ofd As New OpenFileDialog
        ' Cancelling the file dialog leaves the link unchanged.
        If ofd.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        ' Setting Text enables Save through TextChanged; the item value is also set here directly
        ' rather than waiting for LinkPath to be validated.
        LinkPath.Text = ofd.FileName
        Select Case EditItem.IType
            Case ItemType.LinkItem
                If String.IsNullOrEmpty(LinkPath.Text) Then
                    EditItem.IValue = Nothing
                Else
                    EditItem.IValue = LinkPath.Text
                End If
        End Select
    End Sub

    Private Sub UpdateChoiceItemChoices()
        Dim choicearr As String() = Nothing
        ' ReDim with upper bound Count - 1 sizes the array to the list: three entries give indexes
        ' 0 to 2, and an empty list gives a zero-length array, which the next check turns into
        ' Nothing.
        ReDim Preserve choicearr(Choices.Items.Count - 1)
        Choices.Items.CopyTo(choicearr, 0)
        If choicearr.Length <= 0 Then choicearr = Nothing
        ' ComboBoxCell joins the entries back into the single choices string stored on the item.
        DirectCast(EditItem, ChoiceItem).Choices = ComboBoxCell.ChoicesStringArrayToString(choicearr)
        btnSave.Enabled = True
    End Sub

    Private Sub Choices_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Choices.SelectedIndexChanged
        btnChoiceDelete.Enabled = Choices.SelectedIndex >= 0
    End Sub

    Private Sub btnChoiceDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChoiceDelete.Click
        If Choices.SelectedIndex < 0 Then Exit Sub
        Choices.Items.RemoveAt(Choices.SelectedIndex)

        UpdateChoiceItemChoices()
    End Sub

    ''' <summary>
    ''' Change the backcolor back to white when enabled.
    ''' </summary>
    Private Sub TextBox_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChoiceAddValue.EnabledChanged, LinkPath.EnabledChanged
        ' Only TextBox senders are handled; the color is reset on every Enabled change, whichever
        ' way it goes.
        If sender Is Nothing OrElse Not TypeOf sender Is TextBox Then Exit Sub
        Dim tb As TextBox = sender
        tb.BackColor = Color.White
        tb.Refresh()
    End Sub

    ''' <summary>
    ''' Hover effect for the form's buttons: entering shows the Highlight resource image and
    ''' btn_MouseLeave clears it.
    ''' </summary>
    Private Sub btn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.MouseEnter, btnCancel.MouseEnter, btnLinkBrowse.MouseEnter, btnChoiceAdd.MouseEnter, btnChoiceDelete.MouseEnter
        Dim b As Control = sender
        b.BackgroundImage = My.Resources.Highlight
    End Sub

    Private Sub btn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.MouseLeave, btnCancel.MouseLeave, btnLinkBrowse.MouseLeave, btnChoiceAdd.MouseLeave, btnChoiceDelete.MouseLeave
        Dim b As Control = sender
        b.BackgroundImage = Nothing
    End Sub

    Private Sub RadioButtonJobItem_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonJobItemTrigger.CheckedChanged, RadioButtonJobItemEnable.CheckedChanged, chkJobWasTriggered.CheckedChanged
        ' Events raised while the flag is set, or before Load has created EditItem, are ignored.
        If EditItem Is Nothing OrElse IgnoreJobItemCheck Then Exit Sub

        Dim ji As JobItem = TryCast(EditItem, JobItem)
        If ji Is Nothing Then
            Throw New NotImplementedException("Ambiguous item type.")
        End If

        ' Enable and Trigger are kept opposite by hand under the flag, so the partner's own event
        ' does not rerun this logic; IsTriggerCreate follows Trigger. For example, checking Enable
        ' unchecks Trigger and sets IsTriggerCreate to False.
        If ReferenceEquals(sender, RadioButtonJobItemEnable) Then
            IgnoreJobItemCheck = True
            RadioButtonJobItemTrigger.Checked = Not RadioButtonJobItemEnable.Checked
            IgnoreJobItemCheck = False

            ji.IsTriggerCreate = RadioButtonJobItemTrigger.Checked

            btnSave.Enabled = True
            Exit Sub
        End If

        If ReferenceEquals(sender, RadioButtonJobItemTrigger) Then
            IgnoreJobItemCheck = True
            RadioButtonJobItemEnable.Checked = Not RadioButtonJobItemTrigger.Checked
            IgnoreJobItemCheck = False

            ji.IsTriggerCreate = RadioButtonJobItemTrigger.Checked

            btnSave.Enabled = True
            Exit Sub
        End If

        ' The was-triggered box is independent of the radio pair and maps straight to
        ' HasBeenTriggered.
        If ReferenceEquals(sender, chkJobWasTriggered) Then
            ji.HasBeenTriggered = chkJobWasTriggered.Checked

            btnSave.Enabled = True
            Exit Sub
        End If

    End Sub

    Private Sub RadioButtonEmailItem_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles RadioButtonEmailItemTrigger.CheckedChanged, RadioButtonEmailItemEnable.CheckedChanged, chkEmailConfirmation.CheckedChanged, chkEmailWasTriggered.CheckedChanged
        ' Follows the job item handler step for step, with an extra box for RequireConfirmation.
        If EditItem Is Nothing OrElse IgnoreEmailItemCheck Then Exit Sub

        Dim ei As EmailItem = TryCast(EditItem, EmailItem)
        If ei Is Nothing Then
            Throw New NotImplementedException("Ambiguous item type.")
        End If

        If ReferenceEquals(sender, RadioButtonEmailItemEnable) Then
            IgnoreEmailItemCheck = True
            RadioButtonEmailItemTrigger.Checked = Not RadioButtonEmailItemEnable.Checked
            IgnoreEmailItemCheck = False

            ei.IsTriggerCreate = RadioButtonEmailItemTrigger.Checked

            btnSave.Enabled = True
            Exit Sub
        End If

        If ReferenceEquals(sender, RadioButtonEmailItemTrigger) Then
            IgnoreEmailItemCheck = True
            RadioButtonEmailItemEnable.Checked = Not RadioButtonEmailItemTrigger.Checked
            IgnoreEmailItemCheck = False

            ei.IsTriggerCreate = RadioButtonEmailItemTrigger.Checked

            btnSave.Enabled = True
            Exit Sub
        End If

        If ReferenceEquals(sender, chkEmailWasTriggered) Then
            ei.HasBeenTriggered = chkEmailWasTriggered.Checked
            btnSave.Enabled = True
            Exit Sub
        End If

        ' RequireConfirmation is set directly from its box, like HasBeenTriggered above.
        If ReferenceEquals(sender, chkEmailConfirmation) Then
            ei.RequireConfirmation = chkEmailConfirmation.Checked
            btnSave.Enabled = True
            Exit Sub
        End If

    End Sub

#End Region

End Class
