Imports System.Runtime.InteropServices

Namespace ObraVan.NetworkCar.Fleet
''' <summary>
''' Interface for the vehicle location collection
''' </summary>
<Guid("A027B033-224E-4dcc-9D89-860D3D030543")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IVehicleLocationCollection

    ''' <summary>
    ''' Count uses DispId 2, the number Count has on the other collection interfaces.
    ''' </summary>
    <DispId(2)> ReadOnly Property Count() As Integer

End Interface

End Namespace
