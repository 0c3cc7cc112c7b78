''' <summary>
''' Holds a pick-list name, an active flag and a status. The shadowing Equals treats entries as
''' equal whenever their Names match, ignoring Active and Status, and ToString shows the Name.
''' </summary>
Public Structure PickListStruct
    Public Name As String
    Public Active As Boolean
    Public Status As Integer
    Public Shadows Function Equals(obj As Object) As Boolean
        If TypeOf obj Is PickListStruct Then
            Dim objPls As PickListStruct = obj
            Return Name = objPls.Name
        End If
        Return False
    End Function
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Structure
