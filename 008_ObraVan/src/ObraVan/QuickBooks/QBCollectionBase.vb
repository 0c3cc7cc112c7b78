' Base for list collections that tracks whether the list has been cleared. Reset_List and Dispose
' set the reset flag, and Add clears it. Get_Control_List copies the items into an object array.
' An empty list gives a zero-length array, because its upper bound is -1.
Namespace ObraVan.QuickBooks
    Public MustInherit Class QBCollectionBase
        Inherits CollectionBase
        Implements IDisposable

        Protected _disposed As Boolean = False
        Private _reset As Boolean = False

        Protected Sub New()
        End Sub

        Public Function Get_Control_List() As Object()
            Dim tList(List.Count - 1) As Object

            For cnt As Integer = 0 To List.Count - 1
                tList(cnt) = List(cnt)
            Next

            Return tList
        End Function

        Public Overloads Sub Add(ByVal pItem As Object)
            List.Add(pItem)
            _reset = False
        End Sub

        Public Sub Reset_List()
            List.Clear()
            _reset = True
        End Sub

        Public ReadOnly Property IsReset() As Boolean
            Get
                Return _reset
            End Get
        End Property

#Region "IDisposable Support"
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The list is cleared only on the first Dispose with disposing True. The flags below
            ' are set on every call.
            If Not Me._disposed Then
                If disposing Then
                    Me.List.Clear()
                End If
            End If
            ' After Dispose, IsReset reads True.
            _reset = True
            Me._disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
End Namespace
