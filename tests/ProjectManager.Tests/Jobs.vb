Imports ProjectManager

''' <summary>
''' The jobs of 003 as the front end drives ProjectManager.ProjectManagerControl (hosted in a
''' window, connection string, Permission, EditMode, OpenProjectId / CreateNewProjectId, SendMsg /
''' ReceiveMsg), each on its own database of the SQL Server stand-in.
''' </summary>
Public Class Jobs

    ''' <summary>
    ''' P is the project's root row and PH its phase; A and B are item ids, and C and J are
    ''' tblCustomer ids used as customer, location or job rows depending on the test.
    ''' </summary>
    Private Const P As String = "10000000-0000-0000-0000-000000000001"
    Private Const PH As String = "10000000-0000-0000-0000-000000000002"
    Private Const A As String = "10000000-0000-0000-0000-000000000003"
    Private Const B As String = "10000000-0000-0000-0000-000000000004"
    Private Const C As String = "20000000-0000-0000-0000-000000000001"
    Private Const J As String = "20000000-0000-0000-0000-000000000002"

    ''' <summary>A project "Pump Check" with one phase and the given items.</summary>
    Private Shared Function Project(ParamArray items As String()) As String()
        ' The project row has no parent and the phase hangs under P, both with sort 0; callers
        ' pass items that usually hang under PH.
        Return {Front.Item(P, Nothing, ItemType.ProjectItem, "Pump Check", Nothing, 0),
                Front.Item(PH, P, ItemType.PhaseItem, "Inspect", Nothing, 0)}.Concat(items).ToArray()
    End Function

    ''' <summary>Opens the project and selects its first phase, as the user does.</summary>
    Private Shared Function Open(f As Front, editMode As Integer) As DataGridView
        ' Edit mode is set before OpenProjectId; the design tests in this class pass 2, the
        ' data-entry tests 1.
        f.Pmc.EditMode = editMode
        f.Pmc.OpenProjectId = P
        Dim phases = f.Find(Of DataGridView)("PhasesGrid")
        ' Selecting the first phase and pumping messages lets the control fill PhaseItemsGrid with
        ' that phase's items before the grid is returned.
        phases.CurrentCell = phases.Rows(0).Cells(0)
        f.Pump(200)
        Return f.Find(Of DataGridView)("PhaseItemsGrid")
    End Function

    <Fact>
    Public Sub Opening_a_project_shows_its_name_phases_and_items()
        Using f As New Front("pm_open", Project(Front.Item(A, PH, ItemType.TextItem, "Pressure", "42", 0)))
            Dim items = Open(f, 1)
            Assert.Equal("Pump Check", f.Pmc.ProjectName)
            ' Labels and values are read from the named columns of the first item row.
            Assert.Equal("Pressure", items.Rows(0).Cells("PhaseItemLabelColumn").Value)
            Assert.Equal("42", items.Rows(0).Cells("PhaseItemValueColumn").Value)
        End Using
    End Sub

    <Fact>
    Public Sub A_blank_new_project_refuses_a_taken_name_and_is_saved_for_the_customer()
        ' With no items, Project gives just the root and its phase, so the name "Pump Check" is
        ' already taken; customer C is the one the new project is created for.
        Using f As New Front("pm_new", Project().Concat({"INSERT INTO tblCustomer VALUES ('" & C & "', NULL, 0, 0, 'Acme', 1, 0, 'a@acme.test')"}).ToArray())
            f.Pmc.EditMode = 1
            ' The answers are used in order, one for each dialog that opens: choose a blank
            ' project with btnNew, type "pump check", press Retry on the refusal that follows,
            ' then type "Alpha".
            f.Answer(Front.Click("btnNew"), Front.Type("pump check"), Front.Click("Retry"), Front.Type("Alpha"))
            ' Assigning A to CreateNewProjectId with customer C as the index starts the creation;
            ' the Front's timer answers the dialogs while it runs.
            f.Pmc.CreateNewProjectId(C) = A
            Assert.Equal("Alpha", f.Pmc.ProjectName)
            ' Exactly one message reaches the front end: type 6 with the new name.
            Assert.Equal({"6|Alpha"}, f.Sent)
            Dim row = f.Query("select ILabel, IExtraInfo from tblPJItem where ParentId is null and Id = '" & A & "'").Rows(0)
            Assert.Equal("Alpha", row(0))
            ' The root's IExtraInfo must contain the customer id; the comparison ignores case.
            Assert.Contains(C, row(1).ToString(), StringComparison.OrdinalIgnoreCase)
        End Using
    End Sub

    <Fact>
    Public Sub A_new_project_from_a_template_copies_it_under_the_new_name()
        ' The root's extra info has ISTEMPLATE set to True, so the project is offered in the
        ' template list.
        Using f As New Front("pm_tmpl", Front.Item(P, Nothing, ItemType.ProjectItem, "Pump Check", Nothing, 0, Front.Extra("ISTEMPLATE", "True")),
                                        Front.Item(PH, P, ItemType.PhaseItem, "Inspect", Nothing, 0))
            f.Pmc.EditMode = 1
            ' The first dialog picks the first template in PListBox and presses btnCopy; the
            ' second takes the name "Beta".
            f.Answer(Sub(d)
                         d.Controls.Find("PListBox", True).OfType(Of ListBox)().First().SelectedIndex = 0
                         Front.Click("btnCopy")(d)
                     End Sub, Front.Type("Beta"))
            ' An empty customer index creates the project without a customer.
            f.Pmc.CreateNewProjectId("") = A
            Assert.Equal("Beta", f.Pmc.ProjectName)
            ' The join counts phases named Inspect under a root labelled Beta, so the copy took
            ' its phase with it.
            Assert.Equal(1, f.Query("select count(*) from tblPJItem i join tblPJItem p on i.ParentId = p.Id where p.ILabel = 'Beta' and i.ILabel = 'Inspect'").Rows(0)(0))
            ' The front end's placeholder id is replaced by the copy's.
            Assert.StartsWith("9|", f.Sent.First())
        End Using
    End Sub

    <Fact>
    Public Sub Data_entered_in_an_item_is_saved_at_once()
        Using f As New Front("pm_data", Project(Front.Item(A, PH, ItemType.TextItem, "Pressure", Nothing, 0)))
            Dim items = Open(f, 1)
            ' Setting the cell is enough: the query right after it, with no save click, already
            ' finds the value in the row.
            items.Rows(0).Cells("PhaseItemValueColumn").Value = "42 psi"
            Assert.Equal("42 psi", f.Query("select IValue from tblPJItem where Id = '" & A & "'").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub Design_adds_a_phase_and_an_item_reorders_and_saves_under_new_ids()
        Using f As New Front("pm_design", Project(Front.Item(A, PH, ItemType.TextItem, "First", Nothing, 0),
                                                  Front.Item(B, PH, ItemType.TextItem, "Second", Nothing, 1)))
            Dim items = Open(f, 2)
            Dim form = CType(f.Find(Of Control)("MainProjectForm1"), MainProjectForm)
            ' One btnSave answer is queued for each add through GridSetupAddMenu, the phase first
            ' and then the item.
            f.Answer(Front.Click("btnSave"), Front.Click("btnSave"))
            ' Passing False with the phases grid opens that grid's context menu; the pump lets it
            ' appear before Menu fetches the item by reflection and clicks it.
            form.ShowGridMenu(False, True, f.Find(Of DataGridView)("PhasesGrid"), form, New Point(5, 5))
            Front.Pump(200)
            f.Menu("GridSetupAddMenu").PerformClick()
            ' Passing True with the items grid opens the item menu, whose add entry creates the
            ' new text item.
            form.ShowGridMenu(True, True, items, form, New Point(5, 5))
            Front.Pump(200)
            f.Menu("GridSetupAddMenu").PerformClick()
            items.CurrentCell = items.Rows(1).Cells("PhaseItemLabelColumn")
            ' Row 1 is "Second"; btnItemUp moves it above "First", and the added item stays last.
            f.Find(Of Button)("btnItemUp").PerformClick()
            ' Saving writes the project under new ids: one root remains, its id differs from P,
            ' and the last message is type 9 with that id.
            f.Find(Of Button)("btnSave").PerformClick()

            Dim root = f.Query("select Id from tblPJItem where ParentId is null").Rows
            Assert.Equal(1, root.Count)
            Assert.NotEqual(P, root(0)(0).ToString(), StringComparer.OrdinalIgnoreCase)
            Assert.Equal("9|" & root(0)(0).ToString().ToLowerInvariant(), f.Sent.Last().ToLowerInvariant())
            ' The new root has two phases: Inspect and the one added from the menu.
            Assert.Equal(2, f.Query("select count(*) from tblPJItem where ParentId = '" & root(0)(0).ToString() & "'").Rows(0)(0))
            Dim order = f.Query("select i.ILabel from tblPJItem i join tblPJItem ph on i.ParentId = ph.Id where ph.ILabel = 'Inspect' and ph.ParentId = '" & root(0)(0).ToString() & "' order by i.ISort").Rows
            ' Ordered by ISort, the copied Inspect phase holds Second, First and then the added
            ' New Text Item.
            Assert.Equal({"Second", "First", "New Text Item"}, order.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub Design_renames_then_deletes_the_project()
        Using f As New Front("pm_rename", Project())
            Open(f, 2)
            ' Rename asks for the name through an InputBox; the queued answer types "Pump Check
            ' 2", and btnSave then writes it to the root row.
            f.Answer(Front.Type("Pump Check 2"))
            f.Find(Of Button)("btnRename").PerformClick()
            f.Find(Of Button)("btnSave").PerformClick()
            Assert.Equal("Pump Check 2", f.Query("select ILabel from tblPJItem where ParentId is null").Rows(0)(0))
            ' The delete confirmation is answered Yes; afterwards no root row is left and the last
            ' message is type 8, beginning with the project's name.
            f.Answer(Front.Click("Yes"))
            f.Find(Of Button)("btnDelete").PerformClick()
            Assert.Equal(0, f.Query("select count(*) from tblPJItem where ParentId is null").Rows(0)(0))
            Assert.StartsWith("8|Pump Check 2", f.Sent.Last())
        End Using
    End Sub

    <Fact>
    Public Sub Prerequisites_added_in_design_are_saved_with_the_project()
        ' On a phase: Mono merges one menu into another only once, so the item menu of design mode
        ' (two merges) lacks the entry there; the phase menu has it.
        Using f As New Front("pm_prereq", Project(Front.Item(A, PH, ItemType.TextItem, "Pressure", Nothing, 0),
                                                  Front.Item(B, P, ItemType.PhaseItem, "Repair", Nothing, 1)))
            Open(f, 2)
            Dim form = CType(f.Find(Of Control)("MainProjectForm1"), MainProjectForm)
            Dim phases = f.Find(Of DataGridView)("PhasesGrid")
            ' Phase row 1 is "Repair" (B, sort 1), the phase the prerequisite is added to.
            phases.CurrentCell = phases.Rows(1).Cells(0)
            ' In the prerequisite dialog, btnAdd adds a row and btnSave stores it, with nothing
            ' else chosen.
            f.Answer(Sub(d)
                         Front.Click("btnAdd")(d)
                         Front.Click("btnSave")(d)
                     End Sub)
            ' False, False targets the phases grid in data-view form, and the menu that opens
            ' holds PreReqValuesEditMenu.
            form.ShowGridMenu(False, False, phases, form, New Point(5, 5))
            Front.Pump(200)
            f.Menu("PreReqValuesEditMenu").PerformClick()
            f.Find(Of Button)("btnSave").PerformClick()
            Dim pr = f.Query("select i.ILabel, r.ILabel, q.ROperator from tblPJItemPreReq q join tblPJItem i on q.ItemId = i.Id join tblPJItem r on q.RItemId = r.Id").Rows
            Assert.Equal(1, pr.Count)
            ' With nothing chosen after btnAdd, the stored row links Repair to Pressure with the
            ' Contains operator.
            Assert.Equal({"Repair", "Pressure", CStr(CInt(ROperatorType.Contains))}, pr(0).ItemArray.Select(Function(v) v.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub A_prerequisite_removed_in_data_entry_is_deleted()
        ' The prerequisite row ties Passed (B) to Pressure (A), so selecting B gives the dialog
        ' one row to remove.
        Using f As New Front("pm_unreq", Project(Front.Item(A, PH, ItemType.TextItem, "Pressure", Nothing, 0),
                                                  Front.Item(B, PH, ItemType.CheckItem, "Passed", Nothing, 1),
                                                  "INSERT INTO tblPJItemPreReq (ItemId, RItemId, RSort, ROperator, RNot, RValue) VALUES ('" & B & "', '" & A & "', 0, 3, 0, NULL)"))
            Dim items = Open(f, 1)
            Dim form = CType(f.Find(Of Control)("MainProjectForm1"), MainProjectForm)
            ' Selecting row 1 (Passed) makes the menu's prerequisite editor work on that item.
            items.CurrentCell = items.Rows(1).Cells("PhaseItemLabelColumn")
            f.Answer(Sub(d)
                         Dim grid = d.Controls.Find("grid", True).OfType(Of DataGridView)().First()
                         ' Calling the protected OnCellContentClick on row 0 of the colRemove
                         ' column does what a click on the Remove cell does.
                         grid.GetType().GetMethod("OnCellContentClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                             Invoke(grid, {New DataGridViewCellEventArgs(grid.Columns("colRemove").Index, 0)})
                         Front.Click("btnSave")(d)
                     End Sub)
            form.ShowGridMenu(True, False, items, form, New Point(5, 5))
            Front.Pump(200)
            f.Menu("PreReqValuesEditMenu").PerformClick()
            ' Once the dialog is saved, the removed prerequisite is gone from the table.
            Assert.Equal(0, f.Query("select count(*) from tblPJItemPreReq").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub A_customer_and_a_location_picked_in_their_cells_are_saved()
        Using f As New Front("pm_pick", Project(Front.Item(A, PH, ItemType.CustomerItem, "Customer", Nothing, 0),
                                                 Front.Item(B, PH, ItemType.LocationItem, "Site", Nothing, 1),
                                                 "INSERT INTO tblCustomer VALUES ('" & C & "', NULL, 0, 0, 'Acme', 1, 0, NULL)",
                                                 "INSERT INTO tblCustomer VALUES ('" & J & "', '" & C & "', 1, 0, 'Acme Depot', 1, 0, NULL)"))
            Dim items = Open(f, 1)
            Dim pick As Action(Of Form) = Sub(d)
                                              ' Single requires exactly one PickListBox; the first
                                              ' entry is picked and btnSelect confirms it.
                                              d.Controls.Find("PickListBox", True).OfType(Of ListBox)().Single().SelectedIndex = 0
                                              Front.Click("btnSelect")(d)
                                          End Sub
            ' One pick is queued for each cell: the customer first, then the location.
            f.Answer(pick, pick)
            ' The "..." button of each cell's edit control, as the user clicks it.
            For Each editor In {"CustomerEditControl", "LocationEditControl"}
                ' Each edit control is a child of the grid, found by its type name; its btnSelect
                ' opens the pick dialog.
                items.Controls.Cast(Of Control)().Single(Function(c) c.GetType().Name = editor).Controls.Find("btnSelect", True).OfType(Of Button)().Single().PerformClick()
            Next
            Dim saved = f.Query("select IValue, IExtraInfo from tblPJItem where Id in ('" & A & "', '" & B & "') order by ISort").Rows
            ' The customer cell stores the name Acme and the location cell stores Acme Depot, the
            ' row J whose parent is C, ordered by ISort.
            Assert.Equal({"Acme", "Acme Depot"}, saved.Cast(Of DataRow)().Select(Function(r) r(0).ToString()))
            ' Each cell's IExtraInfo holds the id of the row picked, C for the customer and J for
            ' the location.
            Assert.Contains(C, saved(0)(1).ToString(), StringComparison.OrdinalIgnoreCase)
            Assert.Contains(J, saved(1)(1).ToString(), StringComparison.OrdinalIgnoreCase)
        End Using
    End Sub

    <Fact>
    Public Sub An_item_whose_prerequisites_are_met_asks_then_has_the_front_end_create_the_job()
        ' B is a job item marked ISTRIGGERCREATE with a prerequisite on A, and J is the row the
        ' front end's reply points to.
        Using f As New Front("pm_trigger", Project(Front.Item(A, PH, ItemType.TextItem, "Pressure", Nothing, 0),
                                                    Front.Item(B, PH, ItemType.JobItem, "Repair", Nothing, 1, Front.Extra("ISTRIGGERCREATE", "True")),
                                                    "INSERT INTO tblPJItemPreReq (ItemId, RItemId, RSort, ROperator, RNot, RValue) VALUES ('" & B & "', '" & A & "', 0, 3, 0, NULL)",
                                                    "INSERT INTO tblCustomer VALUES ('" & J & "', NULL, 2, 0, 'Job 17', 1, 1, NULL)"))
            ' 4 = CreateNewJob: the front end creates the job and answers "<job id>|<name>".
            f.Reply = Function(t, m) If(t = 4, J & "|Job 17", Nothing)
            Dim items = Open(f, 1)
            ' The question asked when the prerequisite is met is answered OK.
            f.Answer(Front.Click("btnOK"))
            ' Entering 42 in Pressure meets B's prerequisite and starts the question and the
            ' request to the front end.
            items.Rows(0).Cells("PhaseItemValueColumn").Value = "42"
            ' The reply reaches ReceiveMsg through BeginInvoke, so the test pumps messages, for up
            ' to 10 seconds, until B's value holds the job name.
            f.WaitFor(Function() f.Query("select IValue from tblPJItem where Id = '" & B & "'").Rows(0)(0).ToString() = "Job 17")
            ' Exactly one message is sent: type 4 with empty text.
            Assert.Equal("4|", f.Sent.Single())
            ' B's extra info keeps the id from the reply, compared ignoring case.
            Assert.Contains(J, f.Query("select IExtraInfo from tblPJItem where Id = '" & B & "'").Rows(0)(0).ToString(), StringComparison.OrdinalIgnoreCase)
        End Using
    End Sub

    <Fact>
    Public Sub The_email_item_dialog_sends_through_the_front_end_and_marks_the_item_sent()
        Const TPL As String = "30000000-0000-0000-0000-000000000001"
        ' The email item points at template TPL and has the recipient stored under TO.
        Using f As New Front("pm_email", Project(Front.Item(A, PH, ItemType.EmailItem, "Welcome", Nothing, 0, Front.Extra("TEMPLATEID", TPL, "TO", "a@acme.test")),
                                                  "INSERT INTO tblSetupEmailPJTemplate VALUES ('" & TPL & "', 'Welcome', 'office@test', 'Hello', '<p>Hi</p>')"))
            ' 12 = SendProjectEmailSync: the front end sends the e-mail and answers with "success".
            f.Reply = Function(t, m) If(t = 12, "success", Nothing)
            Dim items = Open(f, 1)
            ' Send asks to save the edited item first (Yes), then the front end's "success" is shown (OK).
            Dim box As Action(Of Form) = Sub(m)
                                             ' A message box with a Yes button is the save
                                             ' question; the other one has only OK.
                                             Dim yes = m.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text.Replace("&", "") = "Yes")
                                             If yes IsNot Nothing Then yes.PerformClick() : Return
                                             Front.Click("OK")(m)
                                             ' After OK, the email dialog is closed so that
                                             ' BeginEdit can return.
                                             Application.OpenForms.OfType(Of EditEmailDialog)().First().Close()
                                         End Sub
            Dim dialog As Form = Nothing
            f.Answer(Sub(d)
                         ' The dialog is kept so the test can dispose it afterwards.
                         dialog = d
                         ' Xvfb has no window manager to activate the dialog, and the templates load on Activated.
                         d.GetType().GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(d, {EventArgs.Empty})
                         ' btnSend saves the item after the Yes answer and sends message 12 to the
                         ' front end.
                         Front.Click("btnSend")(d)
                     End Sub, box, box)
            ' BeginEdit on the email cell opens the dialog that the queued actions answer.
            CType(items.Rows(0).Cells("PhaseItemValueColumn"), EmailCell).BeginEdit()
            ' Closing a dialog shown modally does not dispose it, so it is disposed here.
            dialog.Dispose()
            ' The single message is type 12 with the item id A followed by an empty text.
            Assert.Equal("12|" & A & "|", f.Sent.Single(), StringComparer.OrdinalIgnoreCase)
            ' IValue becomes "True" once the front end answers success.
            Assert.Equal("True", f.Query("select IValue from tblPJItem where Id = '" & A & "'").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub The_project_list_opens_the_chosen_project()
        Using f As New Front("pm_list", Project())
            ' Design mode 2, with no project open yet.
            f.Pmc.EditMode = 2
            f.Answer(Sub(d)
                         ' The list's first entry is chosen and btnOpen opens it.
                         d.Controls.Find("PListBox", True).OfType(Of ListBox)().First().SelectedIndex = 0
                         Front.Click("btnOpen")(d)
                     End Sub)
            ' The designer keeps the button hidden; it is shown here as a user would get to it.
            Dim list = f.Find(Of Button)("btnProjectList")
            list.Visible = True
            list.PerformClick()
            ' The control then shows the chosen project's name.
            Assert.Equal("Pump Check", f.Pmc.ProjectName)
        End Using
    End Sub

    <Fact>
    Public Sub An_employee_cell_scrolled_out_of_view_hides_its_picker()
        ' Forty text rows sorted 1 to 40 follow the employee item at sort 0, enough rows to scroll
        ' it out of view.
        Dim readings = Enumerable.Range(1, 40).Select(Function(i) Front.Item(Guid.NewGuid().ToString(), PH, ItemType.TextItem, "Reading " & i, Nothing, i))
        Using f As New Front("pm_scroll", Project({Front.Item(A, PH, ItemType.EmployeeItem, "Inspector", Nothing, 0)}.Concat(readings).ToArray()))
            Dim items = Open(f, 1)
            ' The employee picker is a child control of the grid, found by its type name, and is
            ' visible while its row is shown.
            Dim picker = items.Controls.Cast(Of Control)().Single(Function(c) c.GetType().Name = "EmployeeEditControl")
            Assert.True(picker.Visible)
            ' The user turns the mouse wheel over the items, so the first row leaves the view.
            items.GetType().GetMethod("OnMouseWheel", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(items, {New MouseEventArgs(MouseButtons.None, 0, 10, 10, -120)})
            ' Pumping for 300 ms lets the grid scroll and the picker react before it is checked.
            Front.Pump(300)
            Assert.False(picker.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub The_email_item_dialog_opens_for_a_customer_without_an_email_address()
        Const TPL As String = "30000000-0000-0000-0000-000000000001"
        Using f As New Front("pm_nomail", Front.Item(P, Nothing, ItemType.ProjectItem, "Pump Check", Nothing, 0, Front.Extra("CUSTOMERID", C)),
                                          Front.Item(PH, P, ItemType.PhaseItem, "Inspect", Nothing, 0),
                                          Front.Item(A, PH, ItemType.EmailItem, "Welcome", Nothing, 0, Front.Extra("TEMPLATEID", TPL, "TO", "office@acme.test")),
                                          "INSERT INTO tblCustomer VALUES ('" & C & "', NULL, 0, 0, 'Acme', 1, 0, NULL)",
                                          "INSERT INTO tblSetupEmailPJTemplate VALUES ('" & TPL & "', 'Welcome', 'office@test', 'Hello', '<p>Hi</p>')")
            Dim items = Open(f, 1)
            Dim shownTo As String = Nothing
            f.Answer(Sub(d)
                         ' The text of txtTo is read before the dialog is cancelled.
                         shownTo = d.Controls.Find("txtTo", True)(0).Text
                         Front.Click("btnCancel")(d)
                     End Sub)
            CType(items.Rows(0).Cells("PhaseItemValueColumn"), EmailCell).BeginEdit()
            ' The To field shows the address stored on the item, even though the customer has
            ' none.
            Assert.Equal("office@acme.test", shownTo)
        End Using
    End Sub

    <Fact>
    Public Sub A_stored_choice_that_is_no_longer_offered_is_cleared()
        ' The choices are joined with the first character of SAFE_DELIMITER, as the control stores
        ' them.
        Dim choices = String.Join(NameValuePairs.SAFE_DELIMITER(0), {"Open", "Closed"})
        ' The stored value "Close" matches neither "Open" nor "Closed".
        Using f As New Front("pm_choice", Project(Front.Item(A, PH, ItemType.ChoiceItem, "State", "Close", 0, Front.Extra("CHOICES", choices))))
            Dim items = Open(f, 1)
            ' A stored value that is not among the choices leaves the cell empty.
            Assert.Null(items.Rows(0).Cells("PhaseItemValueColumn").Value)
        End Using
    End Sub

End Class
