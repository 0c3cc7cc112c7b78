Imports System.Runtime.InteropServices

Namespace ObraVan.NetworkCar.Fleet
''' <summary>
''' Interface for the network car fleet GPS info
''' </summary>
<Guid("B3985549-52F2-43b8-9FE3-9C8A42EE4A09")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface INetworkFleet

    ''' <summary>
    ''' Gets GPS info for the entire fleet
    ''' </summary>
    <DispId(1)> Function GetFleetGpsInfo(ByVal pUserName As String, ByVal pPassword As String) As Boolean

    ''' <summary>
    ''' Gets GPS info for one vehicle
    ''' </summary>
    <DispId(2)> Function GetGpsInfo(ByVal pUserName As String, ByVal pPassword As String, ByVal pVin As String) As Boolean

    <DispId(3)> ReadOnly Property Version() As String
    ''' <summary>
    ''' The Get methods return only a Boolean, so any further detail must come from read-only
    ''' properties such as this one.
    ''' </summary>
    <DispId(4)> ReadOnly Property Result() As Result

    <DispId(5)> ReadOnly Property VehicleLocations() As VehicleLocationCollection

End Interface
End Namespace
