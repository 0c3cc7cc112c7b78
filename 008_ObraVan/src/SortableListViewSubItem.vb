''' <summary>
''' A list view sub-item that keeps a separate sort Value next to its displayed Text, for use when
''' comparing columns.
''' </summary>
Public Class SortableListViewSubItem
    Inherits ListViewItem.ListViewSubItem

    Private m_Value As Object

    Public Sub New(ByVal pValue As Object, ByVal pText As String)
        MyBase.New()

        Me.Text = pText
        m_Value = pValue

    End Sub

    Public Property Value() As Object
        Get
            Return m_Value
        End Get
        Set(ByVal pValue As Object)
            m_Value = pValue
        End Set
    End Property

End Class
