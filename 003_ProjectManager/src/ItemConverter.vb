''' <summary>
''' Changes an item's type by building a fresh item of the target class that keeps the original's
''' placement and settings but drops its value. Convert is the entry point: it returns the same
''' instance when the type already matches and lets only the eleven listed types through on both
''' sides, and AnythingToAnything then picks the constructor.
''' </summary>
Public Class ItemConverter
    Public Shared Function Convert(item As ItemBase, newType As ItemType, DL As PJDAL) As ItemBase
        ' No copy is made here, so converting to the current type hands back the caller's own
        ' object.
        If item.IType = newType Then Return item
        Select Case item.IType
            Case ItemType.DateItem, ItemType.TextItem, ItemType.ChoiceItem, ItemType.CheckItem, ItemType.LinkItem, ItemType.JobItem, ItemType.LocationItem, ItemType.CustomerItem, ItemType.AssetItem, ItemType.EmployeeItem, ItemType.EmailItem
                Select Case newType
                    Case ItemType.DateItem, ItemType.TextItem, ItemType.ChoiceItem, ItemType.CheckItem, ItemType.LinkItem, ItemType.JobItem, ItemType.LocationItem, ItemType.CustomerItem, ItemType.AssetItem, ItemType.EmployeeItem, ItemType.EmailItem
                        Return AnythingToAnything(item, newType, DL)
                    Case Else
                        ' Any other source or target type, such as ProjectItem or PhaseItem, ends
                        ' in this generic exception.
                        Throw New Exception("Unknown Item Type conversion.")
                End Select
            Case Else
                Throw New Exception("Unknown Item Type conversion.")
        End Select
    End Function

    Private Shared Function AnythingToAnything(item As ItemBase, newType As ItemType, DL As PJDAL) As ItemBase
        ' A second guard checks both the runtime class and IType, so a project or phase item is
        ' refused even if only one of the two marks it as such.
        If TypeOf item Is ProjectItem Or item.IType = ItemType.ProjectItem Or TypeOf item Is PhaseItem Or item.IType = ItemType.PhaseItem Then
            Throw New Exception("Incompatible Item Type conversion.")
        End If
        Dim retVal As ItemBase = Nothing
        Select Case newType
            Case ItemType.DateItem
                ' Id, ParentProject, ParentId, ILabel, ISort, IEnabled and IReqOr carry over; the
                ' value is passed as Nothing, and DL comes from the argument rather than the
                ' source item. For example, a TextItem labelled Start becomes a DateItem with the
                ' same Id and label but no date.
                retVal = New DateItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, DL)
            Case ItemType.TextItem
                ' Types whose constructor takes an extra-info argument get Nothing there, so extra
                ' info is not carried across; the DateItem and CheckItem constructors have no such
                ' argument.
                retVal = New TextItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case ItemType.ChoiceItem
                retVal = New ChoiceItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case ItemType.CheckItem
                retVal = New CheckItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, DL)
            Case ItemType.LinkItem
                retVal = New LinkItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case ItemType.JobItem
                retVal = New JobItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case ItemType.LocationItem
                retVal = New LocationItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case ItemType.CustomerItem
                retVal = New CustomerItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case ItemType.AssetItem
                retVal = New AssetItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case ItemType.EmployeeItem
                retVal = New EmployeeItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case ItemType.EmailItem
                retVal = New EmailItem(item.ParentProject, item.Id, item.ParentId, item.ILabel, Nothing, item.ISort, item.IEnabled, item.IReqOr, Nothing, DL)
            Case Else
                Throw New Exception("Unknown Item Type conversion.")
        End Select
        Return retVal
    End Function


End Class
