' A dialog for starting a project, either blank or as a copy of an existing project or template. A
' filtered list box shows entries from a ProjectList built over the parent control's DL, and it
' refreshes when the checkboxes change or after a timer delay on typing. Both actions ask for a
' name through My.Globals.GetNewProjectName. On success they set SelectedProjectId and
' InteropResult, then close the dialog with OK so the caller can read them.
Imports MiroRia

Public Class NewProjectForm

    ''' <summary>
    ''' Assigning Nothing to a Guid gives Guid.Empty.
    ''' </summary>
    Property SelectedProjectId As Guid = Nothing
    Property PList As ProjectList
    Property ParentControl As ProjectManagerControl = Nothing
    Property CustomerId As Guid = Nothing
    ''' <summary>
    ''' btnNew uses this value as the new project's id, so the caller must set it before that button
    ''' is used.
    ''' </summary>
    Property NewProjectId As Guid = Nothing
    Friend Property InteropResult As My.Globals.InteropMsgType = My.Globals.InteropMsgType.DoNothing

    ''' <summary>
    ''' Private so that callers must use the overload that supplies the parent control.
    ''' </summary>
    Private Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Sub New(pctrl As ProjectManagerControl)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ParentControl = pctrl
        ' pctrl must not be Nothing, because its DL is read here.
        PList = New ProjectList(ParentControl.DL)

    End Sub
    Private Sub ProjectsListBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PListBox.SelectedIndexChanged
        btnCopy.Enabled = (PListBox.SelectedIndex > -1)
    End Sub
    Private Sub ProjectListForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtFilterStr.Text = String.Empty
        chkIncludeInactive.Checked = False
        chkTemplates.Checked = True

        UpdateList()

    End Sub

    Private Sub UpdateList()

        ' Stops a pending debounce tick, since the list is being refreshed now.
        FilterUpdateTimer.Stop()
        ' Templates show only when chkTemplates is checked. Non-templates show only when it is
        ' unchecked and their customer matches CustomerId, where an empty id accepts any customer.
        ' InStr with Text compare gives a case-insensitive match, and an empty filter matches
        ' everything.
        Dim filterL = From i In PList.PListItems _
                         Where (i.Key.IsActive OrElse chkIncludeInactive.Checked) _
                         AndAlso ((i.Key.IsTemplate AndAlso chkTemplates.Checked) OrElse
                                  (Not i.Key.IsTemplate AndAlso Not chkTemplates.Checked AndAlso
                                   (CustomerId = Nothing OrElse i.Key.CustomerId = CustomerId))) _
                         AndAlso (InStr(i.Value, txtFilterStr.Text, CompareMethod.Text) > 0) _
                         Select i

        ' These queries are lazy and are evaluated again on each use. The list is updated by
        ' difference, so items that are already shown stay in place.
        Dim curL = From i In PListBox.Items Where Not filterL.Contains(i) Select i
        Dim newL = From i In filterL Where Not PListBox.Items.Contains(i) Select i

        'update the list box quantity and contents
        If curL.Count > 0 Or newL.Count > 0 Then
            ' Each Count call runs curL against the shrinking Items, so the loop ends once no
            ' stale item is left.
            While curL.Count > 0
                PListBox.Items.Remove(curL.ElementAt(0))
            End While

            For Each it In newL
                PListBox.Items.Add(it)
            Next

        End If

    End Sub

    Private Sub FilterOptionsChanged(sender As Object, e As EventArgs) Handles chkIncludeInactive.CheckedChanged, chkTemplates.CheckedChanged, FilterUpdateTimer.Tick
        UpdateList()
        If ReferenceEquals(sender, chkTemplates) Then
            ' The ampersand sets the keyboard mnemonic letter.
            btnCopy.Text = IIf(chkTemplates.Checked, "Use Tem&plate", "Copy &Project")
        End If
    End Sub

    ''' <summary>
    ''' Restarting the timer on every keystroke delays filtering until typing pauses.
    ''' </summary>
    Private Sub txtFilterStr_TextChanged(sender As Object, e As EventArgs) Handles txtFilterStr.TextChanged
        FilterUpdateTimer.Stop()
        FilterUpdateTimer.Start()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Dim s As String = "New Project"
        Dim m As String = "Please enter a name for your new project."

        If My.Globals.GetNewProjectName(s, m, ParentControl.DL) Then

            'create new project
            Dim newp As New ProjectItem(Nothing, NewProjectId, s, Nothing, ParentControl.DL) With {.CustomerId = CustomerId}
            newp.Save()

            'open new project
            SelectedProjectId = NewProjectId
            InteropResult = My.Globals.InteropMsgType.DoNothing
            DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click, PListBox.DoubleClick
        If PListBox.SelectedItem IsNot Nothing Then
            Dim s = "Copy of " & PListBox.SelectedItem.Value

            Dim m As String = "Please enter a name for your new project."

            If My.Globals.GetNewProjectName(s, m, ParentControl.DL) Then
                'copy template
                Dim selItem As KeyValuePair(Of ProjectItem, String) = PListBox.SelectedItem

                SelectedProjectId = ProjectList.CopyProject(selItem.Key.Id, s, CustomerId, ParentControl.DL)

                ' This differs from the DoNothing value used by btnNew, and tells the caller that
                ' the selected project id was replaced by a copy.
                InteropResult = My.Globals.InteropMsgType.ReplaceProjectId
                DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnCancel.MouseEnter, btnCopy.MouseEnter, btnNew.MouseEnter
        With CType(sender, Button)
            .BackgroundImage = My.Resources.Highlight
        End With
    End Sub
    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnCancel.MouseLeave, btnCopy.MouseLeave, btnNew.MouseLeave
        With CType(sender, Button)
            .BackgroundImage = Nothing
        End With
    End Sub
End Class
