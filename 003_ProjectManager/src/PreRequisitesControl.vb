''' <summary>
''' The prerequisite editor inside PreRequisitesDialog: one row per condition of the item (the item
''' it depends on, the comparison, the value). It edits the dictionary it is given in place, keyed
''' by (item id, referenced item id), and raises PreReqsEdited on every change.
''' </summary>
Public Class PreRequisitesControl

    Public Event PreReqsEdited()

    ''' <summary>The control that opened the dialog; its grid cells find it through the dialog.</summary>
    Public Property ParentControl As ProjectManagerControl = Nothing

    Private PreReqs As Dictionary(Of DoubleGuid, PreReq) = Nothing
    Private Proj As Project = Nothing
    Private ItemId As Guid = Nothing
    Private Choices As New List(Of ReferenceChoice)
    Private IsLoading As Boolean = False

    ''' <summary>An item that a condition can refer to, as the item column lists it.</summary>
    Private Class ReferenceChoice
        Public Property Id As Guid
        Public Property Text As String
        Public Property Item As ItemBase
    End Class

    Public Sub Initialize(prereqs As Dictionary(Of DoubleGuid, PreReq), project As Project, itemId As Guid)
        Me.PreReqs = prereqs
        Proj = project
        Me.ItemId = itemId
        Choices.Clear()
        ' Any data item of another phase or of the item's own phase may be referred to, but not the
        ' item itself nor, for a phase, its own children (they are off while the phase is off).
        For Each ph As PhaseItem In Proj.PhaseList
            If ph.Id = itemId Then Continue For
            For Each child As ItemBase In Proj.PhaseChildrenList(ph)
                If child.Id = itemId OrElse Not HasComparisons(child) Then Continue For
                Dim text As String = ph.ILabel & ": " & child.ILabel
                ' The list shows the texts, so two items of one phase with one label are numbered.
                If Choices.Any(Function(c) c.Text = text) Then text &= " (" & (Choices.Count + 1) & ")"
                Choices.Add(New ReferenceChoice With {.Id = child.Id, .Text = text, .Item = child})
            Next
        Next
        colItem.DataSource = Choices.Select(Function(c) c.Text).ToList()

        IsLoading = True
        grid.Rows.Clear()
        For Each pr As PreReq In (From p In PreReqs.Values Order By p.RSort Select p)
            AddRow(pr)
        Next
        IsLoading = False
        btnAdd.Enabled = Choices.Count > 0
    End Sub

    Private Shared Function HasComparisons(item As ItemBase) As Boolean
        Try
            Return PreReq.GetValidComparisons(item).Length > 0
        Catch
            Return False
        End Try
    End Function

    Private Function ChoiceFor(id As Guid) As ReferenceChoice
        Return Choices.FirstOrDefault(Function(c) c.Id = id)
    End Function

    Private Shared Function KeyOf(pr As PreReq) As DoubleGuid
        Return New DoubleGuid With {.Guid1 = pr.ItemId, .Guid2 = pr.RItemId}
    End Function

    Private Sub AddRow(pr As PreReq)
        Dim row As DataGridViewRow = grid.Rows(grid.Rows.Add())
        row.Tag = pr
        Dim choice As ReferenceChoice = ChoiceFor(pr.RItemId)
        If choice IsNot Nothing Then
            row.Cells(colItem.Index).Value = choice.Text
            CType(row.Cells(colCompare.Index), CompareTypeCell).ApplyFormats(choice.Item, pr)
        End If
        row.Cells(colValue.Index).Value = pr.RValue
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        ' The new condition refers to the first item that has none yet, one condition per item.
        Dim free As ReferenceChoice = Choices.FirstOrDefault(Function(c) Not PreReqs.ContainsKey(New DoubleGuid With {.Guid1 = ItemId, .Guid2 = c.Id}))
        If free Is Nothing Then
            MsgBox("Every item already has a condition.", MsgBoxStyle.Information, "Prerequisites")
            Exit Sub
        End If
        Dim pr As New PreReq(ItemId, free.Id, PreReqs.Count, PreReq.GetValidComparisons(free.Item)(0), False, String.Empty, Proj.DL)
        PreReqs.Add(KeyOf(pr), pr)
        IsLoading = True
        AddRow(pr)
        IsLoading = False
        RaiseEvent PreReqsEdited()
    End Sub

    Private Sub grid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles grid.CellContentClick
        If e.RowIndex < 0 OrElse e.ColumnIndex <> colRemove.Index Then Exit Sub
        Dim pr As PreReq = CType(grid.Rows(e.RowIndex).Tag, PreReq)
        PreReqs.Remove(KeyOf(pr))
        grid.Rows.RemoveAt(e.RowIndex)
        ' The remaining conditions keep their order, numbered from 0.
        For Each row As DataGridViewRow In grid.Rows
            CType(row.Tag, PreReq).RSort = row.Index
        Next
        RaiseEvent PreReqsEdited()
    End Sub

    Private Sub grid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles grid.CurrentCellDirtyStateChanged
        ' A choice in a drop-down counts at once, not only when the cell is left.
        If grid.IsCurrentCellDirty AndAlso TypeOf grid.CurrentCell Is DataGridViewComboBoxCell Then
            grid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub grid_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grid.CellValueChanged
        If IsLoading OrElse e.RowIndex < 0 Then Exit Sub
        Dim row As DataGridViewRow = grid.Rows(e.RowIndex)
        Dim pr As PreReq = CType(row.Tag, PreReq)
        If pr Is Nothing Then Exit Sub
        Dim value As Object = row.Cells(e.ColumnIndex).Value

        If e.ColumnIndex = colItem.Index Then
            Dim choice As ReferenceChoice = Choices.FirstOrDefault(Function(c) c.Text = CStr(value))
            If choice Is Nothing OrElse choice.Id = pr.RItemId Then Exit Sub
            IsLoading = True
            If PreReqs.ContainsKey(New DoubleGuid With {.Guid1 = ItemId, .Guid2 = choice.Id}) Then
                MsgBox("That item already has a condition.", MsgBoxStyle.Exclamation, "Prerequisites")
                row.Cells(e.ColumnIndex).Value = ChoiceFor(pr.RItemId).Text
                IsLoading = False
                Exit Sub
            End If
            PreReqs.Remove(KeyOf(pr))
            pr.RItemId = choice.Id
            ' A comparison the new item can't take falls back to its first one.
            If Not PreReq.GetValidComparisons(choice.Item).Contains(pr.ROperator) Then pr.ROperator = PreReq.GetValidComparisons(choice.Item)(0)
            PreReqs.Add(KeyOf(pr), pr)
            CType(row.Cells(colCompare.Index), CompareTypeCell).ApplyFormats(choice.Item, pr)
            IsLoading = False
        ElseIf e.ColumnIndex = colCompare.Index Then
            pr.ROperator = CompareTypeCell.CompareStringToType(CStr(value))
        ElseIf e.ColumnIndex = colValue.Index Then
            pr.RValue = If(value Is Nothing, String.Empty, value.ToString())
        Else
            Exit Sub
        End If
        RaiseEvent PreReqsEdited()
    End Sub

    Private Sub grid_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles grid.DataError
        ' A value that is not in a drop-down's list shows blank instead of raising.
        e.ThrowException = False
    End Sub

    Private Sub btn_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.MouseEnter
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
    End Sub

    Private Sub btn_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
    End Sub
End Class
