' Calls the GPS web service through its proxy, loads the XML reply and checks that the root
' element is "vehicle" and that its action attribute is the expected reply, comparing both without
' regard to case. Any other reply makes the call throw NetworkCarException. A matching reply
' updates the instance's Result, Version and location list. Each Get method returns the stored
' Result's OK, or False when no Result has ever been read. The locations are exposed through
' VehicleLocationCollection as VehicleLocation objects, which read their fields through
' XmlClassBase.
Imports System.Runtime.InteropServices

Namespace ObraVan.NetworkCar.Fleet

#Region "Implementation Class"

    ''' <summary>
    ''' ClassInterfaceType.None means COM clients see the class only through its implemented
    ''' interfaces, and the ProgId lets late-bound clients create it by name.
    ''' </summary>
    <Guid("685D999A-323C-443b-85C5-454706317BB2")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("ObraVan.NetworkCar.Fleet.NetworkFleet")> _
    Public Class NetworkFleet
        Implements INetworkFleet

#Region "Private Members"

        ''' <summary>
        ''' Result and Version live on the instance and carry over from one call to the next; the
        ''' location list holds only the latest reply's locations.
        ''' </summary>
        Private m_GpsInfo As com.networkcar.www.GpsInfo
        ''' <summary>
        ''' Stays Nothing until a reply contains a Result element; a later reply without one leaves
        ''' the earlier Result in place, and the Get methods then return that earlier OK.
        ''' </summary>
        Private m_Result As Result = Nothing
        ''' <summary>
        ''' Stays "0.0" until a reply supplies a Version element, whose InnerXml then replaces it.
        ''' </summary>
        Private m_Version As String = "0.0"
        ''' <summary>
        ''' Locations from the latest reply of the expected type; each such call clears the list first.
        ''' </summary>
        Private m_VehicleLocations As VehicleLocationCollection = New VehicleLocationCollection()

#End Region 'Private Members

        ''' <summary>
        ''' Each instance makes one proxy, and both Get methods reuse it.
        ''' </summary>
        Public Sub New()
            m_GpsInfo = New com.networkcar.www.GpsInfo
        End Sub

        ''' <summary>
        ''' Malformed reply text makes LoadXml throw before any state changes; the result is False
        ''' only when no Result was ever stored, otherwise that Result's OK.
        ''' </summary>
        Public Function GetFleetGpsInfo(ByVal pUserName As String, ByVal pPassword As String) As Boolean Implements INetworkFleet.GetFleetGpsInfo
            Dim vReplyXml = m_GpsInfo.getFleetGpsInfo(pUserName, pPassword)

            Dim vXmlDocument As New System.Xml.XmlDocument
            vXmlDocument.LoadXml(vReplyXml)
            Dim vRootElement = vXmlDocument.DocumentElement
            Dim vType = vRootElement.Name
            Dim vAction = String.Empty
            ' Only an attribute named exactly "action" counts; its value, like the root name, is
            ' compared case-insensitively, so "Vehicle" with "FLEETGPSFIXREPLY" passes.
            For Each vAttribute As System.Xml.XmlAttribute In vRootElement.Attributes
                If vAttribute.Name = "action" Then
                    vAction = vAttribute.Value
                End If
            Next

            If vType.ToLower = "vehicle" _
            AndAlso vAction.ToLower = "fleetgpsfixreply" Then
                ' Cleared only after the reply type is confirmed, so a wrong-type or unparseable
                ' reply leaves the previous locations in place.
                m_VehicleLocations.Clear()
                For Each vXmlNode As System.Xml.XmlNode In vRootElement.ChildNodes
                    ' Child names match case-sensitively and unknown children are skipped; order
                    ' among children doesn't matter because each case updates its own state.
                    Select Case vXmlNode.Name
                        Case "Result"
                            m_Result = New Result(vXmlNode)

                        Case "VehicleLocationList"
                            For Each vVehicleLocationNode As System.Xml.XmlNode In vXmlNode.ChildNodes
                                ' Each child of the list becomes one location, whatever its
                                ' element name.
                                m_VehicleLocations.Add(New VehicleLocation(vVehicleLocationNode))
                            Next

                        Case "Version"
                            m_Version = vXmlNode.InnerXml

                    End Select
                Next
            Else
                Throw New NetworkCarException("The wrong type of XML document was returned.  Expected ""Vehicle.FleetGpsFixReply"" but received """ & vType & "." & vAction & """.")
            End If

            If m_Result Is Nothing Then
                Return False
            Else
                Return m_Result.OK
            End If
        End Function

        ''' <summary>
        ''' Follows the same flow as GetFleetGpsInfo for a single vehicle, except that the reply
        ''' root itself carries the location fields.
        ''' </summary>
        Public Function GetGpsInfo(ByVal pUserName As String, ByVal pPassword As String, ByVal pVin As String) As Boolean Implements INetworkFleet.GetGpsInfo
            Dim vReplyXml = m_GpsInfo.getGpsInfo(pUserName, pPassword, pVin)

            Dim vXmlDocument As New System.Xml.XmlDocument
            vXmlDocument.LoadXml(vReplyXml)
            Dim vRootElement = vXmlDocument.DocumentElement
            Dim vType = vRootElement.Name
            Dim vAction = String.Empty
            For Each vAttribute As System.Xml.XmlAttribute In vRootElement.Attributes
                If vAttribute.Name = "action" Then
                    vAction = vAttribute.Value
                End If
            Next

            If vType.ToLower = "vehicle" _
            AndAlso vAction.ToLower = "gpsfixreply" Then
                ' After this call the list holds at most one entry, and it stays empty when the
                ' Result reports errors.
                m_VehicleLocations.Clear()
                For Each vXmlNode As System.Xml.XmlNode In vRootElement.ChildNodes
                    Select Case vXmlNode.Name
                        Case "Result"
                            m_Result = New Result(vXmlNode)

                        Case "Version"
                            m_Version = vXmlNode.InnerXml

                    End Select
                Next

                ' Checked after the loop so Result may appear anywhere among the children; the
                ' whole root is passed, so Result and Version also become fields next to the
                ' location fields.
                If m_Result IsNot Nothing AndAlso m_Result.OK Then
                    m_VehicleLocations.Add(New VehicleLocation(vRootElement))
                End If
            Else
                Throw New NetworkCarException("The wrong type of XML document was returned.  Expected ""Vehicle.GpsFixReply"" but received """ & vType & "." & vAction & """.")
            End If

            If m_Result Is Nothing Then
                Return False
            Else
                Return m_Result.OK
            End If
        End Function

        Public ReadOnly Property Version() As String Implements INetworkFleet.Version
            Get
                Return m_Version
            End Get
        End Property

        Public ReadOnly Property Result() As Result Implements INetworkFleet.Result
            Get
                Return m_Result
            End Get
        End Property

        ''' <summary>
        ''' Private, so callers reach the list only through INetworkFleet.VehicleLocations.
        ''' </summary>
        Private ReadOnly Property VehicleLocations() As VehicleLocationCollection Implements INetworkFleet.VehicleLocations
            Get
                Return m_VehicleLocations
            End Get
        End Property

    End Class

#End Region 'Implementation Class

#Region "Collections"

    ''' <summary>
    ''' The constructor and Add are Friend, so only this assembly creates and fills the collection,
    ''' while Item and Count serve readers.
    ''' </summary>
    <Guid("719348E3-499D-4549-9431-3478904AF7F7")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("ObraVan.NetworkCar.Fleet.VehicleLocationCollection")> _
    Public Class VehicleLocationCollection
        Inherits CollectionBase
        Implements IVehicleLocationCollection

        Friend Sub New()

        End Sub

        Friend Sub Add(ByVal pVehicleLocation As VehicleLocation)
            List.Add(pVehicleLocation)
        End Sub

        Public ReadOnly Property Item(ByVal pIndex As Integer) As VehicleLocation
            Get
                ' Indexes are zero-based; one outside 0 to Count-1 throws
                ' ArgumentOutOfRangeException.
                Return CType(List.Item(pIndex), VehicleLocation)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements IVehicleLocationCollection.Count
            Get
                Return List.Count
            End Get
        End Property

    End Class

#End Region 'Collections

#Region "Classes"

    ''' <summary>
    ''' Each property reads one child element of the constructor's node; a missing element yields an
    ''' empty string or zero through XmlClassBase.
    ''' </summary>
    <Guid("D0C58A51-D333-47cb-B5E1-3C7E063CFAE1")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ProgId("ObraVan.NetworkCar.Fleet.VehicleLocation")> _
    Public Class VehicleLocation
        Inherits XmlClassBase
        Implements IVehicleLocation

        Friend Sub New(ByVal pXmlNode As System.Xml.XmlNode)
            MyBase.New(pXmlNode)
        End Sub

        Public ReadOnly Property VehicleName() As String Implements IVehicleLocation.VehicleName
            Get
                Return Me("VehicleName")
            End Get
        End Property

        Public ReadOnly Property VehicleLabel() As String Implements IVehicleLocation.VehicleLabel
            Get
                Return Me("VehicleLabel")
            End Get
        End Property

        Public ReadOnly Property VIN() As String Implements IVehicleLocation.VIN
            Get
                Return Me("VIN")
            End Get
        End Property

        Public ReadOnly Property TimeStampUTC() As Date Implements IVehicleLocation.TimeStampUTC
            Get
                ' Built from six integer elements; a missing one reads as 0, and a Year, Month or
                ' Day of 0 makes the Date constructor throw ArgumentOutOfRangeException.
                Return New Date(Me.ItemAsInteger("Year"), Me.ItemAsInteger("Month"), Me.ItemAsInteger("Day"), Me.ItemAsInteger("Hour"), Me.ItemAsInteger("Minute"), Me.ItemAsInteger("Second"), DateTimeKind.Utc)
            End Get
        End Property

        Public ReadOnly Property TimeStampLocal() As Date Implements IVehicleLocation.TimeStampLocal
            Get
                ' Converts with the running machine's time zone, so results differ between
                ' machines in different zones.
                Return Me.TimeStampUTC.ToLocalTime()
            End Get
        End Property

        Public ReadOnly Property AgeMinutes() As Double Implements IVehicleLocation.AgeMinutes
            Get
                ' The text is parsed to Decimal by CDec and then widened to Double; text that CDec
                ' can't parse throws InvalidCastException.
                Return CType(Me.ItemAsDecimal("AgeMinutes"), Double)
            End Get
        End Property

        Public ReadOnly Property Latitude() As Double Implements IVehicleLocation.Latitude
            Get
                Return CType(Me.ItemAsDecimal("Latitude"), Double)
            End Get
        End Property

        Public ReadOnly Property Longitude() As Double Implements IVehicleLocation.Longitude
            Get
                Return CType(Me.ItemAsDecimal("Longitude"), Double)
            End Get
        End Property

        Public ReadOnly Property MilesTraveled() As Double Implements IVehicleLocation.MilesTraveled
            Get
                Return CType(Me.ItemAsDecimal("MilesTraveled"), Double)
            End Get
        End Property

        Public ReadOnly Property Ignition() As String Implements IVehicleLocation.Ignition
            Get
                Return Me("Ignition")
            End Get
        End Property

        Public ReadOnly Property Speed() As Double Implements IVehicleLocation.Speed
            Get
                Return CType(Me.ItemAsDecimal("Speed"), Double)
            End Get
        End Property

        Public ReadOnly Property SpeedUnits() As String Implements IVehicleLocation.SpeedUnits
            Get
                Return Me("SpeedUnits")
            End Get
        End Property

        Public ReadOnly Property SpeedType() As String Implements IVehicleLocation.SpeedType
            Get
                Return Me("SpeedType")
            End Get
        End Property

        Public ReadOnly Property Odometer() As Double Implements IVehicleLocation.Odometer
            Get
                Return CType(Me.ItemAsDecimal("Odometer"), Double)
            End Get
        End Property

    End Class

#End Region 'Classes

End Namespace
