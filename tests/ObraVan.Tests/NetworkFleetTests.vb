Imports ObraVan.ObraVan.NetworkCar.Fleet

''' <summary>
''' NetworkFleet against the GPS service stand-in (stubs/GpsInfo, port 18481). The proxy calls the
''' address of its setting ObraVan_com_networkcar_www_GpsInfo; this machine's HTTP proxy setting
''' points at the stand-in.
''' </summary>
<Collection("HTTP proxy")>
Public Class NetworkFleetTests
    <Fact>
    Public Sub GetFleetGpsInfo_ReadsEveryVehicleOfTheAccount()
        Using New ProxySetting("http://127.0.0.1:18481")
            Run_GetFleetGpsInfo()
        End Using
    End Sub

    Private Sub Run_GetFleetGpsInfo()
        Using wc As New Net.WebClient
            wc.UploadString("http://127.0.0.1:18481/positions",
                "acme,pw,VIN001,Van 1,Bob,40.7128,-74.006,25,On,12345.6,12.5,2026-12-14T21:00:00Z" & vbLf &
                "acme,pw,VIN002,Van 2,Ann,40.7306,-73.9352,0,Off,8000,3,2026-12-14T20:30:05Z" & vbLf &
                "other,pw,VIN003,Truck,Joe,41,-75,10,On,1,1,2026-12-14T20:00:00Z")
        End Using
        Dim fleet As INetworkFleet = DirectCast(CreateObject("ObraVan.NetworkCar.Fleet.NetworkFleet"), INetworkFleet)

        Assert.True(fleet.GetFleetGpsInfo("acme", "pw"))
        Assert.Equal(2, fleet.VehicleLocations.Count)
        Dim van2 = fleet.VehicleLocations.Item(1)
        Assert.Equal("VIN002", van2.VIN)
        Assert.Equal(-73.9352, van2.Longitude)
        Assert.Equal(New Date(2026, 12, 14, 20, 30, 5, DateTimeKind.Utc), van2.TimeStampUTC)

        ' A refused call reports the service's error; the list holds that reply's locations only: none.
        Assert.False(fleet.GetGpsInfo("acme", "wrong", "VIN001"))
        Assert.Equal("Invalid user name or password.", fleet.Result.ErrorMessage.Trim())
        Assert.Equal(0, fleet.VehicleLocations.Count)
    End Sub
End Class
