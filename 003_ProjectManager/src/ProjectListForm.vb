' Lets the user pick, create, copy, rename or delete projects from a filtered list box, returning
' the chosen project's Id through a dialog result. A ProjectList object owns the data, and its
' add, delete and rename events keep the list box in step after each change. The caller must set
' ParentControl before the form loads, because Load hands its data layer to the list and reads its
' edit mode. Filter text changes are batched through a timer, and UpdateList then adds or removes
' only the entries whose visibility changed.
Imports ProjectManager.ProjectList
Imports ObraVan
Imports ObraVan.MiscHelpers

Public Class ProjectListForm

    ''' <summary>
    ''' Stays Guid.Empty unless Open or a double-click set it, so callers can tell a choice from a
    ''' plain close.
    ''' </summary>
    Public Property SelectedProjectId As Guid = Guid.Empty
    Public Property PList As ProjectList
    Public Property ParentControl As ProjectManagerControl = Nothing

    Private Sub ListItemDeleted(ByRef item As KeyValuePair(Of ProjectItem, String))
        PListBox.Items.Remove(item)
    End Sub

    Private Sub ListItemAdded(ByRef item As KeyValuePair(Of ProjectItem, String))
        PListBox.Items.Add(item)
    End Sub

    ''' <summary>
    ''' The old pair is removed and a new one added because a KeyValuePair cannot be changed in
    ''' place, and the list box matches entries by the whole pair.
    ''' </summary>
    Private Sub ListItemRenamed(ByRef oldItem As KeyValuePair(Of ProjectItem, String), ByRef newItem As KeyValuePair(Of ProjectItem, String))
        PListBox.Items.Remove(oldItem)
        PListBox.Items.Add(newItem)
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' The caller sets ParentControl only after New, so the data layer is handed over at Load.
        PList = New ProjectList(Nothing)
        AddHandler PList.ListItemAddEvent, AddressOf ListItemAdded
        AddHandler PList.ListItemDeleteEvent, AddressOf ListItemDeleted
        AddHandler PList.ListItemRenameEvent, AddressOf ListItemRenamed

    End Sub

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it. A double-click on an empty area finds no
    ''' selection and does nothing.
    ''' </summary>
    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click, PListBox.DoubleClick
        If PListBox.SelectedItem Is Nothing Then Exit Sub
        Me.SelectedProjectId = PListBox.SelectedItem.Key.Id
        Me.DialogResult = Windows.Forms.DialogResult.OK   ' This will close the form
    End Sub

    Private Sub ProjectsListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PListBox.SelectedIndexChanged
        If PListBox.SelectedIndex > -1 Then
            btnOpen.Enabled = True
            ' Not binds tighter than Or, so templates can be deleted or renamed only in design
            ' mode, and other projects can be in any mode.
            btnDelete.Enabled = Not PListBox.SelectedItem.key.IsTemplate Or ParentControl.EditMode = FormEditMode.Design
            btnRename.Enabled = Not PListBox.SelectedItem.key.IsTemplate Or ParentControl.EditMode = FormEditMode.Design
            btnCopy.Enabled = True
        Else
            btnOpen.Enabled = False
            btnCopy.Enabled = False
            btnDelete.Enabled = False
            btnRename.Enabled = False
        End If
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim result As Integer
        Dim message As String = "This will permanently delete the selected project and all of its data.  Are you sure you wish to continue?"
        Dim title As String = "Delete Project and Data?"
        ' DefaultButton2 makes No the default, so pressing Enter does not delete.
        Dim style As Integer = MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2
        result = MsgBox(message, style, title)
        If result = MsgBoxResult.Yes Then
            ' The list box entry is removed through ListItemDeleteEvent, not here.
            PList.DeleteProject(PListBox.SelectedItem)
        End If
    End Sub

    Private Sub ProjectListForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        txtFilterStr.Text = String.Empty
        chkIncludeInactive.Checked = False
        btnNew.Visible = ParentControl.EditMode = FormEditMode.Design
        ' The list was built with no data layer in New, so it gets one here, before UpdateList
        ' first reads its items.
        PList.DL = ParentControl.DL
        UpdateList()

    End Sub

    Private Sub UpdateList()

        FilterUpdateTimer.Stop()

        ' Despite its name, this holds the projects that pass the filter. For the filter "road",
        ' an active "Main Road" gives InStr 6 and is shown. An empty filter makes InStr return 1,
        ' so every active project matches. Inactive projects match only while the checkbox is
        ' ticked.
        Dim toRemove = From i In PList.PListItems
                       Where (i.Key.IsActive = True Or (i.Key.IsActive = False And chkIncludeInactive.Checked = True)) AndAlso
                             (InStr(i.Value, txtFilterStr.Text, CompareMethod.Text) > 0)
                       Select i

        ' These queries are deferred, so each Count, index or loop reruns them against the list
        ' box as it stands at that moment.
        Dim toBeRemoved = From i In PListBox.Items
                                Where Not toRemove.Contains(i)
                                Select i

        Dim toInsert = From i In toRemove
                                Where Not PListBox.Items.Contains(i)
                                Select i

        If toBeRemoved.Count > 0 Or toInsert.Count > 0 Then

            ' Each Remove shrinks the rerun query, so taking its first element repeatedly ends
            ' once no shown entry falls outside the filter.
            While toBeRemoved.Count > 0
                PListBox.Items.Remove(toBeRemoved(0)) 'Do NOT set to toBeRemove.Clear() -it will be recreated often and so should we reassign
            End While

            'Do NOT set to toInsert.Clear() -it will be recreated often and so should we reassign
            For Each item In toInsert
                PListBox.Items.Add(item)
            Next

            If ParentControl.EditMode <> FormEditMode.Design Then
                For Each i In PListBox.Items
                Next
            End If
        End If

    End Sub

    Private Sub chkIncludeInactive_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncludeInactive.CheckedChanged
        UpdateList()
    End Sub

    Private Sub FilterUpdateTimer_Tick(sender As Object, e As EventArgs) Handles FilterUpdateTimer.Tick

        UpdateList()

    End Sub

    ''' <summary>
    ''' Restarting the timer on every keystroke delays the refresh until typing pauses, and
    ''' UpdateList stops the timer so it runs once.
    ''' </summary>
    Private Sub txtFilterStr_TextChanged(sender As Object, e As EventArgs) Handles txtFilterStr.TextChanged

        FilterUpdateTimer.Stop()
        FilterUpdateTimer.Start()

    End Sub


    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Dim newName As String = "New Project"
        Do
            ' The last name typed is offered again on retry. InputBox returns an empty string on
            ' Cancel, so Cancel and a blank name both end without change.
            newName = InputBox("Please enter a name for your new project.", "Enter Project Name", newName).Trim
            If newName.Length = 0 Then Exit Sub
            ' Uniqueness is checked against the data layer itself, not the filtered list box, so
            ' hidden projects also count.
            If ProjectList.IsProjectNameUnique(newName, ParentControl.DL) Then
                PList.AddNewProject(newName)
                Exit Do
            Else
                Dim result As Integer
                Dim message As String = "The '" & newName & "' project already exists.  Try again?"
                Dim title As String = "Project Already Exists"
                Dim style As Integer = MsgBoxStyle.RetryCancel + MsgBoxStyle.Question
                result = MsgBox(message, style, title)
                If result <> MsgBoxResult.Retry Then Exit Sub
            End If
        Loop
    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        ' An Object that holds a string, so Trim and Length below are resolved at run time.
        Dim newName As Object
        newName = "Copy of " & PListBox.SelectedItem.Value
        Do
            newName = InputBox("Please enter a name for your project copy.", "Enter Project Name", newName).Trim
            If newName.Length = 0 Then Exit Sub
            If ProjectList.IsProjectNameUnique(newName, ParentControl.DL) Then
                ' The copy reaches the list box through ListItemAddEvent, where UpdateList will
                ' still filter it on its next run.
                PList.CopyProject(PListBox.SelectedItem, newName)
                Exit Do
            Else
                Dim result As Integer
                Dim message As Object = "The '" & newName & "' project already exists.  Try again?"
                Dim title As String = "Project Already Exists"
                Dim style As Integer = MsgBoxStyle.RetryCancel + MsgBoxStyle.Question
                result = MsgBox(message, style, title)
                If result <> MsgBoxResult.Retry Then Exit Sub
            End If
        Loop
    End Sub

    Private Sub btnRename_Click(sender As Object, e As EventArgs) Handles btnRename.Click
        Dim newName As Object = PListBox.SelectedItem.Value
        Do
            newName = InputBox("Please enter a new name for your project.", "Enter Project Name", newName).Trim
            If newName.Length = 0 Then Exit Sub
            If ProjectList.IsProjectNameUnique(newName, ParentControl.DL) Then
                ' The selected pair is passed as it is, and ListItemRenamed swaps it for the
                ' renamed pair.
                PList.RenameProject(PListBox.SelectedItem, newName)
                Exit Do
            Else
                Dim result As Integer
                Dim message As Object = "The '" & newName & "' project already exists.  Try again?"
                Dim title As String = "Project Already Exists"
                Dim style As Integer = MsgBoxStyle.RetryCancel + MsgBoxStyle.Question
                result = MsgBox(message, style, title)
                If result <> MsgBoxResult.Retry Then Exit Sub
            End If
        Loop
    End Sub

    ''' <summary>
    ''' All six buttons share one handler, which casts the sender to Button to show the highlight
    ''' image while the mouse is over it.
    ''' </summary>
    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnDelete.MouseEnter, btnCopy.MouseEnter, btnNew.MouseEnter, btnOpen.MouseEnter, btnClose.MouseEnter, btnRename.MouseEnter
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnDelete.MouseLeave, btnCopy.MouseLeave, btnNew.MouseLeave, btnOpen.MouseLeave, btnClose.MouseLeave, btnRename.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
    End Sub

End Class
