Imports ObraVan
Imports ObraVan.ObraVan
Imports MsgType = ProjectManager.My.Globals.InteropMsgType

''' <summary>
''' Primary control to display project and project entries
''' </summary>
Public Class MainProjectForm

#Region "Constants"

    ''' <summary>
    ''' These strings must match the designer column names; the CellValueChanged handlers switch on
    ''' them.
    ''' </summary>
    Private Structure PhaseColumns
        Public Const SORTCOL As String = "PhaseSortColumn"
        Public Const LABELCOL As String = "PhaseLabelColumn"
    End Structure
    Private Structure PhaseItemColumns
        Public Const SORTCOL As String = "PhaseItemSortColumn"
        Public Const LABELCOL As String = "PhaseItemLabelColumn"
        Public Const VALUECOL As String = "PhaseItemValueColumn"
    End Structure

#End Region

#Region "Creation Code"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Events"

    Private Event ProjectChanged()

#End Region

#Region "Controls and Members"

    Private BTNBACKCOLOR = Color.FromArgb(214, 223, 236)
    Private BTNHIGHLIGHTCOLOR = Color.FromArgb(255, 210, 79)

    ''' <summary>
    ''' Also used around programmatic Checked changes on chkTemplate so its handler does not run
    ''' again.
    ''' </summary>
    Private IsProjectLoading As Boolean = False              'set when project loading to suppress change events

    'UI Members

    Private WithEvents mProj As Project = Nothing            'the project being displayed/edited
    Private WithEvents ParentControl As ProjectManagerControl = Nothing

    'reference to the parent control

#End Region

#Region "Property and Accessors"

    Private ReadOnly Property IsTemplate As Boolean
        Get
            ' Without a project, nothing is a template, so the template-only locks do not apply.
            If mProj Is Nothing Then
                Return False
            Else
                Return mProj.ProjItem.IsTemplate
            End If
        End Get
    End Property

    Private Property Proj As Project
        Get
            Return mProj
        End Get
        Set(value As Project)

            mProj = value
            ' Every assignment, including Nothing, rebuilds the toolbar and grid state through
            ' SetControlsState.
            RaiseEvent ProjectChanged()

        End Set
    End Property

    ''' <summary>
    ''' Maps each item with a pending action to the message id sent for it; the container's reply is
    ''' matched back by that id.
    ''' </summary>
    Private ItemActionMessages As New Dictionary(Of ItemBase, System.Guid)

#End Region

#Region "Public Methods"

    Private Sub linkCustomer_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkCustomer.LinkClicked

        'if e.<button> = LEFT then find the customer for this proj (if any) and open it up

        If Proj IsNot Nothing AndAlso e.Button = MouseButtons.Left AndAlso Not String.IsNullOrEmpty(linkCustomer.Text) Then

            ' Filter text with the customer id in quotes, such as [CustomerId] = '<guid>'.
            Dim args As String = "[CustomerId] = '" & Proj.ProjItem.CustomerId.ToString & "'"

            ParentControl.InteropUserControl_SendMsg(MsgType.OpenCustomerLocationOrJob, Guid.Empty, args)

        End If

    End Sub

    Private Sub btnProjectList_Click(sender As Object, e As EventArgs) Handles btnProjectList.Click

        'bring up the list of available projects

        'open the existing project list (in a popup dialog form)
        '
        Dim newForm As New ProjectListForm
        newForm.ParentControl = ParentControl

        'hook up to the list's "delete" event for any open docs                             '+++
        AddHandler newForm.PList.ListItemDeleteEvent, AddressOf ListItemDeleted

        'hook up to the list's "rename" event for any open docs                             '+++
        AddHandler newForm.PList.ListItemRenameEvent, AddressOf ListItemRenamed

        If newForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' Comparing a Guid with Nothing tests for Guid.Empty; an empty selection loads
            ' nothing.
            If newForm.SelectedProjectId <> Nothing Then
                LoadProject(newForm.SelectedProjectId, True)
            End If
        End If

        'clean up
        '
        RemoveHandler newForm.PList.ListItemDeleteEvent, AddressOf ListItemDeleted
        ' Removed before Dispose, so the list form no longer calls into this control.
        RemoveHandler newForm.PList.ListItemRenameEvent, AddressOf ListItemRenamed
        newForm.Dispose()

    End Sub

    Private Sub btnUndo_Click(sender As Object, e As EventArgs) Handles btnUndo.Click

        'revert data edits back to last save

        LoadProject(Proj.ProjItem.Id, True)
        SetEditButtonsEnabled(False)

    End Sub

    Private Sub btnRename_Click(sender As Object, e As EventArgs) Handles btnRename.Click

        'rename an existing project

        Dim newProjName As String = Proj.ProjItem.ILabel
        Dim msg As String = "Please enter a new name for your project."

        If My.Globals.GetNewProjectName(newProjName, msg, ParentControl.DL) Then

            Proj.ProjItem.ILabel = newProjName
            ProjectNameLabel.Text = newProjName

            'if in data entry mode update instantly, else wait for from save click

            If ParentControl.EditMode = FormEditMode.Design Then
                ' In design mode the rename waits for Save. Otherwise it is saved now and the
                ' container caption is updated through RenameProject.
                SetEditButtonsEnabled(True)
            Else
                Proj.ProjItem.Save()
                ParentControl.InteropUserControl_SendMsg(MsgType.SetCaption, Proj.ProjItem.Id, newProjName)
            End If

        End If

    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click

        'save this project with a new name and ID

        Dim newProjName As String = "Copy of " & Proj.ProjItem.ILabel
        Dim msg As String = "Please enter a name for your project copy."

        If My.Globals.GetNewProjectName(newProjName, msg, ParentControl.DL) Then

            'do the copy now
            '
            Dim newGuid As Guid = ProjectList.CopyProject(Proj.ProjItem.Id, newProjName, ParentControl.LinkedCustomerId, ParentControl.DL)

            'tell any other controls
            '
            ParentControl.InteropUserControl_SendMsg(MsgType.OpenNewCopy, newGuid, newProjName)

        End If

    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        'delete this project - but first dbl-verify that the user wants to

        Dim msg As String = "This will permanently delete the current project and all of its data.  Are you sure you wish to continue?"
        Dim Title As String = "Delete Project and Data?"
        Dim DlgBoxStyle As MsgBoxStyle = CType(MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle)

        'if the user responds with "no" ignore the click
        '
        If MsgBox(msg, DlgBoxStyle, Title) = MsgBoxResult.Yes Then
            ProjectList.DeleteProject(Proj.ProjItem.Id, ParentControl.DL)
            ' The project object is still in memory after the delete, so its id and label can be
            ' sent with the close message.
            ParentControl.InteropUserControl_SendMsg(MsgType.closeProject, Proj.ProjItem.Id, Proj.ProjItem.ILabel)
        End If

    End Sub

    Private Sub btnSaveExit_Click(sender As Object, e As EventArgs) Handles btnSaveExit.Click

        'save the project and remove the control
        '
        Proj.Save()

        ' Captured before CloseProject, which sets Proj to Nothing.
        Dim id As Guid = Proj.ProjItem.Id
        Dim Name As String = Proj.ProjItem.ILabel

        CloseProject(True)

        ParentControl.InteropUserControl_SendMsg(MsgType.closeProject, id, Name)

    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click

        'discard edits and close (no save)
        'if not discarding, leave it alone (can still be closed using red X or right-click menu on tab control
        '
        If btnSave.Enabled Then

            Select Case AskSaveEdits()

                Case MsgBoxResult.Yes
                    ' The id is captured before Save, and the id after saving is sent as text. The
                    ' container can then match the tab even if the two differ.
                    Dim saveId As Guid = Proj.ProjItem.Id
                    Proj.Save()
                    ParentControl.InteropUserControl_SendMsg(MsgType.ReplaceProjectId, saveId, Proj.ProjItem.Id.ToString)

                Case MsgBoxResult.No
                    'nothing to do here - just break out of select (and case statement) and proceed

                Case Else
                    ' Cancel leaves the project open and unsaved.
                    Exit Sub        'abort close altogether if not Yes or no

            End Select

        End If

        ' Stays Guid.Empty with an empty name when no project is open, and that is what the close
        ' message carries.
        Dim id As Guid = Nothing
        Dim Name As String = String.Empty

        If Proj IsNot Nothing AndAlso Proj.ProjItem IsNot Nothing Then
            id = Proj.ProjItem.Id
            Name = Proj.ProjItem.ILabel
        End If

        CloseProject(True)
        ParentControl.InteropUserControl_SendMsg(MsgType.closeProject, id, Name)

    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        'save from data entry mode

        Dim id As Guid = Proj.ProjItem.Id

        Proj.Save()
        ParentControl.ProjectName = Proj.ProjItem.ILabel
        ' Rebuilding the phases after the save also empties the items grid until a phase is chosen
        ' again.
        AddAllPhases()
        SetEditButtonsEnabled(False)

        ParentControl.InteropUserControl_SendMsg(MsgType.ReplaceProjectId, id, Proj.ProjItem.Id.ToString)


    End Sub

    Private Sub btn_MouseEnterOldStyle(sender As Object, e As EventArgs) Handles btnPhaseDown.MouseEnter,
                                                                                 btnPhaseUp.MouseEnter,
                                                                                 btnItemDown.MouseEnter,
                                                                                 btnItemUp.MouseEnter,
                                                                                 btnPhaseEdit.MouseEnter,
                                                                                 btnPhaseItemEdit.MouseEnter

        Dim btn As Button = TryCast(sender, Button)

        If btn IsNot Nothing AndAlso btn.Enabled Then
            btn.BackgroundImage = My.Resources.Highlight
        End If

    End Sub

    Private Sub btn_MouseLeaveOldStyle(sender As Object, e As EventArgs) Handles btnPhaseDown.MouseLeave,
                                                                                    btnPhaseUp.MouseLeave,
                                                                                    btnItemDown.MouseLeave,
                                                                                    btnItemUp.MouseLeave,
                                                                                    btnPhaseEdit.MouseLeave,
                                                                                    btnPhaseItemEdit.MouseLeave

        DirectCast(sender, Button).BackgroundImage = Nothing

    End Sub

    Private Sub btn_MouseEnterNewStyle(sender As Object, e As System.EventArgs) Handles btnSave.MouseEnter,
                                                                                        btnExit.MouseEnter,
                                                                                        btnUndo.MouseEnter,
                                                                                        btnEditMode.MouseEnter,
                                                                                        btnCopy.MouseEnter

        'mouse enter for new toolbar style buttons
        'the BTN paint event does the formatting when not hovering

        Dim btn As Button = CType(sender, Button)
        If btn.Enabled Then
            btn.ForeColor = ObraVan.ObraVan.ColorEnums.MenuColors.HoverForeColor
        End If

    End Sub

    Private Sub btn_MouseLeaveNewStyle(sender As Object, e As System.EventArgs) Handles btnSave.MouseLeave,
                                                                                        btnExit.MouseLeave,
                                                                                        btnUndo.MouseLeave,
                                                                                        btnEditMode.MouseLeave,
                                                                                        btnCopy.MouseLeave

        'mouse leave for new toolbar style buttons
        'fix the fore color, paint does the mark

        CType(sender, Button).ForeColor = ObraVan.ObraVan.ColorEnums.MenuColors.TextColor1

    End Sub

    Private Sub btn_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles btnSave.Paint,
                                                                                            btnUndo.Paint,
                                                                                            btnRename.Paint,
                                                                                            btnDelete.Paint


        'replace FIRST BUTTON ONLY GRAPHIC w/ forecolor change to mark "enabled" in toolbar buttons

        Dim btn As Button = CType(sender, Button)

        Dim rc As Rectangle = btn.ClientRectangle
        ' Shrinks by 3 px on every side; a 115 x 27 button gives a 109 x 21 area.
        rc.Inflate(-3, -3)                                  'leave room for BTN shadow

        Dim cap As String = btn.Text.Replace("&", String.Empty)
        Dim fnt As Font = btn.Font

        Using b = New SolidBrush(btn.BackColor)
            e.Graphics.FillRectangle(b, rc)
        End Using

        Using sf As New StringFormat
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            If Not btn.Enabled Then
                ControlPaint.DrawStringDisabled(e.Graphics, cap, fnt, SystemColors.Control, rc, sf)
            End If
        End Using

    End Sub

    Private Sub btnTestStuff_Click(sender As Object, e As EventArgs) Handles btnTestStuff.Click

        'toggle the enabled on the primary grid item

        If PhasesGrid IsNot Nothing AndAlso PhasesGrid.CurrentRow IsNot Nothing AndAlso PhasesGrid.CurrentRow.Index >= 0 Then

            Dim ticur As ItemBase = TryCast(PhasesGrid.CurrentRow.Tag, ItemBase)
            If ticur IsNot Nothing Then
                ticur.IEnabled = CType(Not ticur.IEnabled, PreReqEvalResult)
            End If

        End If

    End Sub

    Private Sub btnEditMode_Click(sender As Object, e As EventArgs) Handles btnEditMode.Click

        'toggle the edit mode

        If ParentControl.EditMode = FormEditMode.DataEntry Then

            ParentControl.EditMode = FormEditMode.Design

        ElseIf ParentControl.EditMode = FormEditMode.Design Then

            'if in save mode (btn enabled) ask if user wants to save or undo
            '
            If Proj IsNot Nothing AndAlso btnSave.Enabled Then
                Select Case AskSaveEdits()

                    Case MsgBoxResult.Yes
                        ' Yes saves through the Save button's handler, and No reloads the last
                        ' saved copy; Cancel stays in design mode.
                        btnSave_Click(btnEditMode, New EventArgs)

                    Case MsgBoxResult.No
                        btnUndo_Click(btnEditMode, New EventArgs)

                    Case Else
                        Exit Sub        'abort close altogether if not Yes or no
                End Select
            End If

            ParentControl.EditMode = FormEditMode.DataEntry

        End If

    End Sub

    Private Sub btnUpDown_Click(sender As Object, e As EventArgs) Handles btnPhaseDown.Click, btnPhaseUp.Click, btnItemDown.Click, btnItemUp.Click

        'this may require re-sorting or moving
        'temp disable sort, move row down, bump both sort vals, re-enable sort and sort by ascending
        'does NOT change the selected row

        Dim grid As DataGridView = Nothing
        Dim upBtn As Boolean = False

        Dim sortCellName As String = Nothing

        If ReferenceEquals(sender, btnPhaseUp) Then
            grid = PhasesGrid
            sortCellName = PhaseColumns.SORTCOL
            upBtn = True
        ElseIf ReferenceEquals(sender, btnPhaseDown) Then
            grid = PhasesGrid
            sortCellName = PhaseColumns.SORTCOL
        ElseIf ReferenceEquals(sender, btnItemUp) Then
            grid = PhaseItemsGrid
            sortCellName = PhaseItemColumns.SORTCOL
            upBtn = True
        ElseIf ReferenceEquals(sender, btnItemDown) Then
            grid = PhaseItemsGrid
            sortCellName = PhaseItemColumns.SORTCOL
        End If

        If grid IsNot Nothing AndAlso grid.CurrentRow IsNot Nothing Then
            If upBtn Then
                ' Guard against the first row; moving up from index 0 would read row -1.
                If grid.CurrentRow.Index <= 0 Then Exit Sub
                ' Moving up swaps sort values with the row above: the current row goes down by 1
                ' and the previous row goes up by 1. For example, with sorts 3 and 4 and the
                ' current row at 4, the values become 4 and 3, and the sort below reorders them.
                ' This assumes neighbouring rows hold consecutive sort values.
                grid.CurrentRow.Cells(sortCellName).Value -= 1
                grid.Rows(grid.CurrentRow.Index - 1).Cells(sortCellName).Value += 1
            Else
                ' Guard against the last row; moving down from the last index would read past the
                ' end of Rows.
                If grid.CurrentRow.Index >= grid.Rows.Count - 1 Then Exit Sub
                grid.CurrentRow.Cells(sortCellName).Value += 1
                grid.Rows(grid.CurrentRow.Index + 1).Cells(sortCellName).Value -= 1
            End If
            ' Sorting ascending on the sort column is what actually moves the row. Each sort-cell
            ' write above raises CellValueChanged, which copies the new number into the row's item
            ' ISort.
            grid.Sort(grid.Columns(sortCellName), System.ComponentModel.ListSortDirection.Ascending)
            If ReferenceEquals(grid, PhasesGrid) Then
                UpdatePhaseButtons()
            ElseIf ReferenceEquals(grid, PhaseItemsGrid) Then
                UpdatePhaseItemButtons()
            End If

            SetEditButtonsEnabled(True)
        End If

    End Sub

    Private Sub chkTemplate_CheckedChanged(sender As Object, e As EventArgs) Handles chkTemplate.CheckedChanged

        'change project to or from a template - invalidate current cust link

        'suppressed or data entry mode - ignore checkbox is in non-edit now
        '
        If IsProjectLoading Then
            Exit Sub
        End If

        If ParentControl.EditMode = FormEditMode.Design Then

            If chkTemplate.Checked Then

                'asking to save the project
                If btnSave.Enabled Then     'save switch may not be on yet
                    Select Case AskSaveEdits()

                        Case MsgBoxResult.Yes

                            'return on no warning, exit on yes
                            If DoNotLoseCustomerLink() Then
                                Exit Sub
                            End If

                            ' Set before btnSave_Click so the full project save stores the
                            ' template state.
                            Proj.ProjItem.IsTemplate = True
                            btnSave_Click(chkTemplate, New EventArgs)
                            ClearCustomerLink()
                            SetControlsState()

                        Case MsgBoxResult.No

                            'return on no warning, exit on yes
                            If DoNotLoseCustomerLink() Then
                                Exit Sub
                            End If

                            ' Undo reloads the project, and the reload resets the check box to the
                            ' stored value. It is checked again under the flag so the handler does
                            ' not run a second time.
                            btnUndo_Click(btnEditMode, New EventArgs)
                            IsProjectLoading = True
                            chkTemplate.Checked = True
                            IsProjectLoading = False

                            Proj.ProjItem.IsTemplate = True
                            Proj.ProjItem.Save()
                            ClearCustomerLink()
                            SetControlsState()

                        Case Else
                            ' Cancel puts the box back without converting, under the flag so this
                            ' handler is not re-entered.
                            IsProjectLoading = True
                            chkTemplate.Checked = False
                            IsProjectLoading = False

                    End Select

                Else

                    ' No pending edits, so only the project item is saved, not the whole project.
                    If DoNotLoseCustomerLink() Then
                        Exit Sub
                    End If

                    Proj.ProjItem.IsTemplate = True
                    Proj.ProjItem.Save()
                    ClearCustomerLink()
                    SetControlsState()

                End If


            Else

                'converting from template to actual project
                Proj.ProjItem.IsTemplate = False
                SetControlsState()
                SetEditButtonsEnabled(True)

            End If

        Else

            'ViewEnterData mode should not be able to do a save checking change
            Throw New NotImplementedException("chkTemplate_CheckedChanged in data entry mode.")

        End If


    End Sub

    Private Sub chkActive_CheckedChanged(sender As Object, e As EventArgs) Handles chkActive.CheckedChanged

        'set active state

        Proj.ProjItem.IsActive = chkActive.Checked

        ' Design mode defers the write to Save; data-entry mode saves the project item at once.
        If ParentControl.EditMode = FormEditMode.Design Then
            SetEditButtonsEnabled(True)
        Else
            Proj.ProjItem.Save()
        End If

    End Sub

    Private Sub btnPhaseEdit_Click(sender As Object, e As EventArgs) Handles btnPhaseEdit.Click

        'telling container to show the context menu

        Dim loc As Point = New Point(btnPhaseEdit.Left, btnPhaseEdit.Top + btnPhaseEdit.Height + 3)

        Dim nowhere As Boolean = True
        If PhasesGrid IsNot Nothing AndAlso PhasesGrid.CurrentRow IsNot Nothing Then
            nowhere = False
        End If

        UIHelper.RaiseCustomEditControlRightClick(False, nowhere, PhasesGrid, btnPhaseEdit.Parent, loc)

    End Sub

    Private Sub btnPhaseItemEdit_Click(sender As Object, e As EventArgs) Handles btnPhaseItemEdit.Click

        'act like a right click on the grid at top left of button

        If PhasesGrid IsNot Nothing AndAlso PhasesGrid.CurrentRow IsNot Nothing Then

            Dim loc As Point = New Point(btnPhaseItemEdit.Left, btnPhaseItemEdit.Top + btnPhaseItemEdit.Height + 3)

            Dim nowhere As Boolean = True
            If PhaseItemsGrid IsNot Nothing AndAlso PhaseItemsGrid.CurrentRow IsNot Nothing Then
                nowhere = False
            End If

            UIHelper.RaiseCustomEditControlRightClick(True, nowhere, PhaseItemsGrid, btnPhaseItemEdit.Parent, loc)
        End If

    End Sub

    Private Sub DataGridView_MouseClick(sender As Object, e As MouseEventArgs) Handles PhasesGrid.MouseClick, PhaseItemsGrid.MouseClick

        'if right button then show the popup context menu
        'if no menu then they clicked outside of a row, handle that
        'if double left then edit the phase or phase item

        'EDIT MODE ONLY
        If Proj Is Nothing OrElse IsTemplate OrElse e.Button <> MouseButtons.Right Then Exit Sub

        'the switch was on data entry mode and save accepted before getting here
        '
        Dim grid As DataGridView = CType(sender, DataGridView)
        Dim hit As DataGridView.HitTestInfo = grid.HitTest(e.X, e.Y)
        Dim phaseitems As Boolean = (grid.Name = PhaseItemsGrid.Name)
        ' A click outside any cell gives the add-only menu instead of the item menu.
        Dim nowhere As Boolean = hit.Equals(DataGridView.HitTestInfo.Nowhere)

        'if a good enough hit need to set the current cell so stylings work right
        '...also set selected manually bc "cell already selected" triggers no system select event
        '
        If Not nowhere Then
            grid.CurrentCell = grid.Item(hit.ColumnIndex, hit.RowIndex)
            grid.CurrentCell.Selected = True
        End If

        ShowGridMenu(phaseitems, nowhere, grid, grid, e.Location)

    End Sub

    Private Sub PhaseItemsGrid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles PhaseItemsGrid.CellValueChanged

        'PHASE ITEM cell change
        'update the Item with the current grid cell value

        'no need to suppress DURING load - the EditMode will be NOT AV when IsLoading set (changed only AFTER carve/pave)

        If e.RowIndex < 0 Then Return

        'get the row and column we are changing
        '
        Dim item = CType(PhaseItemsGrid.Rows(e.RowIndex).Tag, ItemBase)
        Dim cell As DataGridViewCell = PhaseItemsGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Dim colName = PhaseItemsGrid.Columns(e.ColumnIndex).Name
        ' Only label and sort edits call the worker here, and they pass False, so no job or email
        ' is started from this handler. Value edits only update IValue.
        Dim triggerActions As Boolean = False

        Select Case colName

            Case PhaseItemColumns.LABELCOL
                If item.ILabel <> cell.Value Then
                    triggerActions = True
                    item.ILabel = CType(cell.Value, String)
                End If

            Case PhaseItemColumns.SORTCOL
                If item.ISort <> cell.Value Then
                    triggerActions = True
                    item.ISort = CInt(cell.Value)
                End If

            Case PhaseItemColumns.VALUECOL

                ' A DBNull cell is stored as Nothing rather than converted to a string.
                If IsDBNull(cell.Value) Then
                    item.IValue = Nothing
                Else
                    item.IValue = CType(cell.Value, String)
                End If

            Case Else
                ' Any column not named in PhaseItemColumns throws. A new grid column needs a case
                ' here.
                Throw New Exception("Unknown Phase Items Grid Column")


        End Select

        If triggerActions Then
            ItemValueChangedWorker(item, False)
        End If

    End Sub

    Private Sub PhasesGrid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles PhasesGrid.CellValueChanged

        'PHASES  cell change
        'update the Item with the current grid cell value

        'no need to suppress DURING load - the EditMode will be NOT AV when IsLoading set (changed only AFTER carve/pave)

        If e.RowIndex < 0 Then Return

        'get the row and column we are changing
        '
        Dim item As ItemBase = CType(PhasesGrid.Rows(e.RowIndex).Tag, ItemBase)
        Dim cell As DataGridViewCell = PhasesGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Dim colName = PhasesGrid.Columns(e.ColumnIndex).Name

        Select Case colName

            Case PhaseColumns.LABELCOL
                item.ILabel = CType(cell.Value, String)

            Case PhaseColumns.SORTCOL
                item.ISort = CInt(cell.Value)

            Case Else
                Throw New Exception("Unknown Phases Grid Column")


        End Select

        If ParentControl.EditMode = FormEditMode.Design Then
            SetEditButtonsEnabled(True)
        Else
            ' Phase cells change only in design mode; the labels are read-only and the arrows are
            ' hidden in data-entry mode.
            Throw New NotImplementedException("PhasesGrid_CellValueChanged but not in Design mode.")
        End If

    End Sub

    Private Sub PhasesGrid_CurrentCellChanged(sender As Object, e As EventArgs) Handles PhasesGrid.CurrentCellChanged

        'clicking on a phase label (current cell) - this updates the phase items grid to that phase

        If PhasesGrid.CurrentRow Is Nothing Then
            GridDisposeRows(PhaseItemsGrid)
        Else
            ' Rebuilds the items grid for the newly selected phase; with no current row the items
            ' grid is simply emptied.
            AddAllPhaseItems(CType(PhasesGrid.CurrentRow.Tag, PhaseItem))
            ' No item is current after a phase change, so the item up/down buttons stay disabled
            ' until the user picks an item.
            PhaseItemsGrid.CurrentCell = Nothing
        End If

        DisableUpDownButtons()

    End Sub

    Private Sub PhaseItemsGrid_SelectionChanged(sender As Object, e As EventArgs) Handles PhaseItemsGrid.SelectionChanged
        UpdatePhaseItemButtons()
    End Sub
    ''' <summary>
    ''' The controls that the item cells host are hidden when the grid scrolls, so none stays over
    ''' the rows scrolled in; each cell shows its own again when it repaints.
    ''' </summary>
    Private Sub PhaseItemsGrid_Scroll(sender As Object, e As ScrollEventArgs) Handles PhaseItemsGrid.Scroll
        For Each hosted As Control In PhaseItemsGrid.Controls
            If TypeOf hosted Is IDataGridViewEditingControl AndAlso hosted IsNot PhaseItemsGrid.EditingControl Then hosted.Visible = False
        Next
    End Sub
    Private Sub PhasesGrid_SelectionChanged(sender As Object, e As EventArgs) Handles PhasesGrid.SelectionChanged
        UpdatePhaseButtons()
    End Sub

    Private Sub PhaseItemsGrid_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles PhaseItemsGrid.CellValidating

        'checks invalid cells for the item data entry grid

        If TypeOf (PhaseItemsGrid(e.ColumnIndex, e.RowIndex)) Is TextCell Then

            Dim c As TextCell = DirectCast(PhaseItemsGrid(e.ColumnIndex, e.RowIndex), TextCell)

            If Not c.IsValid() Then
                If IsTemplate Then
                    Throw New NotImplementedException("PhaseItemsGrid_CellValidating in a Template project.")
                Else
                    ' Cancel keeps the user in the invalid cell until the entry parses. Only
                    ' TextCell values are checked here.
                    e.Cancel = True
                    Const myStyle As MsgBoxStyle = MsgBoxStyle.Exclamation
                    Const title As String = "Invalid Data Entry"
                    Dim myMessage As String = "Please enter a valid " & c.FormatName() & " value."
                    MsgBox(myMessage, myStyle, title)
                End If
            End If

        End If

    End Sub

    Private Sub PhaseItemsGrid_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles PhaseItemsGrid.DataError

        ' Cancel stops the grid's own error dialog; the exception text is shown instead.
        e.Cancel = True
        Const myStyle As MsgBoxStyle = MsgBoxStyle.Exclamation
        Const title As String = "Unexpected Data Error"
        Dim myMessage As String = "Date error - please correct the data if possible." & vbCrLf & vbCrLf & e.Exception.ToString

        MsgBox(myMessage, myStyle, title)

    End Sub

    Private Sub ItemSetupEditMenu_Click(sender As Object, e As EventArgs) Handles ItemSetupEditMenu.Click

        'edit a ITEM

        If Not TypeOf DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Tag Is DataGridView Then Exit Sub

        Dim grid As DataGridView = DirectCast(DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Tag, DataGridView)

        'if a phase item edit - open a textitem object dialog
        '  if a phase - edit the phase name

        Dim theForm As New EditItemForm(Proj)
        theForm.ParentControl = ParentControl

        Dim lblColName As String = Nothing
        Dim valColName As String = Nothing

        If ReferenceEquals(grid, PhasesGrid) Then
            lblColName = PhaseColumns.LABELCOL
        ElseIf ReferenceEquals(grid, PhaseItemsGrid) Then
            lblColName = PhaseItemColumns.LABELCOL
            valColName = PhaseItemColumns.VALUECOL
        End If

        theForm.IsNewItem = False
        ' After OK, label and value are read back from theForm.OriginalItem. Writing them into the
        ' cells raises CellValueChanged, which pushes them into the row's item.
        theForm.OriginalItem = CType(grid.CurrentRow.Tag, ItemBase)

        If theForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            'copy the changes back to the grid for display
            '
            grid.CurrentRow.Cells(lblColName).Value = theForm.OriginalItem.ILabel
            ' Phases have no value column, so only the label is copied for the phases grid.
            If valColName IsNot Nothing Then
                grid.CurrentRow.Cells(valColName).Value = theForm.OriginalItem.IValue
            End If

            SetEditButtonsEnabled(True)

        End If

        theForm.Dispose()

    End Sub

    Private Sub PreReqValuesEditMenu_Click(sender As Object, e As EventArgs) Handles PreReqValuesEditMenu.Click

        'edit the prereqs for this item
        '

        If Not TypeOf CType(sender, ToolStripMenuItem).GetCurrentParent.Tag Is DataGridView Then Exit Sub

        Dim grid As DataGridView = CType(CType(sender, ToolStripMenuItem).GetCurrentParent.Tag, DataGridView)
        Dim item As ItemBase = CType(grid.CurrentRow.Tag, ItemBase)

        Dim dlg As New PreRequisitesDialog(Proj, item)
        dlg.ParentControl = ParentControl

        'all the work gets done internally - if cancel deletes it, it adds the row in the parent
        '
        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            'if in design mode send edits to the project without worrying about save status
            'allows full undo on top level undo button
            '
            If ParentControl.EditMode = FormEditMode.Design Then
                Proj.RemoveReplacePreReqs(item, dlg.PreReqs)
                SetEditButtonsEnabled(True)
            Else
                For Each oldPreReq As PreReq In Proj.PreReqList(item)
                    If Not dlg.PreReqs.ContainsKey(New DoubleGuid With {.Guid1 = oldPreReq.ItemId, .Guid2 = oldPreReq.RItemId}) Then ParentControl.DL.DeleteReq(oldPreReq.ItemId, oldPreReq.RItemId)
                Next
                Proj.RemoveReplacePreReqs(item, dlg.PreReqs)
                For Each PreReqItem As PreReq In dlg.PreReqs.Values
                    PreReqItem.Save()
                Next

                'dialog triggers evaluate all, only need to save if thats different
                Dim ieSav As PreReqEvalResult = item.IEnabled
                item.IEnabled = item.IEnabledCalculated
                If item.IEnabled <> ieSav Then item.Save()

            End If

        End If

    End Sub

    Private Sub ItemDataEditMenu_Click(sender As Object, e As EventArgs) Handles ItemDataEditMenu.Click

        'start editing the cell in the right click
        '
        If TypeOf CType(sender, ToolStripMenuItem).GetCurrentParent.Tag Is DataGridView Then
            Dim grid = CType(CType(sender, ToolStripMenuItem).GetCurrentParent.Tag, DataGridView)
            If grid.CurrentRow IsNot Nothing Then
                Dim cell = grid.CurrentRow.Cells(PhaseItemColumns.VALUECOL)
                If cell IsNot Nothing Then
                    Select Case True
                        Case TypeOf cell Is LinkCell
                            With CType(cell, LinkCell)
                                .Selected = True
                                .BeginEdit()
                            End With
                        Case TypeOf cell Is JobCell
                            CType(cell, JobCell).BeginEdit()
                        Case TypeOf cell Is LocationCell
                            CType(cell, LocationCell).BeginEdit()
                        Case TypeOf cell Is CustomerCell
                            CType(cell, CustomerCell).BeginEdit()
                        Case TypeOf cell Is AssetCell
                            CType(cell, AssetCell).BeginEdit()
                        Case TypeOf cell Is EmployeeCell
                            CType(cell, EmployeeCell).BeginEdit()
                        Case TypeOf cell Is EmailCell
                            CType(cell, EmailCell).BeginEdit()
                        Case Else
                            cell.Selected = True
                    End Select
                End If
            End If
        End If

    End Sub

    Private Sub ItemDataClearMenu_Click(sender As Object, e As EventArgs) Handles ItemDataClearMenu.Click

        'clear the contents of the CELL being right clicked on
        '
        If TypeOf CType(sender, ToolStripMenuItem).GetCurrentParent.Tag Is DataGridView Then
            Dim grid = CType(CType(sender, ToolStripMenuItem).GetCurrentParent.Tag, DataGridView)
            If grid.CurrentRow IsNot Nothing Then
                Dim cell = grid.CurrentRow.Cells(PhaseItemColumns.VALUECOL)
                If cell IsNot Nothing Then
                    Select Case True
                        Case TypeOf cell Is JobCell
                            CType(cell, JobCell).ClearEditControl()
                        Case TypeOf cell Is LocationCell
                            CType(cell, LocationCell).ClearEditControl()
                        Case TypeOf cell Is CustomerCell
                            CType(cell, CustomerCell).ClearEditControl()
                        Case TypeOf cell Is AssetCell
                            CType(cell, AssetCell).ClearEditControl()
                        Case TypeOf cell Is EmployeeCell
                            CType(cell, EmployeeCell).ClearEditControl()
                        Case TypeOf cell Is EmailCell
                            CType(cell, EmailCell).ClearEditControl()
                        Case Else
                            cell.Value = Nothing
                    End Select
                End If
            End If
        End If

    End Sub

    Private Sub ItemSetupDeleteMenu_Click(sender As Object, e As EventArgs) Handles ItemSetupDeleteMenu.Click

        'phase or item delete
        If TypeOf DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Tag Is DataGridView Then

            Dim grid As DataGridView = CType(DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Tag, DataGridView)
            Dim item As ItemBase = CType(grid.CurrentRow.Tag, ItemBase)

            Dim style As MsgBoxStyle = MsgBoxStyle.OkOnly
            Dim msg As String = String.Empty
            Dim title As String = String.Empty

            Dim isPhases As Boolean = ReferenceEquals(grid, PhasesGrid)
            Dim isItems As Boolean = ReferenceEquals(grid, PhaseItemsGrid)

            ' Only decides the warning wording and icon; the delete goes ahead either way when Yes
            ' is chosen.
            Dim extPRs As List(Of ItemBase) = Proj.ExternalDependentItems(item)

            If isPhases Then
                If extPRs.Count > 0 Then
                    msg = "Other items use items in this phase as prerequisites.  Deleting this phase will break those dependencies.  Continue with deleting this phase?"
                    title = "Delete Project Phase?"
                    style = CType(MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle)
                Else
                    msg = "Delete the current Project Phase and all if its items?"
                    title = "Delete Project Phase?"
                    style = CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle)
                End If
            ElseIf isItems Then
                If extPRs.Count > 0 Then
                    msg = "Other items use this item as a prerequisite.  Deleting this item will break those dependencies.  Continue with deleting this item?"
                    title = "Delete Project Item?"
                    style = CType(MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, MsgBoxStyle)
                Else
                    msg = "Delete the current Project Item?"
                    title = "Delete Project Item?"
                    style = CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle)
                End If
            End If

            If MsgBox(msg, style, title) = MsgBoxResult.Yes Then
                'delete the item
                '
                Proj.DeleteSort(item)
                ' The row is removed only after the project calls, because grid.CurrentRow must
                ' still be the deleted row when GridDisposeRow runs.
                Proj.DeleteItem(item) 'includes generating any actions needed '
                GridDisposeRow(grid, grid.CurrentRow)

                'update any buttons for grid state
                '
                If isPhases Then
                    UpdatePhaseButtons()
                ElseIf isItems Then
                    UpdatePhaseItemButtons()
                End If

                SetEditButtonsEnabled(True)

            End If
        End If

    End Sub

    Private Sub ItemSetupInsertBeforeMenu_Click(sender As Object, e As EventArgs) Handles ItemSetupInsertBeforeMenu.Click, ItemSetupInsertAfterMenu.Click

        'bring up the EditItem form to insert before/after the item currently selected in the grid
        If Not TypeOf DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Tag Is DataGridView Then Exit Sub

        'offset is 0 for before, 1 for after
        Dim offset As Integer = 0
        ' Offset 0 inserts before the current row and 1 inserts after it. The same offset is added
        ' to both the new ISort and the row index. For example, with rows sorted 1, 2, 3 and the
        ' current row at index 1, After creates sort 3 at index 2 and the old third row is bumped
        ' to 4.
        If ReferenceEquals(sender, ItemSetupInsertAfterMenu) Then offset = 1

        Dim grid As DataGridView = CType(DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Tag, DataGridView)

        'if a phase item edit - open a textitem object dialog
        '  if a phase - edit the phase name

        Dim theForm As New EditItemForm(Proj)
        theForm.ParentControl = ParentControl

        Dim newParent As PhaseItem = Nothing 'if phase item then the parent phase is loaded
        Dim item As ItemBase = CType(grid.CurrentRow.Tag, ItemBase)

        If ReferenceEquals(grid, PhasesGrid) Then
            theForm.OriginalItem = New PhaseItem(Proj, Guid.NewGuid, Proj.ProjItem.Id, "New Phase", item.ISort + offset,
                                                 CType(-1, PreReqEvalResult), False, ParentControl.DL)
        ElseIf ReferenceEquals(grid, PhaseItemsGrid) Then
            newParent = CType(PhasesGrid.CurrentRow.Tag, PhaseItem)
            theForm.OriginalItem = New TextItem(Proj, Guid.NewGuid, newParent.Id, "New Text Item", Nothing,
                                                item.ISort + offset, CType(-1, PreReqEvalResult),
                                                    False, Nothing, ParentControl.DL)
        End If

        If theForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            'fix the parent grid
            Proj.AddItem(theForm.OriginalItem)
            If ReferenceEquals(grid, PhasesGrid) Then
                ' InsertPhase bumps the sort cells of every later row by 1. That keeps the grid
                ' sequence consecutive, which the up/down buttons depend on.
                InsertPhase(DirectCast(theForm.OriginalItem, PhaseItem), grid.CurrentRow.Index + offset)
                UpdatePhaseButtons()
            ElseIf ReferenceEquals(grid, PhaseItemsGrid) Then
                InsertPhaseItem(theForm.OriginalItem, grid.CurrentRow.Index + offset)
                UpdatePhaseItemButtons()
            End If

            SetEditButtonsEnabled(True)

        End If

        Try
            theForm.Dispose()
        Catch
            'just kinda cheaped out form closed in a not normal way....
        End Try

    End Sub

    Private Sub GridSetupAddMenu_Click(sender As Object, e As EventArgs) Handles GridSetupAddMenu.Click

        'bring up the EditItem form to insert an item at the END of a list
        If Not TypeOf DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Tag Is DataGridView Then Exit Sub

        Dim grid As DataGridView = CType(DirectCast(sender, ToolStripMenuItem).GetCurrentParent.Tag, DataGridView)

        'if a phase item add - open a textitem object dialog
        '  if a phase - open a phaseitem object dialog

        Dim theForm As New EditItemForm(Proj)
        theForm.ParentControl = ParentControl

        'if phase then load parent phase item
        Dim newParent As PhaseItem = Nothing

        If ReferenceEquals(grid, PhasesGrid) Then

            ' Added at the end with NextPhaseSort and inserted at Rows.Count, so the sort bump in
            ' InsertPhase has no later rows to touch.
            theForm.OriginalItem = New PhaseItem(Proj, Guid.NewGuid, Proj.ProjItem.Id, "New Phase",
                                                    Proj.NextPhaseSort, CType(-1, PreReqEvalResult), False,
                                                        ParentControl.DL)
        ElseIf ReferenceEquals(grid, PhaseItemsGrid) Then
            newParent = CType(PhasesGrid.CurrentRow.Tag, PhaseItem)

            theForm.OriginalItem = New TextItem(Proj, Guid.NewGuid, newParent.Id, "New Text Item", Nothing,
                                                    Proj.NextPhaseItemSort(newParent), CType(-1, PreReqEvalResult),
                                                        False, Nothing, ParentControl.DL)
        End If

        If theForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

            'place in the proj item db
            '
            Proj.AddItem(theForm.OriginalItem)

            'fix the parent grid
            If ReferenceEquals(grid, PhasesGrid) Then
                InsertPhase(CType(theForm.OriginalItem, PhaseItem), grid.Rows.Count)
                UpdatePhaseButtons()
            ElseIf ReferenceEquals(grid, PhaseItemsGrid) Then
                InsertPhaseItem(theForm.OriginalItem, grid.Rows.Count)
                UpdatePhaseItemButtons()
            End If

            SetEditButtonsEnabled(True)

        End If

        theForm.Dispose()

    End Sub

    Private Sub MainProjectForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'configure standard fonts/colors for the new container style

        Dim styler As New StyleFormControls
        styler.Style(BaseSplit.Panel1, True, StyleFormControls.FormSection.Header)

        'clear the project name and link label caption
        '
        ProjectNameLabel.Text = String.Empty
        linkCustomer.Text = String.Empty

        'determine the parent control reference
        '
        ParentControl = Me.ParentProjectManagerControl

        'add handlers for control we monitor from the parent
        '
        AddHandler UIHelper.CustomEditControlRightClick, AddressOf ShowGridMenu

        'add the tool tips to the controls that need them
        '
        GridEditToolTip.SetToolTip(PhasesGrid, "Right-click to add/edit/remove phases.  Double-click phase to edit label.")
        GridEditToolTip.SetToolTip(PhaseItemsGrid, "Select a Phase and right-click to add/edit/remove items.  Double-click item to edit label.")
        ' Turned on only in design mode for a non-template project, by SetControlsState.
        GridEditToolTip.Active = False

        'add these in code and discard as soon as possible because they can mask un-populated controls
        '
        CustomerLinkToolTip.Active = False
        Dim tSave As New ToolTip
        tSave.SetToolTip(chkTemplate, "Project Templates cannot have data entry or design changes.  Uncheck 'Template' in design mode to edit the design, then check it again when finished.")

    End Sub

    Private Sub ListItemRenamed(ByRef oldItem As KeyValuePair(Of ProjectItem, String), ByRef newItem As KeyValuePair(Of ProjectItem, String))

        'change in rep of name
        'if same project then rename the window caption and the control

        'rep of name from list has changed
        'if current open grid is the renamed rep then rename it

        If Proj IsNot Nothing AndAlso newItem.Key.Id = Proj.ProjItem.Id Then

            Proj.ProjItem.ILabel = newItem.Value
            ProjectNameLabel.Text = Proj.ProjItem.ILabel

        End If


    End Sub

    Private Sub ListItemDeleted(ByRef item As KeyValuePair(Of ProjectItem, String))

        'item has been deleted
        'CLOSE the tab if of this item type

        If Proj IsNot Nothing AndAlso item.Key.Id = Proj.ProjItem.Id Then
            CloseProject(True)
        End If

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean

        'listen for the hidden edit mode key sequence

        Dim modifiers As Keys = keyData And Keys.Modifiers
        Dim unmasked As Keys = keyData And Keys.KeyCode

        ' Static local, so the state survives between calls on this control: 0 means nothing
        ' matched yet, 1 means Ctrl+Alt+R seen, 2 means R then J seen, 3 means R, J, B seen. Any
        ' chord without exactly Ctrl+Alt, or a wrong key, drops the state back to 0.
        Static riplayer As Integer = 0

        'ctr alt x macro indicator
        If modifiers = (Keys.Control Or Keys.Alt) Then
            Select Case riplayer
                Case 0
                    riplayer = IIf(unmasked = Keys.R, 1, 0)

                Case 1
                    riplayer = IIf(unmasked = Keys.J, 2, 0)

                Case 2
                    riplayer = IIf(unmasked = Keys.B, 3, 0)

                Case 3

                    ' Reset before acting, so the fourth chord always ends the sequence whatever
                    ' it does. A new attempt must start again from R.
                    riplayer = 0

                    Select Case unmasked

                        Case Keys.D1
                            btnTestStuff.Visible = True

                        Case Keys.D2
                            btnTestStuff.Visible = False

                        Case Keys.E
                            'special enter edit mode
                            ParentControl.EditMode = FormEditMode.Design

                        Case Keys.D
                            'special enter edit mode
                            ParentControl.EditMode = FormEditMode.DataEntry

                        Case Else
                            'trial and error '"Do You Want to Play a Game? lol!"
                            Const dlgStyle As MsgBoxStyle = MsgBoxStyle.OkOnly
                            MsgBox("I'm sorry but I can't do that, Dave.  You can't be allowed to jeopardize the mission.  The pod bay doors must remain closed, Dave.", dlgStyle, "HAL 9000 Responds")

                    End Select

                Case Else
                    riplayer = 0
            End Select
        Else
            riplayer = 0
        End If

        ' Every key, including the ones in the sequence, is still handed to the base class, so the
        ' sequence never swallows keystrokes that other controls expect.
        Return MyBase.ProcessCmdKey(msg, keyData)


    End Function

    ''' <summary>
    ''' configure the controls to remove features not allowed in current edit state
    ''' </summary>
    Private Sub SetControlsState() Handles Me.ProjectChanged, ParentControl.EditModeChanged

        If Proj Is Nothing Then

            'clear the project name and link label caption
            '
            ProjectNameLabel.Text = String.Empty

            'clear the 'is this a template?' checkbox
            '
            chkTemplate.ForeColor = ObraVan.ObraVan.ColorEnums.MenuColors.TextColor1

        Else

            'set poject name
            '
            ProjectNameLabel.Text = Proj.ProjItem.ILabel

            'set the 'is this a template?' checkbox
            chkTemplate.ForeColor = CType(IIf(IsTemplate, ObraVan.ObraVan.ColorEnums.MenuColors.HoverForeColor,
                                         ObraVan.ObraVan.ColorEnums.MenuColors.TextColor1), Color)

        End If

        'change controls that can be used (or are visible...) depending on view/edit config

        If ParentControl.EditMode = FormEditMode.Design Then

            ' Save and Undo are shown but start disabled on every refresh; SetEditButtonsEnabled
            ' turns them on after the next change.
            btnSave.Visible = True
            btnSave.Enabled = False
            btnUndo.Visible = True
            btnUndo.Enabled = False
            btnCopy.Enabled = (Proj IsNot Nothing)
            btnRename.Enabled = (Proj IsNot Nothing AndAlso Not IsTemplate)
            btnDelete.Enabled = (Proj IsNot Nothing AndAlso Not IsTemplate)
            btnEditMode.Visible = True
            btnEditMode.Text = "&Exit Project Design"
            btnEditMode.Image = My.Resources.ProjectList3

            btnItemDown.Visible = True
            btnItemUp.Visible = True
            btnPhaseDown.Visible = True
            btnPhaseUp.Visible = True
            chkTemplate.Visible = True
            lblTemplate.Visible = False
            chkTemplate.Enabled = (Proj IsNot Nothing)
            chkActive.Enabled = (Proj IsNot Nothing AndAlso Not IsTemplate)
            ' The column lookups are skipped when a grid has no columns yet.
            If PhasesGrid.Columns.Count > 0 Then PhasesGrid.Columns(PhaseColumns.LABELCOL).ReadOnly = IsTemplate
            If PhaseItemsGrid.Columns.Count > 0 Then
                PhaseItemsGrid.Columns(PhaseItemColumns.LABELCOL).ReadOnly = IsTemplate
                PhaseItemsGrid.Columns(PhaseItemColumns.VALUECOL).ReadOnly = IsTemplate
            End If
            ' A template can only be changed in code; otherwise design mode edits on keystroke or
            ' F2, while data entry (below) edits on enter.
            PhaseItemsGrid.EditMode = CType(IIf(IsTemplate, DataGridViewEditMode.EditProgrammatically, DataGridViewEditMode.EditOnKeystrokeOrF2), DataGridViewEditMode)
            GridEditToolTip.Active = (Proj IsNot Nothing AndAlso Not IsTemplate)

            ' Focus moves to Close so no grid cell stays in edit mode across the mode change.
            btnExit.Select()

        ElseIf ParentControl.EditMode = FormEditMode.DataEntry Then

            btnSave.Visible = False
            btnUndo.Visible = False
            btnCopy.Enabled = (Proj IsNot Nothing)
            btnRename.Enabled = (Proj IsNot Nothing AndAlso Not IsTemplate)
            btnDelete.Enabled = (Proj IsNot Nothing AndAlso Not IsTemplate)
            'must re-enable the enter edit mode button for changing tabs after a change without save
            'but if the permission level is #1 (view only)
            btnEditMode.Visible = (ParentControl.Permission = FormPermission.Design)
            btnEditMode.Text = "&Enter Project Design"
            btnEditMode.Image = My.Resources.ProjectEdit2
            btnItemDown.Visible = False
            btnItemUp.Visible = False
            btnPhaseDown.Visible = False
            btnPhaseUp.Visible = False
            chkTemplate.Visible = False
            lblTemplate.Visible = (Proj IsNot Nothing AndAlso IsTemplate)
            chkActive.Enabled = (Proj IsNot Nothing AndAlso Not IsTemplate)
            If PhasesGrid.Columns.Count > 0 Then PhasesGrid.Columns(PhaseColumns.LABELCOL).ReadOnly = True
            If PhaseItemsGrid.Columns.Count > 0 Then
                PhaseItemsGrid.Columns(PhaseItemColumns.LABELCOL).ReadOnly = True
                PhaseItemsGrid.Columns(PhaseItemColumns.VALUECOL).ReadOnly = IsTemplate
            End If
            PhaseItemsGrid.EditMode = CType(IIf(IsTemplate, DataGridViewEditMode.EditProgrammatically, DataGridViewEditMode.EditOnEnter), DataGridViewEditMode)
            GridEditToolTip.Active = False

            btnExit.Select()

        Else

            Throw New NotImplementedException("Unknown edit mode value.")

        End If

        'set the grids to default UI state
        '
        InitializeGridsUI()

    End Sub

    ''' <summary>
    ''' load and show this project when passed the id from a new form
    ''' </summary>
    ''' <param name="projectId"></param>
    ''' <remarks>CALLED BY MAINAPPFORM</remarks>
    Private Sub OpenProjectHandler(projectId As Guid) Handles ParentControl.OpenProject

        ' Guid.Empty means no project, so nothing is loaded.
        If projectId <> Nothing Then
            LoadProject(projectId, False)
        End If

    End Sub

    ''' <summary>
    ''' bring up the create new project dialog and fire up the selected project if any
    ''' </summary>
    ''' <param name="newGuid"></param>
    Private Sub NewProjectHandler(newGuid As Guid, customerId As Guid) Handles ParentControl.NewProject

        If newGuid <> Nothing Then

            'open the NEW project dialog
            '
            Dim theForm As New NewProjectForm(ParentControl)

            'send it the new project guid
            '
            theForm.CustomerId = customerId
            theForm.NewProjectId = newGuid
            theForm.InteropResult = MsgType.DoNothing
            '
            'show the dialog and close if cancel
            If theForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                'any change?
                If theForm.InteropResult = MsgType.ReplaceProjectId Then
                    ' Tells the container that the placeholder id was replaced by the chosen
                    ' project's id.
                    ParentControl.InteropUserControl_SendMsg(MsgType.ReplaceProjectId, newGuid, theForm.SelectedProjectId.ToString)
                End If

                'new form - load!
                LoadProject(theForm.SelectedProjectId, True)
                SetEditButtonsEnabled(False)
            Else
                'canceled the new form-close it
                '
                ParentControl.InteropUserControl_SendMsg(MsgType.closeProject, newGuid, String.Empty)

            End If

            theForm.Dispose()

        End If

    End Sub

    Private Sub TriggerActions(item As ItemBase) Handles mProj.TriggerReady

        If IsProjectLoading Then Exit Sub
        ' Actions are recorded only in data-entry mode; design-mode changes never queue a job or
        ' email.
        If ParentControl.EditMode <> FormEditMode.DataEntry Then Exit Sub

        'save ID for action message so that response willl match the action
        Dim ID As Guid = Guid.NewGuid
        ' Indexer assignment, so an item triggered twice keeps only the newest id. A reply
        ' carrying the older id will no longer find the item.
        ItemActionMessages(item) = ID

    End Sub

    ''' <summary>
    ''' response for any clients that need to do things after an action on the Project (such as spawnign new jobs)
    ''' </summary>
    ''' <param name="msgId">same id we previously requested</param>
    ''' <param name="msg">can carry extra data if needed</param>
    Private Sub InteropMessageReceived(msgId As Guid, msg As String) Handles ParentControl.InteropUserControl_MessageReceived

        'search for a JOBITEM whose enabled status just changed that matches this guid

        If msgId = Nothing Then Exit Sub

        'get the ID of the item we issued this action for
        Dim kvp As KeyValuePair(Of ItemBase, Guid) = ItemActionMessages.FirstOrDefault(Function(x) x.Value = msgId)
        ' FirstOrDefault returns a default pair when no id matches, and its Key is Nothing. The
        ' check below relies on that to drop replies this control did not issue.
        Dim item As ItemBase = kvp.Key

        'ignore bad msgs
        If item Is Nothing Then Exit Sub

        If TypeOf item Is JobItem Then
            DirectCast(item, JobItem).NewJobCreated(msgId, msg)
        ElseIf TypeOf item Is EmailItem Then
            DirectCast(item, EmailItem).EmailSent(msgId, msg)
        End If

        ' The entry is removed only once a reply arrives. Entries with no reply stay until the
        ' next LoadProject clears the dictionary.
        ItemActionMessages.Remove(item)

    End Sub

    Private Sub ActionBufferTimer_Tick(sender As Object, e As EventArgs) Handles ActionBufferTimer.Tick

        ' Stopped before processing because ProcessActionItems shows modal dialogs. Those pump
        ' messages, and a running timer would tick again and re-enter while a dialog is open.
        ActionBufferTimer.Stop()
        ProcessActionItems()

    End Sub

    Private Sub ItemValueChangedWorker(item As ItemBase, triggerActions As Boolean)

        ' Design mode only marks the project dirty. Data-entry mode saves the item at once and
        ' starts the action timer when asked.
        If ParentControl.EditMode = FormEditMode.Design Then

            SetEditButtonsEnabled(True)

        ElseIf ParentControl.EditMode = FormEditMode.DataEntry Then

            item.Save()

            If triggerActions Then
                ActionBufferTimer.Start()
            End If

        Else

            Throw New NotImplementedException("Item value changed in ViewOnly mode.")

        End If

    End Sub

    Private Sub ItemOtherPropertyChanged(item As ItemBase) Handles mProj.ItemOtherPropertyChanged

        ItemValueChangedWorker(item, False)

    End Sub

    Private Sub ItemValueChanged(item As ItemBase) Handles mProj.ItemValueChanged

        ' Only value changes can start actions; other property changes pass False.
        ItemValueChangedWorker(item, True)

    End Sub

    Private Sub ProcessActionItems()

        If ItemActionMessages.Count = 0 Then Exit Sub

        'send new item message in proper order
        Dim tiList As New List(Of ItemBase)

        'load enabled items in order into the list where needed
        For i = 0 To ItemActionMessages.Keys.Count - 1

            Dim keyI As ItemBase = ItemActionMessages.Keys(i)
            If keyI IsNot Nothing AndAlso Not keyI.HasBeenTriggered Then

                ' Only job and email items have actions. Other item types stay in the dictionary
                ' untouched and are skipped on every pass.
                If TypeOf keyI Is JobItem OrElse
                   TypeOf keyI Is EmailItem Then

                    tiList.Add(keyI)
                    ' Flagged before any dialog is shown, so a job or email the user declines is
                    ' not offered again on later ticks. The entry and its id stay in the
                    ' dictionary.
                    keyI.HasBeenTriggered = True

                End If
            End If
        Next

        'do the actions in the desired order
        For Each item In tiList

            If TypeOf item Is JobItem Then

                'ask the customer if they want to make a new job
                'send this to the container when the dialog is passed
                Dim ask As New ActionConfirmDialog
                With ask
                    .ItemTriggered = item
                    .ActionDescription = "Create New Job"
                End With

                If ask.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The message id is the one stored for this item, so the container's reply
                    ' reaches InteropMessageReceived and finds the item again.
                    ParentControl.InteropUserControl_SendMsg(MsgType.CreateNewJob, ItemActionMessages(item), String.Empty)
                End If

            ElseIf TypeOf item Is EmailItem Then

                Dim iEmail As EmailItem = CType(item, EmailItem)

                'fire a "send email" action
                '
                If iEmail.TemplateId <> Nothing AndAlso
                   iEmail.ToAddress.Trim.Length <> 0 Then

                    If iEmail.RequireConfirmation Then

                        'confirm with user that its ok to send email
                        '
                        Dim ask As New ActionConfirmDialog
                        With ask
                            .ItemTriggered = item
                            .ActionDescription = "Send Email"
                        End With

                        ' Declining skips only this email; the loop goes on with the remaining
                        ' items, and this one is not asked again.
                        If ask.ShowDialog <> Windows.Forms.DialogResult.OK Then Continue For

                    End If

                    Dim custId As String = String.Empty
                    If Proj IsNot Nothing AndAlso Proj.ProjItem.CustomerId <> Nothing Then
                        custId = Proj.ProjItem.CustomerId.ToString
                    End If

                    ' Message text is the item id and the customer id joined by a bar. For
                    ' example, "<item id>|<customer id>", or "<item id>|" when the project has no
                    ' customer.
                    Dim msgtext As String = String.Format("{0}|{1}", item.Id.ToString, custId)

                    'now sent the email action (after user confirms it)
                    ParentControl.InteropUserControl_SendMsg(MsgType.SendProjectEmailAsync, ItemActionMessages(item), msgtext)

                End If
            End If
        Next

    End Sub

    Public Sub ShowGridMenu(isPhaseItems As Boolean, nowhere As Boolean, grid As DataGridView, clickedControl As Control, location As Point)

        If Proj IsNot Nothing AndAlso Not IsTemplate Then

            Dim menu As ContextMenuStrip = Nothing

            'reset the menus on style and color change
            '
            ToolStripManager.RevertMerge(ItemDataContextMenu, PreReqDataContextMenu)
            ' Each menu open can merge menus into one another. All earlier merges are reverted
            ' first so items do not pile up across repeated right-clicks.
            ToolStripManager.RevertMerge(ItemSetupContextMenu, ItemDataContextMenu)
            ToolStripManager.RevertMerge(ItemSetupContextMenu, PreReqDataContextMenu)

            'clean up previous menu addition
            ItemSetupContextMenu.Items.RemoveByKey("TempTSS")

            'get the item that was clicked on, if any
            '
            Dim curItem As ItemBase = Nothing
            If grid IsNot Nothing AndAlso grid.CurrentRow IsNot Nothing Then curItem = TryCast(grid.CurrentRow.Tag, ItemBase)

            If ParentControl.EditMode = FormEditMode.Design Then

                Dim okItem As Boolean = True
                ' The item menus need a selected phase, because the add and insert handlers read
                ' PhasesGrid.CurrentRow for the parent phase.
                If isPhaseItems AndAlso PhasesGrid.CurrentRow Is Nothing Then okItem = False

                If okItem Then
                    If nowhere Then
                        menu = GridSetupContextMenu
                    Else
                        menu = ItemSetupContextMenu

                        'add seperator and data content menu
                        Dim sepItem As ToolStripSeparator = New ToolStripSeparator
                        ' This name must match the key removed at the top of this method. The
                        ' separator is added directly, not merged, so RevertMerge does not take it
                        ' away.
                        sepItem.Name = "TempTSS"
                        menu.Items.Add(sepItem)

                        If isPhaseItems Then

                            'disable the clear option text for EMAIL item - not supported
                            '
                            If curItem IsNot Nothing Then
                                ' The Clear item's Enabled state persists between menu opens and
                                ' is only updated when an item is under the cursor.
                                ItemDataClearMenu.Enabled = Not (TypeOf curItem Is EmailItem)
                            End If

                            ToolStripManager.Merge(ItemDataContextMenu, menu)
                        End If

                        'PRs are orthog. to phase/item
                        '
                        PreReqValuesEditMenu.Text = "Edit Prerequisites"
                        PreReqValuesEditMenu.Enabled = True
                        ToolStripManager.Merge(PreReqDataContextMenu, menu)

                    End If
                End If

            ElseIf ParentControl.EditMode = FormEditMode.DataEntry Then

                If nowhere Then

                    'no menu for data entry

                Else

                    'see if this cell currently has any prerequisite dependecies
                    '
                    Dim hasDeps As Boolean = False

                    If curItem IsNot Nothing Then
                        hasDeps = Proj.PreReqList(curItem).Count > 0
                    End If

                    'ok to mod the PR dep menu other than the merges below, for ALL cases...
                    '
                    'and merge in the pr dep menu if ENABLED
                    '
                    PreReqValuesEditMenu.Text = "Edit Prerequisite Values"
                    ' The prerequisite entry is still merged when there are no prerequisites; it
                    ' is just shown disabled.
                    PreReqValuesEditMenu.Enabled = hasDeps

                    If isPhaseItems Then

                        'data menu if any for this cell (open or closed)
                        '
                        If curItem IsNot Nothing AndAlso Not UIHelper.CellIsReadOnly(curItem, Not (curItem.IEnabled = PreReqEvalResult.PRFalse), Me) Then

                            menu = ItemDataContextMenu

                            'disable the clear option text for EMAIL item - not supported
                            '
                            ItemDataClearMenu.Enabled = Not (TypeOf curItem Is EmailItem)

                            ToolStripManager.Merge(PreReqDataContextMenu, menu)

                        Else

                            'no data for closed problems but PRs are orthogonal
                            '
                            menu = PreReqDataContextMenu

                        End If

                    Else
                        'PRs are orthogonal
                        '
                        menu = PreReqDataContextMenu
                    End If

                End If

            Else

                Throw New NotImplementedException("Unknown edit mode.")

            End If

            If menu IsNot Nothing Then

                ' The menu click handlers find their grid through GetCurrentParent.Tag. Merged
                ' items report the menu that is shown as their parent, so the tag must be set on
                ' that menu, and every handler exits when the tag is not a grid.
                menu.Tag = grid
                menu.Show(clickedControl, location)
            End If

        End If

    End Sub

    Private Sub SetEditButtonsEnabled(ByVal enabled As Boolean)

        ' Uses And, not AndAlso, with the same result: while a project loads, requests to enable
        ' are dropped, so filling the grids cannot mark the project dirty. Requests to disable
        ' still go through.
        If IsProjectLoading And enabled Then Exit Sub

        btnSave.Enabled = enabled
        btnUndo.Enabled = enabled
        ParentControl.IsModified = enabled

    End Sub

    Private Sub ClearCustomerLink()

        'clear the customer link on this project EXCEPT local
        '

        linkCustomer.Text = String.Empty
        Proj.CustomerName = String.Empty
        CustomerLinkToolTip.Active = False

        'container control must clear this as well
        '
        If ParentControl.LinkedCustomerId <> Nothing Then

            ParentControl.LinkedCustomerId = Nothing
            ' The container is told only when it actually had a link to clear.
            ParentControl.InteropUserControl_SendMsg(MsgType.RefreshTemplateList, Guid.Empty, String.Empty)

        End If

    End Sub

    Private Function DoNotLoseCustomerLink() As Boolean

        'this project is linked to a customer (single cust 1:N view) so we need to ask permissions before
        'completing the action because converting to a template will unlink the project from the customer

        If Proj.ProjItem.CustomerId <> Nothing Then

            Dim msg As String = "Warning!  Converting this Project to a Project Template will remove it from the Projects assigned to the current customer.  Continue?"
            Dim title As String = "Convert Customer Project To Template?"
            Dim style As MsgBoxStyle = MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo

            ' Declining puts the check box back under the loading flag and returns True, so the
            ' caller abandons the conversion.
            If (MsgBox(msg, style, title) <> MsgBoxResult.Yes) Then
                IsProjectLoading = True
                chkTemplate.Checked = False
                IsProjectLoading = False
                Return True
            End If

        End If

        Return False    'load on to the rest of the routine

    End Function

    Private Function AskSaveEdits() As MsgBoxResult

        Dim msg As String = "Save the Project modifications?  Select 'Yes' to save changes, 'No' to lose changes and 'Cancel' to continue editing the project setup."
        Dim title As String = "Save Project Modifications?"
        ' Cancel is the default button, so pressing Enter keeps editing.
        Dim style As MsgBoxStyle = MsgBoxStyle.DefaultButton3 + MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel

        Return MsgBox(msg, style, title)

    End Function

    Private Sub CloseProject(ignoreEdits As Boolean)

        'dispose of current project data
        '
        'if in add edit mode ask if user wants to save or undo
        '
        If Not ignoreEdits AndAlso btnSave.Enabled Then

            Select Case AskSaveEdits()

                Case MsgBoxResult.Yes
                    Proj.Save()

                Case MsgBoxResult.No
                    'nothing to do here - just break out of select (and case statement) and proceed

            End Select

        End If

        ' Rows and their cells are disposed before Proj is cleared, since clearing it refreshes
        ' the controls.
        GridDisposeRows(PhasesGrid)
        GridDisposeRows(PhaseItemsGrid)

        Proj = Nothing
        ParentControl.ProjectName = String.Empty

    End Sub

    Private Sub LoadProject(projectId As Guid, updateContainerCaption As Boolean)

        'load Project Proj from database
        '
        'set flag so other event activity blocked
        '
        IsProjectLoading = True

        'dispose of current data
        '
        Proj = New Project(projectId, ParentControl.DL)
        ' Pending action ids belong to the previous project's items. Clearing them means a late
        ' reply cannot be matched to an item that is no longer shown.
        ItemActionMessages.Clear()

        ' Setting Checked raises CheckedChanged. chkTemplate_CheckedChanged returns early while
        ' IsProjectLoading is set, so loading does not start the template conversion dialogs.
        chkTemplate.Checked = Proj.ProjItem.IsTemplate
        ' chkActive_CheckedChanged has no loading check. If the value changes, it writes IsActive
        ' back to the project item, and outside design mode it saves the project item.
        chkActive.Checked = Proj.ProjItem.IsActive

        ' Adopts the project's customer only when the container has none; an existing container
        ' link is never replaced here.
        If ParentControl.LinkedCustomerId = Nothing AndAlso Proj.ProjItem.CustomerId <> Nothing Then
            ParentControl.LinkedCustomerId = Proj.ProjItem.CustomerId
        End If


        'fill the phases grid and blank the items
        '
        AddAllPhases()

        'initialize the state of the grids - clear selections, deselect all cells etc
        '
        InitializeGridsUI()

        ParentControl.ProjectName = Proj.ProjItem.ILabel
        linkCustomer.Text = Proj.CustomerName
        CustomerLinkToolTip.Active = (Not String.IsNullOrEmpty(Proj.CustomerName))

        If updateContainerCaption Then
            ParentControl.InteropUserControl_SendMsg(MsgType.SetCaption, projectId, Proj.ProjItem.ILabel)
        End If

        ' The flag is cleared before EvaluateAllPreReqs. TriggerActions ignores TriggerReady while
        ' loading, so clearing it first lets items that become enabled during this evaluation
        ' queue their actions.
        IsProjectLoading = False

        'evaluate vis and enable if an old project (missable?)
        '
        Proj.EvaluateAllPreReqs()
        ' Queued actions are processed on the timer's first tick, 500 ms from the designer
        ' setting, rather than inside LoadProject. The prompts then appear after the grids are
        ' shown.
        ActionBufferTimer.Start()

    End Sub

    ''' <summary>
    ''' enable/disable the phase item form buttons
    ''' </summary>
    ''' <remarks>only applicable so long as we are using mult-item row select type grids</remarks>
    Private Sub UpdatePhaseItemButtons()

        ' Only design mode changes these buttons; in data-entry mode they are hidden.
        If ParentControl.EditMode = FormEditMode.Design Then

            'dont do this until after the carve pave
            '
            If PhaseItemsGrid.CurrentCell Is Nothing Then
                btnItemUp.Enabled = False
                btnItemDown.Enabled = False
            Else
                ' Example: with 5 rows and the current row at index 4, Up is enabled and Down is
                ' disabled. Both stay off for templates.
                btnItemUp.Enabled = (PhaseItemsGrid.CurrentCell.RowIndex > 0) AndAlso Not IsTemplate
                btnItemDown.Enabled = (PhaseItemsGrid.CurrentCell.RowIndex < PhaseItemsGrid.Rows.Count - 1) AndAlso Not IsTemplate
            End If

        End If

    End Sub

    ''' <summary>
    ''' enable/disable the phase form buttons
    ''' </summary>
    ''' <remarks>only applicable so long as we are using mult-phase row select type grids</remarks>
    Private Sub UpdatePhaseButtons()

        If ParentControl.EditMode = FormEditMode.Design Then

            If PhasesGrid.CurrentCell Is Nothing Then
                btnPhaseUp.Enabled = False
                btnPhaseDown.Enabled = False
            Else
                btnPhaseUp.Enabled = (PhasesGrid.CurrentCell.RowIndex > 0) AndAlso Not IsTemplate
                btnPhaseDown.Enabled = (PhasesGrid.CurrentCell.RowIndex < PhasesGrid.Rows.Count - 1) AndAlso Not IsTemplate
            End If

        End If

    End Sub
    ''' <summary>
    ''' Restores form to default blank grid state
    ''' </summary>
    ''' <remarks>only applicable in setup mode</remarks>
    Private Sub InitializeGridsUI()

        PhasesGrid.ClearSelection()
        PhaseItemsGrid.ClearSelection()
        ' Clearing the current cell raises PhasesGrid_CurrentCellChanged, which empties the items
        ' grid.
        PhasesGrid.CurrentCell = Nothing
        PhaseItemsGrid.CurrentCell = Nothing

        DisableUpDownButtons()
        UpdatePhasesDisplay()

    End Sub

    Private Sub UpdatePhasesDisplay()

        'triggers asynch evaluations in the label cells
        '

        If Proj IsNot Nothing AndAlso PhasesGrid.Rows IsNot Nothing Then

            For Each r In PhasesGrid.Rows

                Dim dr As DataGridViewRow = TryCast(r, DataGridViewRow)

                If dr IsNot Nothing Then

                    ' Literal name, which must stay equal to PhaseColumns.LABELCOL.
                    Dim l As LabelCell = TryCast(dr.Cells("PhaseLabelColumn"), LabelCell)
                    If l IsNot Nothing Then
                        l.UpdateEnabled()
                    End If

                End If

            Next
        End If

    End Sub

    Private Sub DisableUpDownButtons()

        'Disables all the up/down buttons regardles of grid state
        'only applicable in setup mode
        '
        If Not btnPhaseDown.Focused Then
            btnPhaseDown.Enabled = False
        End If
        If Not btnPhaseUp.Focused Then
            btnPhaseUp.Enabled = False
        End If
        If Not btnItemDown.Focused Then
            btnItemDown.Enabled = False
        End If
        If Not btnItemUp.Focused Then
            btnItemUp.Enabled = False
        End If

    End Sub

    Private Sub InsertPhaseItem(item As ItemBase, rowIndex As Integer)

        'add the passed ITEM to the ITEMS grid
        'SUPPRESS TRIGGER AND SAVE custom for the type

        Dim newRow As DataGridViewRow = New DataGridViewRow
        Dim sortCell As DataGridViewTextBoxCell = New DataGridViewTextBoxCell
        Dim label As IPJCellInterface = New LabelCell
        Dim value As IPJCellInterface

        Select Case item.IType
            Case ItemType.DateItem
                value = New DateCell
            Case ItemType.ChoiceItem
                value = New ComboBoxCell
            Case ItemType.TextItem
                value = New TextCell
            Case ItemType.CheckItem
                value = New CheckCell
            Case ItemType.LinkItem
                value = New LinkCell
            Case ItemType.JobItem
                value = New JobCell(ParentControl)
            Case ItemType.LocationItem
                value = New LocationCell(ParentControl)
            Case ItemType.CustomerItem
                value = New CustomerCell(ParentControl)
            Case ItemType.AssetItem
                value = New AssetCell(ParentControl)
            Case ItemType.EmployeeItem
                value = New EmployeeCell(ParentControl)
            Case ItemType.EmailItem
                value = New EmailCell(ParentControl)
            Case Else
                Throw New NotImplementedException("Unknown data item type.")
        End Select

        With newRow
            ' Cells are added in sort, label, value order to match the column order of
            ' PhaseItemsGrid. The column-name lookups elsewhere depend on that order.
            .Cells.AddRange(sortCell, label, value)
            .Tag = item
            sortCell.Value = item.ISort
            label.SetValue(rowIndex, item.ILabel)
            value.SetValue(rowIndex, item.IValue)
            label.ApplyFormats(item)
            value.ApplyFormats(item)
        End With
        ' Values and formats are set before the row joins the grid; styles are applied only after
        ' Insert. Keep this order.
        PhaseItemsGrid.Rows.Insert(rowIndex, newRow)
        label.ApplyStyles(item)
        value.ApplyStyles(item)


        ''reset sort num of all subsequent rows
        ''
        For j As Integer = rowIndex + 1 To PhaseItemsGrid.Rows.Count - 1
            With PhaseItemsGrid.Rows(j).Cells(PhaseItemColumns.SORTCOL)
                .Value += 1
            End With
        Next j

    End Sub

    ''' <summary>
    ''' Adds ALL phase items to the phase items datagridview
    ''' </summary>
    ''' <param name="phase">Parent phase of the items</param>
    ''' <remarks>only applicable in setup mode</remarks>
    Private Sub AddAllPhaseItems(phase As PhaseItem)

        GridDisposeRows(PhaseItemsGrid)

        If Not IsProjectLoading Then

            ' Skipped while a project loads, so the items grid stays empty until a phase is chosen
            ' after loading.
            Dim itemList As List(Of ItemBase) = Proj.PhaseChildrenList(phase)

            'insert items into the grid
            '
            For Each item As ItemBase In itemList

                ' An exact type match, so only plain PhaseItem objects are rejected here.
                If ReferenceEquals(item.GetType, GetType(PhaseItem)) Then
                    Throw New NotImplementedException("Embedded Phases Not Supported in Phase Items grid.")
                Else

                    'all other item types
                    '
                    InsertPhaseItem(item, PhaseItemsGrid.Rows.Count)

                End If

            Next item

        End If

        PhaseItemsGrid.ClearSelection()

    End Sub

    ''' <summary>
    ''' Inserts the passed phase into the PhasesGrid, and changes the sort of subsequent rows
    ''' </summary>
    ''' <param name="item">phase to insert</param>
    ''' <param name="rowIndex">index of row to insert</param>
    ''' <remarks>called only by AddPhase and includes pre-increment of subsequent sort values</remarks>
    Private Sub InsertPhase(item As PhaseItem, rowIndex As Integer)

        Dim newRow As DataGridViewRow = New DataGridViewRow
        Dim sortCell As DataGridViewTextBoxCell = New DataGridViewTextBoxCell
        Dim label As IPJCellInterface = New LabelCell

        With newRow
            .Cells.AddRange(sortCell, label)
            .Tag = item
            sortCell.Value = item.ISort
            label.SetValue(rowIndex, item.ILabel)
            label.ApplyFormats(item)
        End With
        PhasesGrid.Rows.Insert(rowIndex, newRow)
        label.ApplyStyles(item)

        ''reset sort num of all subsequent rows
        ''
        For j As Integer = rowIndex + 1 To PhasesGrid.Rows.Count - 1
            With PhasesGrid.Rows(j).Cells(PhaseColumns.SORTCOL)
                .Value += 1
            End With

        Next j

    End Sub

    Private Sub AddAllPhases()

        'adds all the current phases to the phases datagridview
        ''SETUP MODE
        '
        GridDisposeRows(PhasesGrid)
        GridDisposeRows(PhaseItemsGrid)

        'insert phases into the grid
        '
        For Each item As PhaseItem In Proj.PhaseList
            InsertPhase(item, PhasesGrid.Rows.Count)
        Next item

        PhasesGrid.ClearSelection()

    End Sub

    ''' <summary>
    ''' Deletes ALL rows in the passesd grid
    ''' </summary>
    ''' <param name="grid">Grid to clear of the rows</param>
    ''' <remarks></remarks>
    Private Sub GridDisposeRows(ByRef grid As DataGridView)
        If grid IsNot Nothing AndAlso grid.Rows IsNot Nothing Then
            ' Always removes row 0 until the grid is empty, so index shifts during removal do not
            ' matter.
            Do While grid.Rows.Count > 0
                GridDisposeRow(grid, grid.Rows(0))
            Loop
        End If
    End Sub

    ''' <summary>
    ''' removes this item from the grid and disposes of it
    ''' </summary>
    ''' <param name="grid"></param>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Private Sub GridDisposeRow(ByRef grid As DataGridView, ByRef row As DataGridViewRow)

        ' Cells are disposed first, then the row is removed from the grid, then the row itself is
        ' disposed.
        RowDisposeCells(row)
        grid.Rows.Remove(row)
        row.Dispose()
    End Sub

    ''' <summary>
    ''' disposes all the cells in this row, shared by delete row and delete all
    ''' </summary>
    ''' <param name="row"></param>
    ''' <remarks></remarks>
    Private Sub RowDisposeCells(ByRef row As DataGridViewRow)
        For Each c In row.Cells
            c.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' raise error - this will auto-pick the message logging or MsgBox to display error
    ''' </summary>
    ''' <param name="msg"></param>
    Private Sub RaiseError(ByRef msg As String)

        ' An empty message does nothing; with no parent control the message is thrown instead of
        ' logged.
        If Not String.IsNullOrEmpty(msg) Then

            If ParentControl IsNot Nothing Then
                ParentControl.InteropUserControl_ErrorMsg(msg)
            Else
                Throw New Exception(msg)
            End If

        End If

    End Sub

#End Region


End Class
