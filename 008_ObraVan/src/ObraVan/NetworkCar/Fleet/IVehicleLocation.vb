' Defines the read-only COM view of one vehicle position report, the item type of the fleet GPS
' location collection.
Imports System.Runtime.InteropServices

Namespace ObraVan.NetworkCar.Fleet
''' <summary>
''' Interface for a vehicle location item
''' </summary>
<Guid("645A876C-70B6-4e5d-B788-26FF9E1C1FB8")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IVehicleLocation

    <DispId(1)> ReadOnly Property VehicleName() As String
    <DispId(2)> ReadOnly Property VehicleLabel() As String
    <DispId(3)> ReadOnly Property VIN() As String
    ''' <summary>
    ''' Both time stamps are Date values, and AgeMinutes is a Double, so it can hold fractions of a
    ''' minute.
    ''' </summary>
    <DispId(4)> ReadOnly Property TimeStampUTC() As Date
    <DispId(5)> ReadOnly Property TimeStampLocal() As Date
    <DispId(6)> ReadOnly Property AgeMinutes() As Double
    <DispId(7)> ReadOnly Property Latitude() As Double
    <DispId(8)> ReadOnly Property Longitude() As Double
    <DispId(9)> ReadOnly Property MilesTraveled() As Double
    <DispId(10)> ReadOnly Property Ignition() As String
    ''' <summary>
    ''' Speed is a Double with no units of its own, and SpeedUnits and SpeedType are separate string
    ''' properties read alongside it.
    ''' </summary>
    <DispId(11)> ReadOnly Property Speed() As Double
    <DispId(12)> ReadOnly Property SpeedUnits() As String
    <DispId(13)> ReadOnly Property SpeedType() As String
    <DispId(14)> ReadOnly Property Odometer() As Double


End Interface

End Namespace
