Imports System.Globalization
Imports System.Windows.Forms

Partial Public Class MapsTests
    <Fact>
    Public Sub ShowJobBingMap_UnderACommaDecimalCulture_MapsTheRouteThroughItsStops()
        Dim smartFind = SmartFindOnDatabase()
        Dim messages As New List(Of String)
        Dim activated As Boolean = False
        Dim mapUrl As Uri = Nothing
        Dim userCulture = Threading.Thread.CurrentThread.CurrentCulture
        ' Only CurrentCulture is switched, and the Finally block restores it, so a failing map
        ' call does not leave later tests running in de-DE.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            WhileShown(Of Global.ObraVan.frmJobStaticBing)(
                Function() CInt(smartFind.ShowJobBingMap(AccessWindow(), 1, Adams)),
                Function(f)
                    If Not activated Then
                        activated = True
                        ' OnActivated is raised once through reflection, as in the other job map
                        ' test, so the form begins loading its route.
                        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                    End If
                    ' browserMap is a non-public property; its Url is the address the form sent
                    ' the browser to, and waiting ends once that path contains "/Routes/".
                    mapUrl = DirectCast(GetType(Global.ObraVan.frmJobStaticBing).GetProperty("browserMap", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f), WebBrowser).Url
                    Return mapUrl IsNot Nothing AndAlso mapUrl.AbsolutePath.Contains("/Routes/")
                End Function, messages)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = userCulture
        End Try

        ' Any dialog closed while waiting adds its text to messages, so an empty list means no
        ' error box came up.
        Assert.True(messages.Count = 0, String.Join(vbLf, messages))
        Assert.Contains("/Routes/", mapUrl.AbsolutePath)
        ' The route's picture is asked for through the depot, Adams and the depot, each waypoint as "latitude,longitude".
        Dim q = Web.HttpUtility.ParseQueryString(mapUrl.Query)
        ' Each waypoint is split on the comma and parsed with the invariant culture:
        ' "39.775,-89.64" gives {39.775, -89.64}, while a waypoint written in de-DE,
        ' "39,775,-89,64", would give four numbers and fail the equality.
        Dim point = Function(wp As String) wp.Split(","c).Select(Function(x) Double.Parse(x, CultureInfo.InvariantCulture)).ToArray()
        Assert.Equal({39.775, -89.64}, point(q("wp.1")))
        Assert.Equal({39.8017, -89.6437}, point(q("wp.2")))
        Assert.Equal({39.775, -89.64}, point(q("wp.3")))
    End Sub

    <Fact>
    Public Sub PushPinRoadMapUrlGet_UnderACommaDecimalCulture_WritesEachPinWithADecimalPoint()
        ' In de-DE these decimals would format as "39,775" and "-89,64", so the URL must format
        ' them with the invariant culture to match the expected pin.
        Dim pin As New Global.ObraVan.ObraVan.Utilities.GeoCoordinates With {.Latitude = 39.775D, .Longitude = -89.64D}
        Dim userCulture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Dim url As String
        Try
            url = Global.ObraVan.MyBing.PushPinRoadMapUrlGet(New List(Of Global.ObraVan.ObraVan.Utilities.GeoCoordinates) From {pin}, 400, 300)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = userCulture
        End Try

        ' The pp query value holds the one pin as "latitude,longitude".
        Assert.Equal("39.775,-89.64", Web.HttpUtility.ParseQueryString(New Uri(url).Query)("pp"))
    End Sub
End Class
