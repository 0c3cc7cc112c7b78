''' <summary>
''' A ListViewItem that carries a sort Value beside its display text. It owns a
''' SortableListViewSubItemCollection built around itself, which ListViewSorter reads by column
''' index.
''' </summary>
Public Class SortableListViewItem
    Inherits ListViewItem
    Implements IDisposable

    Private m_Value As Object
    Private m_SubItems As SortableListViewSubItemCollection
    Private m_Disposed As Boolean = False

    Public Sub New(ByVal pValue As Object, ByVal pText As String)
        MyBase.New(pText)

        m_Value = pValue

        m_SubItems = New SortableListViewSubItemCollection(Me)

    End Sub

    Public Property Value() As Object
        Get
            Return m_Value
        End Get
        Set(ByVal pValue As Object)
            m_Value = pValue
        End Set
    End Property

    ''' <summary>
    ''' Hides the base SubItems, so code holding a plain ListViewItem reference still reaches the
    ''' base collection instead.
    ''' </summary>
    Public ReadOnly Property SubItems() As SortableListViewSubItemCollection
        Get
            Return m_SubItems
        End Get
    End Property


    ''' <summary>
    ''' Only drops references; after the first call the flag turns later calls into no-ops.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not m_Disposed Then
            If disposing Then
                m_Value = Nothing
                m_SubItems = Nothing
            End If

        End If
        m_Disposed = True

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


End Class
