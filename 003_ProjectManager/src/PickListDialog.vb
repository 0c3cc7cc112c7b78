''' <summary>
''' A modal picker that lists Guid-keyed entries, narrowed by a name substring and an optional
''' include-inactive checkbox, and returns the chosen entry. The caller sets UnfilteredPickList and
''' the visibility flags before showing it. Load applies those flags and fills the list. Typing,
''' timer ticks and the checkbox all rerun UpdateList, while Select or double-click returns the
''' entry and New returns the CreateNew flag.
''' </summary>
Public Class PickListDialog
    Property SelectedItem As New KeyValuePair(Of Guid, PickListStruct)

    Property UnfilteredPickList As List(Of KeyValuePair(Of Guid, PickListStruct)) = Nothing
    Property ActiveFilterVisible As Boolean = False
    Property ButtonNewVisible As Boolean = False

    Property CreateNew As Boolean = False


    Private Sub PickListDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtFilterStr.Text = String.Empty
        chkIncludeInactive.Visible = ActiveFilterVisible
        chkIncludeInactive.Checked = False
        btnNew.Visible = ButtonNewVisible

        ' UnfilteredPickList must be set before the dialog loads, because the filter query
        ' enumerates it.
        UpdateList()
        ' Reset on each load, so a reused dialog instance does not report an earlier New click.
        CreateNew = False

    End Sub

    Private Sub UpdateList()
        Try
            Cursor.Current = Cursors.WaitCursor
            PickListBox.BeginUpdate()
            ' Stopping here keeps a tick that is already queued from filtering the list a second
            ' time.
            FilterUpdateTimer.Stop()

            'populate and filter list from source by filter terms
            Dim updatedList =
                From P In UnfilteredPickList
            Where (P.Value.Active Or (Not P.Value.Active And chkIncludeInactive.Checked)) AndAlso InStr(P.Value.Name, txtFilterStr.Text, CompareMethod.Text) > 0
            Select P

            ' The query is deferred and runs during this loop. It keeps active entries, plus
            ' inactive ones when the box is checked, whose Name contains the filter text
            ' case-insensitively. For example, "pro" matches "Project A".
            PickListBox.Items.Clear()
            For Each Item In updatedList
                PickListBox.Items.Add(Item)
            Next
        Finally
            PickListBox.EndUpdate()
            Cursor.Current = Cursors.Default
        End Try


    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click, PickListBox.DoubleClick
        'pass selection back to calling function
        If PickListBox.SelectedItem Is Nothing Then
            ' Assigning Nothing to this structure gives the default pair, and the dialog stays
            ' open.
            SelectedItem = Nothing
            Exit Sub
        End If
        SelectedItem = CType(PickListBox.SelectedItem, KeyValuePair(Of Guid, PickListStruct))

        ' Setting DialogResult closes the modal dialog and returns OK to ShowDialog.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub PickListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PickListBox.SelectedIndexChanged
        ' Select is usable only while a row is chosen. A double-click on empty space still reaches
        ' the Nothing check.
        btnSelect.Enabled = PickListBox.SelectedIndex > -1
    End Sub

    Private Sub chkIncludeInactive_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncludeInactive.CheckedChanged
        UpdateList()
    End Sub

    Private Sub FilterUpdateTimer_Tick(sender As Object, e As EventArgs) Handles FilterUpdateTimer.Tick
        UpdateList()
    End Sub

    Private Sub txtFilterStr_TextChanged(sender As Object, e As EventArgs) Handles txtFilterStr.TextChanged
        ' Restarting the 500 ms timer on each keystroke defers filtering until typing pauses;
        ' UpdateList stops it again, so each pause filters once.
        FilterUpdateTimer.Stop()
        FilterUpdateTimer.Start()
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnSelect.MouseEnter, btnCancel.MouseEnter, btnNew.MouseEnter
        ' Shared hover highlight for all three buttons, which is cleared on MouseLeave.
        CType(sender, Button).BackgroundImage = My.Resources.Highlight

    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnSelect.MouseLeave, btnCancel.MouseLeave, btnNew.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing

    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        CreateNew = True
        ' Callers must check CreateNew first, since this OK result leaves SelectedItem unset.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
