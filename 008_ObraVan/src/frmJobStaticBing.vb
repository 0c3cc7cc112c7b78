' Shows a road map and a numbered list of turn-by-turn directions for a route from a start point,
' through one customer's location, to an end point. The first activation enables Timer1, and its
' tick runs InitializeForm once. InitializeForm opens the database, blanks both browsers, builds
' the three-waypoint route in InitializeRoutes, and then draws it through ShowDefault. The
' `initialized` field is set only when the route was built, so a failed build leaves both browsers
' blank. Every error goes through ShowError.
Option Strict On
Option Explicit On
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, name:="FullTrust"), System.Runtime.InteropServices.ComVisible(True)>
Public Class frmJobStaticBing
    Private mInfo As ObraVan.ObraVanInfo = Nothing
    Private db As MiroRia.Data.Database = Nothing
    Private accessHWnd As Integer = 0
    Private userId As Integer = 0
    Private customerId As Guid = Guid.Empty
    Private initialized As Boolean = False
    Private BingRouteOriginal As BingRoute = Nothing

    Private Sub ShowDefault()
        Try
            ' Nothing is drawn if InitializeRoutes failed before setting the flag.
            If Not initialized Then Exit Sub
            Me.Cursor = Cursors.WaitCursor
            ProduceResults(BingRouteOriginal)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ProduceResults(ByVal br As BingRoute)
        If br.GetResults(Nothing) Then
            ' The requested image is the browser's size reduced by fixed margins, so it fits
            ' inside the control.
            Dim url As String = br.RouteRoadMapUrlGet(browserMap.Width - 37, browserMap.Height - 30)
            If Not String.IsNullOrWhiteSpace(url) Then
                browserMap.Navigate(url)
                If br.ItineraryInstructions.Count > 0 Then
                    ' The capacity is a rough estimate of 50 characters per step, so 4 steps
                    ' reserve 200.
                    Dim ss As New System.Text.StringBuilder(br.ItineraryInstructions.Count * 50)
                    ss.Append("<HTML><BODY><ol>")
                    For Each s As String In br.ItineraryInstructions
                        ss.AppendFormat("<li>{0}</li>", s)
                        ' A spacer after each step that starts with "Arrive" separates the legs of
                        ' the route in the list.
                        If s.StartsWith("Arrive", StringComparison.OrdinalIgnoreCase) Then
                            ss.Append("<br>&nbsp")
                        End If
                    Next
                    ' Drops the last 9 characters, the length of the "<br>&nbsp" spacer added
                    ' after an Arrive step.
                    ss.Remove(ss.Length - 9, 9)
                    ss.Append("</ol></BODY></HTML>")
                    ' A new document replaces any earlier directions instead of adding to them.
                    browserDirections.Document.OpenNew(False)
                    browserDirections.Document.Write(ss.ToString)
                End If
            End If
        End If
    End Sub

    Private Sub InitializeRoutes()
        Try
            Dim sel As StartEndLocations = StartEndLocations.Factory(db, userId, Nothing)
            'Original route
            BingRouteOriginal = New BingRoute("mi", Nothing)
            ' The waypoints are added in route order: start, customer, end.
            BingRouteOriginal.AddWayPoint(sel.geoStart)
            Dim cust As ObraVan.DataClasses.Customer = Nothing
            Dim geo As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(customerId, cust, False, Nothing)
            ' The address text is built before the Nothing check so it can appear in the error
            ' message.
            Dim bingCustAddress As BingCustomerAddress = New BingCustomerAddress(cust.ServiceAddress)
            If geo Is Nothing Then
                ' The exception is caught below, so `initialized` stays False and ShowDefault
                ' draws nothing.
                Throw New SSException(String.Format("Job Map: Bing is unable to map this address with good confidence.{0}Name: {1}, {2}", vbCrLf, cust.List.Item("CName").ToString, bingCustAddress.FullAddressString))
            End If
            BingRouteOriginal.AddWayPoint(geo)
            BingRouteOriginal.AddWayPoint(sel.geoEnd)
            initialized = True
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub MyBase_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            ' This Static local is separate from the class field with the same name, and it only
            ' stops the timer being re-enabled on later activations.
            Static initialized As Boolean = False
            If Not initialized Then
                initialized = True
                ' Pending messages are processed first so the form can paint before the slower
                ' setup runs on the timer tick.
                Application.DoEvents()
                Threading.Thread.Sleep(0)
                Timer1.Enabled = True
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ' The timer is disabled before the work starts so the setup runs only once.
        Timer1.Enabled = False
        InitializeForm()
    End Sub

    Private Sub InitializeForm()
        Try
            Application.DoEvents() : Threading.Thread.Sleep(0)
            Me.Icon = My.MyExtensions.ApplicationIcon
            db = My.MyExtensions.Get_Database()
            browserDirections.Url = New Uri("about:blank")
            browserMap.Url = New Uri("about:blank")
            Application.DoEvents() : Threading.Thread.Sleep(0)
            browserMap.AllowWebBrowserDrop = False
            browserDirections.AllowWebBrowserDrop = False
            InitializeRoutes()
            ShowDefault()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

#Region "Initialization"

    Public Sub New(ByVal pAccessHWnd As Integer, ByVal userId As Integer, pCustomerGuid As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        accessHWnd = pAccessHWnd
        ' A negative id is clamped to zero, so -5 becomes 0.
        Me.userId = CInt(IIf(userId < 0, 0, userId))
        ' A malformed GUID string throws here, during construction.
        customerId = New Guid(pCustomerGuid)
    End Sub

    ''' <summary>
    ''' This overload leaves customerId as Guid.Empty and userId as 0, and sends errors to `info`
    ''' instead of a message box.
    ''' </summary>
    Public Sub New(ByVal info As ObraVan.ObraVanInfo)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        mInfo = info
    End Sub

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Errors go to the ObraVanInfo caller when one was given, otherwise to a message box.
    ''' </summary>
    Private Sub ShowError(ByVal ex As Exception)
        If mInfo IsNot Nothing Then
            mInfo.RaiseObraVanInfoError(ex.ToString)
        Else
            My.MyExtensions.MsgBox(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnClose.MouseEnter
        DirectCast(sender, Button).BackgroundImage = My.Resources.Highlight
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnClose.MouseLeave
        DirectCast(sender, Button).BackgroundImage = Nothing
    End Sub

    Private Sub frmBingMap_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            ' Any exception from disposing the database is swallowed during teardown.
            If db IsNot Nothing Then db.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Both browser controls are released as soon as the form closes, before the form itself is
    ''' disposed.
    ''' </summary>
    Private Sub MyBase_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        'clean up
        If browserMap IsNot Nothing Then browserMap.Dispose()
        If browserDirections IsNot Nothing Then browserDirections.Dispose()
    End Sub

#End Region

End Class
