' Defines the COM contract for the jobs linked to a service agreement, which can be addressed by
' position or by job GUID.
Imports System.Runtime.InteropServices

Namespace ObraVan.DataClasses
''' <summary>
''' Interface for the service agreement job collection
''' </summary>
<Guid("9D3AEF57-238A-479a-B709-45CB67B8BBDF")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IServiceAgreementJobCollection
    <DispId(1)> Default ReadOnly Property Item(ByVal pIndex As Integer) As ServiceAgreementJob
    <DispId(2)> ReadOnly Property Count() As Integer
    ''' <summary>
    ''' Takes the job GUID and returns the new entry so its other properties can then be set.
    ''' </summary>
    <DispId(3)> Function Add(ByVal pJobGuid As String) As ServiceAgreementJob
    <DispId(4)> Sub Remove(ByVal pJob As ServiceAgreementJob)
    <DispId(5)> Sub RemoveAt(ByVal pIndex As Integer)
    <DispId(6)> Function ContainsId(ByVal pJobGuid As String) As Boolean
    <DispId(7)> Sub RemoveId(ByVal pJobGuid As String)
End Interface
End Namespace
