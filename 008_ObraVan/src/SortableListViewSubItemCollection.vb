''' <summary>
''' Keeps a typed list of sortable sub-items for one SortableListViewItem, and mirrors each added
''' sub-item's text into that item's real sub-item collection.
''' </summary>
Public Class SortableListViewSubItemCollection
    Inherits ListViewItem.ListViewSubItemCollection
    Implements IDisposable

    Private m_List As New Generic.List(Of SortableListViewSubItem)
    Private m_ListViewItem As SortableListViewItem
    Private m_Disposed As Boolean = False

    Public Sub New(ByVal pListViewItem As ListViewItem)
        MyBase.New(pListViewItem)
        m_ListViewItem = CType(pListViewItem, SortableListViewItem)
    End Sub

    Public Function Count() As Integer
        Return m_List.Count
    End Function

    Public Shadows Sub Add(ByVal pItem As SortableListViewSubItem)

        m_List.Add(pItem)

        ' Only the text is mirrored, so the list view shows it while the Value lives only in
        ' m_List.
        CType(m_ListViewItem, ListViewItem).SubItems.Add(pItem.Text)

    End Sub

    Default Public Shadows ReadOnly Property Item(ByVal pIndex As Integer) As SortableListViewSubItem
        Get
            If pIndex = 0 Then
                ' Index 0 stands for the item itself, so each read builds a fresh sub-item from
                ' the item's Value and Text. Index 1 maps to m_List(0).
                Return New SortableListViewSubItem(m_ListViewItem.Value, m_ListViewItem.Text)
            Else
                Return m_List(pIndex - 1)
            End If
        End Get
    End Property

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_Disposed Then
            If disposing Then
                m_List.Clear()
                m_List = Nothing
                m_ListViewItem = Nothing
            End If

        End If
        m_Disposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


End Class
