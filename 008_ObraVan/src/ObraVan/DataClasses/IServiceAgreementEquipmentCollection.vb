' Defines the COM contract for the equipment list on a service agreement, whose items can be
' reached by position or by equipment GUID.
Imports System.Runtime.InteropServices

Namespace ObraVan.DataClasses
''' <summary>
''' Interface for the service agreement equipment collection
''' </summary>
<Guid("B5CCD5CF-7FD7-40c8-94B2-A1D0164E3BB5")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IServiceAgreementEquipmentCollection
    ''' <summary>
    ''' This is the default property, so a caller can index the collection directly as coll(i).
    ''' </summary>
    <DispId(1)> Default ReadOnly Property Item(ByVal pIndex As Integer) As ServiceAgreementEquipmentItem
    <DispId(2)> ReadOnly Property Count() As Integer
    <DispId(3)> Function Add(ByVal pEquipmentGuid As String) As ServiceAgreementEquipmentItem
    <DispId(4)> Sub Remove(ByVal pEquipmentItem As ServiceAgreementEquipmentItem)
    <DispId(5)> Sub RemoveAt(ByVal pIndex As Integer)
    <DispId(6)> Function ContainsId(ByVal pEquipmentGuid As String) As Boolean
    ''' <summary>
    ''' Removes an entry by equipment GUID, the same key that Add and ContainsId use.
    ''' </summary>
    <DispId(7)> Sub RemoveId(ByVal pEquipmentGuid As String)
End Interface
End Namespace
