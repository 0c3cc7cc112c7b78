' Defines the COM contract for the item-usage list of a service agreement, whose entries are added
' by JItemRef and removed by object or by position.
Imports System.Runtime.InteropServices

Namespace ObraVan.DataClasses
''' <summary>
''' Interface for the service agreement usage item collection
''' </summary>
<Guid("119A20C2-E309-4bd4-A864-20C84C8EA432")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IServiceAgreementItemUsageCollection
    ''' <summary>
    ''' This is the default property, so callers can write coll(i) instead of coll.Item(i).
    ''' </summary>
    <DispId(1)> Default ReadOnly Property Item(ByVal pIndex As Integer) As ServiceAgreementItemUsage
    <DispId(2)> ReadOnly Property Count() As Integer
    <DispId(3)> Function Add(ByVal pJItemRef As String) As ServiceAgreementItemUsage
    <DispId(4)> Sub Remove(ByVal pJob As ServiceAgreementItemUsage)
    <DispId(5)> Sub RemoveAt(ByVal pIndex As Integer)
End Interface
End Namespace
