''' <summary>
''' Holds one project's items and prerequisites in memory, keyed by item Id and by the (owning item,
''' referenced item) Id pair. The constructor loads both from the PJDAL tables while
''' ProjectIsLoading is set, so the Notify* handlers do nothing during the load. Items form a tree
''' under a single ProjectItem: phases are its children and ordinary items are the phases' children,
''' with siblings ordered by ISort. GetChildren walks that tree and underlies the enabling,
''' deletion, sorting and saving logic. Save writes a full copy under fresh Ids, then deletes the
''' old project and swaps the copy in.
''' </summary>
Public Class Project
    Private PJItems As New Dictionary(Of Guid, ItemBase)
    Private ProjectPreReqs As New Dictionary(Of DoubleGuid, PreReq)
    Public ProjectIsLoading As Object = False
    Friend Event TriggerReady(ByVal item As ItemBase)
    Friend Event ItemValueChanged(ByVal item As ItemBase)
    Friend Event ItemOtherPropertyChanged(ByVal item As ItemBase)
    Private _DL As PJDAL
    Private _CustomerName As String = String.Empty

    ''' <summary>
    ''' Joins the item's prerequisites to the items they reference. Any failing Evaluate gives
    ''' PRFalse, otherwise PRTrue. With no prerequisite whose referenced item is loaded, the result
    ''' is Indeterminate.
    ''' </summary>
    Private Function PreReqsEvaluation(ByVal item As ItemBase) As PreReqEvalResult
        Dim PrItems = (From pr As PreReq In PreReqList(item)
                       Join it In PJItems
                       On pr.RItemId Equals it.Key
                       Select pr, it = it.Value)
        If PrItems.Count = 0 Then
            Return PreReqEvalResult.Indeterminate
        End If
        For Each pr In PrItems
            If pr.pr.Evaluate(pr.it) = False Then
                Return PreReqEvalResult.PRFalse
            End If
        Next
        Return PreReqEvalResult.PRTrue
    End Function

    ''' <summary>
    ''' Maps every current item Id to a freshly generated Guid, so Save can re-key items, parent
    ''' links and prerequisites consistently.
    ''' </summary>
    Private Function OldNewKeyPairs() As Dictionary(Of Guid, Guid)
        Dim ret As New Dictionary(Of Guid, Guid)

        For Each Old As Guid In PJItems.Keys
            ret.Add(Old, Guid.NewGuid)
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Appends descendants of parentId depth-first: each child is followed by its own subtree, and
    ''' siblings are ordered by ISort. depthStop &lt;= 0 means unlimited depth. For example, with
    ''' depthStop = 2 the first call raises depth to 1, so 1 &lt; 2 and it recurses. The nested call
    ''' raises depth to 2, adds grandchildren, and stops there. depthStop = 1 yields direct children
    ''' only.
    ''' </summary>
    Private Sub GetChildren(ByVal newItemList As List(Of ItemBase), ByVal parentId As Guid,
                            ByVal depth As Integer, ByVal depthStop As Integer, ByVal pjItemsSource As Dictionary(Of Guid, ItemBase))
        depth += 1

        For Each child As ItemBase In From c As ItemBase In pjItemsSource.Values
                                      Where c.ParentId = parentId
                                      Order By c.ISort
                                      Select c
            newItemList.Add(child)
            If depthStop <= 0 Or depth < depthStop Then
                GetChildren(newItemList, child.Id, depth, depthStop, pjItemsSource)
            End If
        Next
        ' Checked after this level's loop, so it fires only once deeper calls have returned.
        If depth > 100 Then Throw New Exception("GetChildren recursion depth exceeds 100!")
    End Sub

    ''' <summary>
    ''' Single throws unless exactly one item has the parent's Id. Because of that, it cannot be
    ''' used on the ProjectItem.
    ''' </summary>
    Public Function GetParentItem(ByVal item As ItemBase) As ItemBase
        Return (From p In PJItems
                Where p.Key = item.ParentId
                Select p.Value).Single
    End Function

    Public Function GetPreReqItem(ByVal pr As PreReq) As ItemBase
        Return (From p In PJItems
                Where p.Key = pr.RItemId
                Select p.Value).Single
    End Function

    ''' <summary>
    ''' Depth 2 from the project item covers the phases and their items. Each phase is listed before
    ''' its own children.
    ''' </summary>
    Public Sub EvaluateAllPreReqs()
        Dim itCh As New List(Of ItemBase)

        GetChildren(itCh, ProjItem.Id, 0, 2, PJItems)
        For Each i As ItemBase In itCh
            i.IEnabled = i.IEnabledCalculated
        Next
    End Sub

    ''' <summary>
    ''' Templates are never judged. A non-phase item is PRFalse whenever its parent phase's
    ''' prerequisites fail, regardless of its own. Otherwise its own prerequisites decide.
    ''' </summary>
    Public Function ItemIsEnabled(ByVal item As ItemBase) As PreReqEvalResult
        If ProjItem.IsTemplate = True Then
            Return PreReqEvalResult.Indeterminate

        ElseIf TypeOf item Is PhaseItem Then
            Return PreReqsEvaluation(item)
        Else
            ' The parent is taken to be a PhaseItem, matching the project → phase → item tree.
            Dim p As PhaseItem = GetParentItem(item)
            If PreReqsEvaluation(p) = PreReqEvalResult.PRFalse Then
                Return PreReqEvalResult.PRFalse
            End If
            Return PreReqsEvaluation(item)
        End If
    End Function

    Public Sub NotifyOtherPropertyChanged(ByVal item As ItemBase)
        RaiseEvent ItemOtherPropertyChanged(item)
    End Sub

    ''' <summary>
    ''' Recomputes IEnabled for every item that has a prerequisite referencing the changed item,
    ''' before listeners hear of the change.
    ''' </summary>
    Public Sub NotifyItemValueChanged(ByVal item As ItemBase)
        If ProjectIsLoading Then Exit Sub

        For Each i As ItemBase In Me.DependentItems(item)
            i.IEnabled = i.IEnabledCalculated
        Next

        RaiseEvent ItemValueChanged(item)
    End Sub

    ''' <summary>
    ''' TriggerReady is suppressed for templates. A phase's direct children are recomputed because
    ''' ItemIsEnabled makes them depend on the phase's result.
    ''' </summary>
    Public Sub NotifyItemIEnabledChanged(ByVal item As ItemBase)
        If ProjectIsLoading Then Exit Sub

        If item.IsTriggerReady AndAlso ProjItem.IsTemplate = False Then RaiseEvent TriggerReady(item)
        If TypeOf item Is PhaseItem Then
            For Each i As ItemBase In PhaseChildrenList(item)
                i.IEnabled = i.IEnabledCalculated
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the original item's prerequisites onto cloneItem. Each copy is re-keyed by (clone Id,
    ''' referenced Id), so the result can be passed to AddPreReqs or RemoveReplacePreReqs.
    ''' </summary>
    Public Function GetItemPreReqsClones(ByVal originalItem As ItemBase, ByVal cloneItem As ItemBase) As Dictionary(Of DoubleGuid, PreReq)
        Dim clones As New Dictionary(Of DoubleGuid, PreReq)
        For Each pr As PreReq In PreReqList(originalItem)
            Dim newPR As PreReq = pr.Clone
            newPR.ItemId = cloneItem.Id
            Dim dg As New DoubleGuid() With {
                .Guid1 = newPR.ItemId,
                .Guid2 = newPR.RItemId
            }
            clones.Add(dg, newPR)
        Next
        Return clones
    End Function

    Public Property DL As PJDAL
        Set(ByVal Value As PJDAL)
            _DL = Value
        End Set
        Get
            Return _DL
        End Get
    End Property

    Public Property CustomerName As String
        Set(ByVal Value As String)
            _CustomerName = Value
        End Set
        Get
            Return _CustomerName
        End Get
    End Property

    ''' <summary>
    ''' Items that own a prerequisite pointing at the given item, i.e. whose enabled state depends
    ''' on its value.
    ''' </summary>
    Default Public ReadOnly Property DependentItems(ByVal item As ItemBase) As List(Of ItemBase)
        Get
            Dim res As IEnumerable(Of ItemBase) = (From pr In ProjectPreReqs.Values
                                                   Where pr.RItemId = item.Id
                                                   Join it In PJItems
                                                   On pr.ItemId Equals it.Key
                                                   Select it.Value)
            If res.Count > 0 Then
                Return res.ToList
            Else
                Return New List(Of ItemBase)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Owners of the prerequisites found by ExternalDependentPreReqs. An item appears once per
    ''' matching prerequisite.
    ''' </summary>
    Public ReadOnly Property ExternalDependentItems(ByVal item As ItemBase) As List(Of ItemBase)
        Get
            Dim extPreReqs As List(Of PreReq) = ExternalDependentPreReqs(item)
            Dim res As IEnumerable(Of ItemBase) = (From it In PJItems.Values
                                                   Join pr In extPreReqs
                                                   On it.Id Equals pr.ItemId
                                                   Select it)
            If res.Count > 0 Then
                Return res.ToList
            Else
                Return New List(Of ItemBase)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Finds the prerequisites held by items outside the given item's subtree that reference
    ''' something inside it. For example, if phase P contains A and an item B in another phase has a
    ''' prerequisite on A, then asking for P returns B's prerequisite.
    ''' </summary>
    Public ReadOnly Property ExternalDependentPreReqs(ByVal item As ItemBase) As List(Of PreReq)
        Get
            Dim Selected As New List(Of ItemBase)
            Selected.Add(item)
            ' Depth 0 collects the entire subtree, so Selected ends up as the item plus all its
            ' descendants.
            GetChildren(Selected, item.Id, 0, 0, PJItems)
            Dim Unselected As Dictionary(Of Guid, ItemBase) = Selected.ToDictionary(Function(i) i.Id)
            ' Except uses KeyValuePair equality, so an entry is dropped only when both its Id and
            ' its item match a subtree entry.
            Dim Leftovers As IEnumerable(Of KeyValuePair(Of Guid, ItemBase)) = PJItems.Except(Unselected)
            Dim extPreReqs As IEnumerable(Of PreReq) = (From it In Leftovers
                                                        Join pr In ProjectPreReqs.Values
                                                        On it.Value.Id Equals pr.ItemId
                                                        Select pr)

            Dim ExternalDependentItems As IEnumerable(Of PreReq) = (From it In Selected
                                                                    Join pr In extPreReqs
                                                                    On it.Id Equals pr.RItemId
                                                                    Select pr)
            If ExternalDependentItems.Count > 0 Then
                Return ExternalDependentItems.ToList
            Else
                Return New List(Of PreReq)
            End If
        End Get
    End Property

    ''' <summary>
    ''' One past the highest ISort among the phase's direct children, or 0 when it has none. For
    ''' sorts 0, 1 and 4 this gives 5.
    ''' </summary>
    Public ReadOnly Property NextPhaseItemSort(ByVal phase As PhaseItem) As Integer
        Get
            Dim PhChildren As List(Of ItemBase) = PhaseChildrenList(phase)
            Dim MaxSort As IEnumerable(Of Integer) = (From i In PhChildren
                                                      Select i.ISort)
            Return If(MaxSort.Count = 0, 0, MaxSort.Max + 1)
        End Get
    End Property

    ''' <summary>
    ''' Same rule as NextPhaseItemSort, applied to all phases.
    ''' </summary>
    Public ReadOnly Property NextPhaseSort As Integer
        Get
            Dim SortVals As IEnumerable(Of Integer) =
                From p In PhaseList
                Select p.ISort
            Return If(SortVals.Count = 0, 0, SortVals.Max + 1)
        End Get
    End Property

    ''' <summary>
    ''' Single requires exactly one ProjectItem in PJItems. With none or several, this and every
    ''' caller throws.
    ''' </summary>
    Public ReadOnly Property ProjItem As ProjectItem
        Get
            Return (From p In PJItems.Values Where p.IType = ItemType.ProjectItem Select p).Single
        End Get
    End Property

    Public ReadOnly Property PhaseList As List(Of PhaseItem)
        Get
            Dim res As IEnumerable(Of ItemBase) = (From p In PJItems.Values
                                                   Where p.IType = ItemType.PhaseItem
                                                   Order By p.ISort
                                                   Select p)
            If res.Count > 0 Then
                Return (From p In res
                        Select CType(p, PhaseItem)).ToList
            Else
                Return New List(Of PhaseItem)
            End If
        End Get
    End Property

    Public ReadOnly Property PhaseChildrenList(ByVal item As ItemBase) As List(Of ItemBase)
        Get
            Dim ChildList As New List(Of ItemBase)
            GetChildren(ChildList, item.Id, 0, 1, PJItems)
            Return ChildList
        End Get
    End Property

    ''' <summary>
    ''' Like PreReqList, but keeps the DoubleGuid keys so the result can be fed back into
    ''' RemoveReplacePreReqs or AddPreReqs.
    ''' </summary>
    Public ReadOnly Property PreReqDictionary(ByVal item As ItemBase) As Dictionary(Of DoubleGuid, PreReq)
        Get
            Dim dict As New Dictionary(Of DoubleGuid, PreReq)
            For Each kv In (From r In ProjectPreReqs
                            Where r.Value.ItemId = item.Id
                            Select r)
                dict.Add(kv.Key, kv.Value)
            Next
            Return dict
        End Get
    End Property

    Public ReadOnly Property PreReqList(ByVal item As ItemBase) As List(Of PreReq)
        Get
            Dim res As IEnumerable(Of PreReq) = (From r In ProjectPreReqs.Values
                                                 Where r.ItemId = item.Id
                                                 Select r)
            If res.Count > 0 Then
                Return res.ToList
            Else
                Return New List(Of PreReq)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Dictionary.Add throws if a pair with the same (item, referenced item) key already exists.
    ''' </summary>
    Public Sub AddPreReqs(ByVal prereqs As Dictionary(Of DoubleGuid, PreReq))
        For Each R As KeyValuePair(Of DoubleGuid, PreReq) In prereqs
            ProjectPreReqs.Add(R.Key, R.Value)
        Next
    End Sub

    ''' <summary>
    ''' The query is re-run on every Count and index, so each pass removes the current first match
    ''' until none remain. After that, newPreReqs are added, and Add throws on a duplicate key.
    ''' </summary>
    Public Sub RemoveReplacePreReqs(ByVal item As ItemBase, ByVal newPreReqs As Dictionary(Of DoubleGuid, PreReq))
        Dim itemPreReqs As IEnumerable(Of KeyValuePair(Of DoubleGuid, PreReq)) =
            (From pr As KeyValuePair(Of DoubleGuid, PreReq) In ProjectPreReqs
             Where pr.Value.ItemId = item.Id
             Select pr)
        While itemPreReqs.Count > 0
            ProjectPreReqs.Remove(itemPreReqs(0).Key)
        End While
        For Each newPreReq As KeyValuePair(Of DoubleGuid, PreReq) In newPreReqs
            ProjectPreReqs.Add(newPreReq.Key, newPreReq.Value)
        Next
    End Sub

    ''' <summary>
    ''' Throws if an item with the same Id is already present.
    ''' </summary>
    Public Sub AddItem(ByVal item As ItemBase)
        PJItems.Add(item.Id, item)
    End Sub

    ''' <summary>
    ''' Removes the item's subtree together with the prerequisites owned by it and the prerequisites
    ''' pointing into it.
    ''' </summary>
    Public Sub DeleteItem(ByVal item As ItemBase)
        Dim itemAndChildren As New List(Of ItemBase)
        itemAndChildren.Add(item)
        GetChildren(itemAndChildren, item.Id, 0, 0, PJItems)
        For Each key As DoubleGuid In (From it In itemAndChildren
                                       Join pr In ProjectPreReqs
                                       On it.Id Equals pr.Value.ItemId
                                       Select prKey = pr.Key)
            ProjectPreReqs.Remove(key)
        Next
        ' Must run before the subtree leaves PJItems, because ExternalDependentPreReqs walks the
        ' subtree and the remaining items there.
        Dim externalPreReqs As List(Of PreReq) = ExternalDependentPreReqs(item)
        Dim dg As New DoubleGuid
        For Each pr As PreReq In externalPreReqs
            dg.Guid1 = pr.ItemId
            dg.Guid2 = pr.RItemId
            ProjectPreReqs.Remove(dg)
        Next
        For Each Child As ItemBase In itemAndChildren
            PJItems.Remove(Child.Id)
        Next
    End Sub

    ''' <summary>
    ''' Opens a slot at item.ISort among its siblings by shifting every sibling at or above it up by
    ''' one. The item itself is excluded if it is already in PJItems. For example, siblings at 0, 1,
    ''' 2 with an insert at 1 become 0, 2, 3.
    ''' </summary>
    Public Sub InsertSort(ByVal item As ItemBase)
        Dim children As New List(Of ItemBase)
        GetChildren(children, item.ParentId, 0, 1, PJItems)
        children.Remove(item)
        Dim itemSort As Integer = item.ISort
        For Each child As ItemBase In (From i In children
                                       Where i.ISort >= itemSort
                                       Select i)
            child.ISort += 1
        Next
    End Sub

    ''' <summary>
    ''' Closes the gap left by item.ISort: siblings above it move down by one. For example, 0, 1, 2,
    ''' 3 with 1 deleted leaves 2 and 3 at 1 and 2.
    ''' </summary>
    Public Sub DeleteSort(ByVal item As ItemBase)
        Dim children As New List(Of ItemBase)
        GetChildren(children, item.ParentId, 0, 1, PJItems)
        Dim itemSort As Integer = item.ISort
        For Each child As ItemBase In (From i In children
                                       Where i.ISort > itemSort
                                       Select i)
            child.ISort -= 1
        Next
    End Sub

    ''' <summary>
    ''' LoadCollection fills the PJDAL tables that GetProjectItems and GetPreReqs read. Items are
    ''' loaded before prerequisites.
    ''' </summary>
    Public Sub New(ByVal projectId As Guid, ByVal DL As PJDAL)
        ProjectIsLoading = True
        Me.DL = DL
        DL.LoadCollection(projectId)
        GetProjectItems()
        GetPreReqs()
        ' Cleared only after both collections are built, so change notifications raised by item
        ' constructors are ignored.
        ProjectIsLoading = False
        Dim CustomerId As Guid = ProjItem.CustomerId
        ' A Nothing Guid compares equal to Guid.Empty, meaning no customer is set.
        If CustomerId = Nothing Then
            CustomerName = String.Empty
        Else
            Dim Custs As List(Of KeyValuePair(Of Guid, PickListStruct)) =
                DL.GetSingleCustomerListItem(CustomerId)
            ' Single throws unless the lookup returns exactly one entry.
            CustomerName = (From c In Custs
                            Select c).Single.Value.Name
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the prerequisite dictionary from the table. Keys are (ItemId, RItemId), so a second
    ''' row for the same pair makes Add throw.
    ''' </summary>
    Private Sub GetPreReqs()
        ProjectPreReqs = New Dictionary(Of DoubleGuid, PreReq)
        If DL.ProjectPreReqTable IsNot Nothing AndAlso
            DL.ProjectPreReqTable.Rows IsNot Nothing AndAlso
            DL.ProjectPreReqTable.Rows.Count <> 0 Then
            Dim pr0 As PreReq = Nothing
            Dim dg0 As New DoubleGuid
            For Each r In DL.ProjectPreReqTable.Rows
                pr0 = New PreReq(r.Item("ItemId"), r.Item("RItemId"), r.Item("RSort"),
                                 CType(r.Item("ROperator"), ROperatorType), r.Item("RNot"),
                                 r.Item("RValue").ToString(), DL)
                dg0.Guid1 = pr0.ItemId
                dg0.Guid2 = pr0.RItemId
                ProjectPreReqs.Add(dg0, pr0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the item dictionary from the table, building the subclass named by each row's
    ''' IType. An unrecognised type aborts the load.
    ''' </summary>
    Private Sub GetProjectItems()
        PJItems = New Dictionary(Of Guid, ItemBase)
        If DL.ProjectItemTable IsNot Nothing AndAlso
            DL.ProjectItemTable.Rows IsNot Nothing AndAlso
            DL.ProjectItemTable.Rows.Count <> 0 Then
            Dim it0 As ItemBase = Nothing
            Dim prEval As PreReqEvalResult = PreReqEvalResult.Indeterminate
            For Each r In DL.ProjectItemTable.Rows
                ' The stored flag only separates disabled (PRFalse) from undecided
                ' (Indeterminate). The actual state is recomputed later from prerequisites.
                prEval = IIf(r.Item("IEnabled"),
                             PreReqEvalResult.Indeterminate,
                             PreReqEvalResult.PRFalse)
                If r.Item("IType") = ItemType.DateItem Then
                    it0 = New DateItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                       r.Item("IValue").ToString(), r.Item("ISort"),
                                       prEval, r.Item("IReqOr"), DL)
                ElseIf r.Item("IType") = ItemType.PhaseItem Then
                    it0 = New PhaseItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                        r.Item("ISort"), prEval, r.Item("IReqOr"), DL)
                ElseIf r.Item("IType") = ItemType.ProjectItem Then
                    ' The ProjectItem is the tree root, so no ParentId or ISort is read for it.
                    it0 = New ProjectItem(Me, r.Item("Id"), r.Item("ILabel"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.TextItem Then
                    it0 = New TextItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                       r.Item("IValue").ToString(),
                                       r.Item("ISort"),
                                       prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.ChoiceItem Then
                    it0 = New ChoiceItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                         r.Item("IValue").ToString(),
                                         r.Item("ISort"),
                                         prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.CheckItem Then
                    it0 = New CheckItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                        r.Item("IValue").ToString(),
                                        r.Item("ISort"),
                                        prEval, r.Item("IReqOr"), DL)
                ElseIf r.Item("IType") = ItemType.LinkItem Then
                    it0 = New LinkItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                       r.Item("IValue").ToString(),
                                       r.Item("ISort"),
                                       prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.JobItem Then
                    it0 = New JobItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                      r.Item("IValue").ToString(),
                                      r.Item("ISort"),
                                      prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.LocationItem Then
                    it0 = New LocationItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                           r.Item("IValue").ToString(),
                                           r.Item("ISort"),
                                           prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.CustomerItem Then
                    it0 = New CustomerItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                           r.Item("IValue").ToString(),
                                           r.Item("ISort"),
                                           prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.AssetItem Then
                    it0 = New AssetItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                        r.Item("IValue").ToString(),
                                        r.Item("ISort"),
                                        prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.EmployeeItem Then
                    it0 = New EmployeeItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                           r.Item("IValue").ToString(),
                                           r.Item("ISort"),
                                           prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)
                ElseIf r.Item("IType") = ItemType.EmailItem Then
                    it0 = New EmailItem(Me, r.Item("Id"), r.Item("ParentId"), r.Item("ILabel"),
                                        r.Item("IValue").ToString(),
                                        r.Item("ISort"),
                                        prEval, r.Item("IReqOr"), r.Item("IExtraInfo").ToString(), DL)

                Else
                    Throw New NotImplementedException("Unknown item type.")
                End If
                PJItems.Add(it0.Id, it0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes a complete copy of the project under new Ids, then deletes the old one. On success
    ''' the in-memory dictionaries hold the copy.
    ''' </summary>
    Public Sub Save()
        Dim OldNew As Dictionary(Of Guid, Guid) = OldNewKeyPairs()

        ' Create new Project Items
        Dim NewPJItems As New Dictionary(Of Guid, ItemBase)
        For Each PJItem As ItemBase In PJItems.Values
            Dim NewItem As ItemBase = PJItem.Clone
            NewItem.Id = OldNew(PJItem.Id)
            If PJItem.IType <> ItemType.ProjectItem Then
                ' The ProjectItem has no parent to remap. OldNew throws KeyNotFoundException if
                ' any other item's parent is not in PJItems.
                NewItem.ParentId = OldNew(PJItem.ParentId)
            End If
            NewPJItems.Add(NewItem.Id, NewItem)
        Next
        ' Create new Project Artificial ILabel
        Dim tempName As String = Guid.NewGuid.ToString

        ' Get children of new Project
        Dim NewPJi As ProjectItem = (From i In NewPJItems.Values
                                     Where i.IType = ItemType.ProjectItem
                                     Select i).Single
        ' The real label is held back and the copy is saved under a random one, so while both
        ' projects exist in storage they never share a label.
        Dim NewLabel As String = NewPJi.ILabel
        NewPJi.ILabel = tempName
        Dim NewPJAndChildren As New List(Of ItemBase)
        NewPJAndChildren.Add(NewPJi)
        ' Only the project item, phases and phase children are saved, matching the depth-2 tree
        ' used elsewhere.
        GetChildren(NewPJAndChildren, NewPJi.Id, 0, 2, NewPJItems)


        ' Create new prereqs
        Dim NewPreReqs As New Dictionary(Of DoubleGuid, PreReq)
        Dim dg As New DoubleGuid
        For Each PreReq As PreReq In ProjectPreReqs.Values
            Dim NewPreReq As PreReq = PreReq.Clone
            ' A prerequisite that references an Id outside PJItems makes this lookup throw before
            ' anything is written.
            NewPreReq.ItemId = OldNew(PreReq.ItemId)
            NewPreReq.RItemId = OldNew(PreReq.RItemId)
            dg.Guid1 = NewPreReq.ItemId
            dg.Guid2 = NewPreReq.RItemId
            NewPreReqs.Add(dg, NewPreReq)
        Next

        Try
            For Each item In NewPJAndChildren
                item.Save()
            Next
            For Each pr In NewPreReqs.Values
                pr.Save()
            Next
        Catch ex As Exception
            Try
                ' Deleting the partial copy through its project Id is attempted. Any error from
                ' that is swallowed so the original exception is the one rethrown.
                DL.DeleteItem(NewPJi.Id)
            Catch
            Finally
                Throw ex
            End Try
        End Try
        ' Failures while restoring the label or deleting the old project are passed on to the
        ' caller. The Finally swaps in the new dictionaries either way.
        Try
            NewPJi.ILabel = NewLabel
            NewPJi.Save()
            ' ProjItem still reads the old PJItems here, because the swap happens only in the
            ' Finally below.
            DL.DeleteItem(ProjItem.Id)
        Finally
            PJItems = NewPJItems
            ProjectPreReqs = NewPreReqs
        End Try
    End Sub

End Class
