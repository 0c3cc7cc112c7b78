''' <summary>
''' Pairs two Guids. Equals holds only when both fields match another DoubleGuid. The Long-returning
''' GetHashCode shifts Guid1's hash up 16 bits and ORs in the low 16 bits of Guid2's hash.
''' </summary>
Public Structure DoubleGuid
    Public Guid1 As Guid
    Public Guid2 As Guid

    Public Shadows Function Equals(obj As Object) As Boolean
        If TypeOf obj Is DoubleGuid Then
            Dim dg2 = CType(obj, DoubleGuid)
            Return (Me.Guid1 = dg2.Guid1) And (Me.Guid2 = dg2.Guid2)
        Else
            Return False
        End If
    End Function

    Public Function [GetHashCode]() As Long
        Dim l1 As Long = (Me.Guid1.GetHashCode() * 65536L)
        Dim l2 As Long = (Me.Guid2.GetHashCode() And 65535L)
        Return (l1 Or l2)
    End Function

End Structure
