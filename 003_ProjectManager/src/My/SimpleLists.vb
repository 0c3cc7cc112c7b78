' Pick-list helpers that forward each request to the PJDAL passed in, returning Guid-keyed
' PickListStruct pairs. The module keeps no state, so the caller decides which data-access object
' is queried.
Namespace My
<HideModuleName()>
Module SimpleLists
#Region "Pick Lists"

    ''' <summary>
    ''' Adds nothing beyond the PJDAL call. A Nothing DL raises a NullReferenceException here, not
    ''' inside the data layer.
    ''' </summary>
    Public Function GetAssetList(ByVal DL As PJDAL) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Return DL.GetAssetList
    End Function

    Public Function GetEmployeeList(ByVal DL As PJDAL) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Return DL.GetEmployeeList
    End Function

    Public Function GetJobList(ByVal DL As PJDAL) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Return DL.GetJobList
    End Function

    Public Function GetLocationList(ByVal DL As PJDAL) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Return DL.GetLocationList
    End Function

    Public Function GetCustomerList(ByVal DL As PJDAL) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Return DL.GetCustomerList
    End Function

    ''' <summary>
    ''' The parentId goes straight to DL.GetCustomerJobList. No check for Guid.Empty is made here.
    ''' </summary>
    Public Function GetCustomerJobList(parentId As Guid, ByVal DL As PJDAL) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Return DL.GetCustomerJobList(parentId)
    End Function

    Public Function GetCustomerLocationList(parentId As Guid, ByVal DL As PJDAL) As List(Of KeyValuePair(Of Guid, PickListStruct))
        Return DL.GetCustomerLocationList(parentId)
    End Function

#End Region
End Module
End Namespace
