''' <summary>
''' Orders SortableListViewItem objects for a list view. It compares the Value of the sub-item at
''' SortColumn with a case-insensitive comparer and flips the sign for Descending.
''' </summary>
Public Class ListViewSorter
    Implements IComparer

    Private m_SortColumn As Integer = 0
    Private m_SortOrder As SortOrder = SortOrder.None
    Private m_CaseInsensitiveCompare As CaseInsensitiveComparer = New CaseInsensitiveComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim ReturnValue As Integer
        Dim CompareResult As Integer

        Dim SortableItem1 As SortableListViewItem = CType(x, SortableListViewItem)
        Dim SortableItem2 As SortableListViewItem = CType(y, SortableListViewItem)

        ' Column 0 resolves to the item's own Value, and higher columns to added sub-items. Both
        ' arguments must be SortableListViewItem or the cast throws.
        CompareResult = m_CaseInsensitiveCompare.Compare(SortableItem1.SubItems(m_SortColumn).Value, SortableItem2.SubItems(m_SortColumn).Value)

        If m_SortOrder = SortOrder.Ascending Then
            ReturnValue = CompareResult
        ElseIf m_SortOrder = SortOrder.Descending Then
            ReturnValue = -CompareResult
        Else
            ' With SortOrder.None every pair counts as equal.
            ReturnValue = 0
        End If

        Return ReturnValue

    End Function

    Public Property SortColumn() As Integer
        Get
            Return m_SortColumn
        End Get
        Set(ByVal value As Integer)
            m_SortColumn = value
        End Set
    End Property

    Public Property Order() As SortOrder
        Get
            Return m_SortOrder
        End Get
        Set(ByVal value As SortOrder)
            m_SortOrder = value
        End Set
    End Property

End Class
