' Hosts a route map in an embedded browser page next to an editable list of stops, and passes data
' between .NET and the page's script in both directions. ShowData builds CurrentStops for the mode
' named by ControlName (start location, geocoded customers, end location), fills the list and
' sends the stops to the page; if the page is not loaded yet, its content is written first and the
' page's LoadTestResponse callback finishes the drawing. List edits change StopsList and
' CurrentStops at the same index together and set the refresh button blinking until the map is
' redrawn. In multi-technician mode each route/date row in TechDateList carries its own UserDate
' stops, and the map either updates the selected route or redraws all of them. Page callbacks such
' as ReceiveMsg and DirectionsUpdated set the flags that decide when the main panel and the
' browser are shown.
Imports CefSharp
Imports CefSharp.WinForms
Imports Newtonsoft.Json
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports MiroRia
Imports SSEncrypt
Imports ObraVan.EncryptionTools
Imports ObraVan.LinqHelper
Imports ObraVan.MyBing
Imports ObraVan.MySmart
Imports ObraVan.ObraVan.Utilities
Imports ObraVan.ObraVan.DataClasses

<ComVisibleAttribute(True)> _
<PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
Partial Public Class BingAjaxControl
    Inherits BingAjaxBaseControl

    ''' <summary>
    ''' Restarted on every StopsList selection change, so the Up/Down/Delete buttons are
    ''' re-evaluated only once selection has settled for 20 ms rather than on each intermediate
    ''' change.
    ''' </summary>
    Private WithEvents stopsListTimer As Timer = New Timer With {.Interval = 20}
    ''' <summary>
    ''' Runs only while the map is out of date after a list edit; each 500 ms tick toggles the
    ''' refresh button's highlight so it blinks until ShowStopsOnMap stops the timer.
    ''' </summary>
    Private WithEvents showStopsOnMapTimer As Timer = New Timer With {.Interval = 500}

    ''' <summary>
    ''' Holds the generated page; Nothing means the page has not been written yet, so ShowStopsOnMap
    ''' writes it before any stops can be drawn.
    ''' </summary>
    Private BRPage As BingRoutePage = Nothing

    ''' <summary>
    ''' Start of the current three-minute error window and the number of script errors counted in
    ''' it, both used only by ShouldReloadAfterJSError.
    ''' </summary>
    Private JSErrorsStarted As Date = Nothing, JSErrorCount As Integer = 0
    ''' <summary>
    ''' Visibility flags set by the page callbacks; each Display method checks its own flag first so
    ''' it shows its panel at most once.
    ''' </summary>
    Private IsMainDisplayed As Boolean = False, IsBrowserDisplayed As Boolean = False, IsMsgReceived As Boolean = False, IsDirectionsUpdated As Boolean = False
    Private AdvRouting As AdvancedRouting = Nothing
    Private RealRoad As RSRealRoad = Nothing
    ''' <summary>
    ''' Set from the setup table in PlotAdvancedRoutingStops; chooses "km" rather than "mi" as the
    ''' distance unit of every BingRoute request.
    ''' </summary>
    Private ThisIsCanada As Boolean = False
    ''' <summary>
    ''' The stop list behind StopsList and the map, kept in the same order as StopsList rows: start
    ''' location first, end location last.
    ''' </summary>
    Friend CurrentStops As BingControlDataCodeList = Nothing
    ''' <summary>
    ''' The optimizer's output order, kept so CompleteData can tell whether the user changed the
    ''' order after optimizing.
    ''' </summary>
    Private OptimizedCodes As BingControlDataCodeList = Nothing
    ''' <summary>
    ''' Source list copied into CurrentStops each time ShowData runs in "Smart Find" mode.
    ''' </summary>
    Friend OriginalStops As BingControlDataCodeList = Nothing
    ''' <summary>
    ''' Route path points computed in .NET for single-route maps with many stops and sent to the
    ''' page with the stops.
    ''' </summary>
    Private RoutePath As List(Of GeoCoordinates) = Nothing
    Friend MultiTech As MultiTechData
    Friend IsMultiTech As Boolean
    ''' <summary>
    ''' True while the tech list is first filled, so the selection change raised by DisplayTechList
    ''' is ignored instead of reloading data.
    ''' </summary>
    Private InitializingTechList As Boolean
    Private TechListFilled As Boolean
    Friend MultiTechMapLoad As MultiTechMapLoadOption
    ''' <summary>
    ''' First data error found by the current ShowData run; it is shown after the map is drawn
    ''' rather than stopping the load.
    ''' </summary>
    Private ExToBeReported As SSException = Nothing
    ''' <summary>
    ''' Set after the first "can't find directions" script error triggers an automatic refresh; it
    ''' changes how stop names are encoded for the page and is cleared once directions update
    ''' successfully.
    ''' </summary>
    Private DirectionsRetried As Boolean

    ''' <summary>
    ''' Called by the page script once it has loaded; the flag arrives as text, and any value that
    ''' is not a valid Boolean counts as not loaded.
    ''' </summary>
    Public Overrides Sub LoadTestResponse(isLoaded As String)
        Dim L As Boolean = False, tmpB As Boolean = False
        If Boolean.TryParse(isLoaded, tmpB) Then
            L = tmpB
        End If

        SRControl.LoadTestResponse(L)
        If L Then
            ' Message type 1 only re-checks whether the browser can be shown; it does not mark the
            ' main message as received, which only type 0 does.
            ReceiveMsg(1)
            ' The stops could not be drawn while the page was loading, so they are sent now that
            ' the script is ready.
            FinishShowStopsOnMap()
        End If
    End Sub
    Public Sub ShowJSMsg(method As String, msg As String)

    End Sub

    Public Sub LogJSMsg(msg As String)
        EventLog.LogApplicationEvent(msg)
    End Sub

    ''' <summary>
    ''' Called by the page script when it reports an error; the method name and message come from
    ''' the script.
    ''' </summary>
    Public Sub ShowJSError(method As String, msg As String)
        ' The first failure to find directions is retried once through a map refresh with
        ' DirectionsRetried set; any later error, or a repeat of this one, is shown to the user.
        If Not DirectionsRetried AndAlso msg.Contains("We can't find directions between one or more waypoints. Check your waypoints and route options and try again") Then
            DirectionsRetried = True
            btnRefreshMap_Click(Me, New EventArgs)
        Else
            ShowError(New Exception(String.Format("javascript: {0}: {1}", method, msg)))
        End If
    End Sub
    ''' <summary>
    ''' Allows at most three reloads within a three-minute window. Trace: the first error after a
    ''' long gap opens a window with count 1 and returns True; the second and third errors raise the
    ''' count to 2 and 3 and return True; the fourth within three minutes finds 3 &gt; 2 and returns
    ''' False.
    ''' </summary>
    Private Function ShouldReloadAfterJSError() As Boolean
        If (Date.Now - JSErrorsStarted).TotalMinutes <= 3 Then
            If JSErrorCount > 2 Then
                Return False
            Else
                JSErrorCount += 1
            End If
        Else
            JSErrorsStarted = Date.Now
            JSErrorCount = 1
        End If
        Return True
    End Function

    ''' <summary>
    ''' Converts a route path into a JSON array of {lat, lon} objects for the page; returns Nothing
    ''' for a null or empty path so callers leave the optional path argument out.
    ''' </summary>
    Private Function JScriptRoutePathCoordinatesStr(pRoutePath As List(Of GeoCoordinates)) As String

        If pRoutePath Is Nothing OrElse pRoutePath.Count = 0 Then
            Return Nothing
        End If

        Return JsonConvert.SerializeObject((From c As GeoCoordinates In pRoutePath
                                            Select New With {.lat = c.Latitude, .lon = c.Longitude}).ToList)

    End Function

    ''' <summary>
    ''' Serializes stops as a JSON array using the short keys the page expects; missing address
    ''' parts become empty strings, and a null list gives an empty array rather than Nothing.
    ''' </summary>
    Private Function JScriptGCodesStr(pCurrentStops As BingControlDataCodeList) As String
        If pCurrentStops Is Nothing Then
            Return "[]"
        End If

        ' The name passes through BingMapSafeStr with DirectionsRetried, so a retry after a
        ' directions error sends names encoded differently from the first attempt.
        Return JsonConvert.SerializeObject((From g As BingControlDataCode In pCurrentStops
                                            Select New With {.lat = g.GCord.Latitude, .lon = g.GCord.Longitude, .nm = g.CName.BingMapSafeStr(DirectionsRetried), .ad = If(g.BCAddress?.AddressLine, ""), .ct = If(g.BCAddress?.City, ""), .st = If(g.BCAddress?.State, ""), .zp = If(g.BCAddress?.PostalCode, ""), .co = If(g.BCAddress?.BingCountry, "")}).ToList)
    End Function

    ''' <summary>
    ''' Called by the page script to hand over its map session key, which every later geocoding and
    ''' routing request in this control uses.
    ''' </summary>
    Public Sub JSSetSessionKey(key As String)
        SRControl.SessionKey = key
    End Sub

    Public Sub InitShowingDirections()
        ' The script receives an empty string for "Advanced Routing" and "Smart Find" and "1" for
        ' every other mode.
        Dim script = New Object() {IIf(ControlName = "Advanced Routing" OrElse ControlName = "Smart Find", String.Empty, "1")}
        SRControl.Browser.Document.InvokeScript("initShowingDirections", script)
    End Sub

    ''' <summary>
    ''' Called by the page script after it has tried to compute directions; unparsable text counts
    ''' as not updated.
    ''' </summary>
    Public Sub DirectionsUpdated(isUpdated As String)
        IsDirectionsUpdated = False
        Dim B As Boolean = False
        If Boolean.TryParse(isUpdated, B) Then
            IsDirectionsUpdated = B
        End If
        If IsDirectionsUpdated Then
            ' A successful update clears the retry flag, so a later directions error can again be
            ' retried once.
            DirectionsRetried = False
            DisplayBrowser()
        End If
    End Sub

    ''' <summary>
    ''' Shows the browser once, either when the main message has arrived and the page script is not
    ''' loaded, or when the script is loaded and directions have also been updated.
    ''' </summary>
    Private Sub DisplayBrowser()
        If IsBrowserDisplayed Then
            Exit Sub
        End If
        If IsMsgReceived AndAlso (Not SRControl.JSIsLoaded) Then
            SRControl.Visible = True
            IsBrowserDisplayed = True
        ElseIf IsDirectionsUpdated AndAlso IsMsgReceived AndAlso SRControl.JSIsLoaded Then
            SRControl.Visible = True
            IsBrowserDisplayed = True
        End If
    End Sub

    ''' <summary>
    ''' Entry point for page messages: type 0 means the main message has arrived, while every type
    ''' re-checks whether the browser can now be shown.
    ''' </summary>
    Public Overrides Sub ReceiveMsg(msgType As Integer)
        If msgType = 0 Then
            IsMsgReceived = True
            DisplayMain()
        End If
        DisplayBrowser()
    End Sub
    ''' <summary>
    ''' Shows the main splitter once, after the main message has arrived or when forced; ShowData
    ''' forces it when there is an error and no more than two stops to map.
    ''' </summary>
    Private Sub DisplayMain(Optional forceShow As Boolean = False)
        If IsMainDisplayed Then
            Exit Sub
        End If
        If IsMsgReceived OrElse forceShow Then
            Me.BackColor = Color.FromArgb(214, 223, 236)
            MainSplitter.Visible = True
            IsMainDisplayed = True
            EndCursorLayout()
            ' Pumps pending window messages so the panel paints before the caller continues with
            ' slower work.
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Opens the left panel that holds the route/date list at a fixed width of 125 pixels.
    ''' </summary>
    Private Sub DisplayTechList()

        ListSplitter.Panel1Collapsed = False
        ListSplitter.SplitterDistance = 125
        ListSplitter.SplitterWidth = 6
        ListSplitter.IsSplitterFixed = False

        ' Selecting the first row raises SelectedIndexChanged; InitializingTechList makes the
        ' handler skip that first event.
        TechDateList.Items(0).Selected = True

    End Sub

    ''' <summary>
    ''' Writes a fresh page into the browser; once the page has loaded it reports back through
    ''' LoadTestResponse.
    ''' </summary>
    Public Sub PreLoadPage()
        BRPage = New BingRoutePage
        SRControl.WritePageContent(BRPage.PageContent)
    End Sub

    Private Sub ShowStopsOnMap()
        ' Stops the stale-map blink and leaves the refresh button highlighted only if the mouse is
        ' currently over it.
        showStopsOnMapTimer.Stop()
        If btnRefreshMap.ClientRectangle.Contains(btnRefreshMap.PointToClient(MousePosition)) Then
            btnRefreshMap.BackgroundImage = My.Resources.Highlight
        Else
            btnRefreshMap.BackgroundImage = Nothing
        End If
        ' If the page or its script is not ready, the page is written again and LoadTestResponse
        ' draws the stops when it loads; otherwise the stops are drawn at once.
        If CurrentStops.Count >= 1 Then
            If BRPage Is Nothing OrElse (Not SRControl.JSIsLoaded) Then
                BRPage = New BingRoutePage
                SRControl.WritePageContent(BRPage.PageContent)
            Else
                FinishShowStopsOnMap()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the route color for a list index as JSON, with alpha scaled to 0..1 and rounded to
    ''' two places; for example A=128 gives 128/255 = 0.50196, sent as 0.5.
    ''' </summary>
    Private Function UserDateColor(idx As Integer) As String
        Dim clr As Color = ColorList.GetColor(idx)
        Return JsonConvert.SerializeObject(New With {.a = Math.Round(CSng(clr.A / 255), 2), .r = clr.R, .g = clr.G, .b = clr.B})
    End Function
    ''' <summary>
    ''' Draws multi-technician routes. Selected and HighlightSelected send only the selected route
    ''' through updateRoute; any other option except NoLoad redraws every route inside a
    ''' beginRoutes/pushRoute/finishRoutes sequence.
    ''' </summary>
    Private Sub FinishShowStopsOnMapEx()

        If MultiTechMapLoad <> MultiTechMapLoadOption.NoLoad Then
            Dim SelIndex As Integer = 0
            ' Index 0 is used when nothing is selected, so in the full redraw the first route is
            ' flagged as selected.
            If TechDateList.SelectedItems.Count > 0 Then SelIndex = TechDateList.SelectedItems(0).Index
            If MultiTechMapLoad = MultiTechMapLoadOption.Selected OrElse MultiTechMapLoad = MultiTechMapLoadOption.HighlightSelected Then
                If TechDateList.SelectedItems.Count = 1 Then
                    Dim UD As UserDate = TryCast(TechDateList.SelectedItems(0).Tag, UserDate)
                    If UD IsNot Nothing Then
                        'get routepath here and set in userdate for routing controls to see/save it
                        If Not UD.CurrentStops.DrivingResultsAreCurrent Then
                            UD.RoutePath = New List(Of GeoCoordinates)
                            Dim BR As New BingRoute(IIf(ThisIsCanada, "km", "mi"), "excludeItinerary,routePath")
                            BR.PopulateBingListDrivingResults(UD.CurrentStops, UD.RoutePath, SRControl.SessionKey)
                        End If

                        ' Arguments are index, color JSON and stops JSON; the route path is
                        ' appended as a fourth argument only when one exists.
                        Dim params As Object() = New Object() {SelIndex, UserDateColor(SelIndex), JScriptGCodesStr(UD.CurrentStops)}
                        Dim routePoints As String = JScriptRoutePathCoordinatesStr(UD.RoutePath)
                        If Not String.IsNullOrWhiteSpace(routePoints) Then
                            ReDim Preserve params(3)
                            params(3) = routePoints
                        End If
                        SRControl.Browser.Document.InvokeScript("updateRoute", params)
                    End If
                End If
            Else
                SRControl.Browser.Document.InvokeScript("beginRoutes")

                ' Routes are pushed in reverse of their ordered position; each one gets its key, a
                ' 1/0 selected flag, its color and its stops, plus the path when there is one.
                For Each kvp In MultiTech.OrderedUserDates.Reverse
                    'get routepath here and set in userdate for routing controls to see/save it
                    If Not kvp.Value.CurrentStops.DrivingResultsAreCurrent Then
                        kvp.Value.RoutePath = New List(Of GeoCoordinates)
                        Dim BR As New BingRoute(IIf(ThisIsCanada, "km", "mi"), "excludeItinerary,routePath")
                        BR.PopulateBingListDrivingResults(kvp.Value.CurrentStops, kvp.Value.RoutePath, SRControl.SessionKey)
                    End If

                    Dim isSelected As Integer = IIf(kvp.Key = SelIndex, 1, 0)
                    Dim params As Object() = New Object() {kvp.Key, isSelected, UserDateColor(kvp.Key), JScriptGCodesStr(kvp.Value.CurrentStops)}
                    Dim routePoints As String = JScriptRoutePathCoordinatesStr(kvp.Value.RoutePath)
                    If Not String.IsNullOrWhiteSpace(routePoints) Then
                        ReDim Preserve params(4)
                        params(4) = routePoints
                    End If
                    SRControl.Browser.Document.InvokeScript("pushRoute", params)
                Next

                SRControl.Browser.Document.InvokeScript("finishRoutes")
            End If

        End If
    End Sub
    ''' <summary>
    ''' Draws the current stops: multi-technician mode hands off to FinishShowStopsOnMapEx, while
    ''' single-route mode sends the stops through showStops.
    ''' </summary>
    Private Sub FinishShowStopsOnMap()
        If IsMultiTech Then
            FinishShowStopsOnMapEx()
        Else
            If CurrentStops IsNot Nothing Then
                Dim params As Object() = New Object() {JScriptGCodesStr(CurrentStops)}
                ' Above 25 stops the route path is computed here and sent as a second argument;
                ' with 25 or fewer only the stops are sent.
                If CurrentStops.Count > 25 Then
                    'get routepath here and set in userdate for routing controls to see/save it
                    If Not CurrentStops.DrivingResultsAreCurrent Then
                        RoutePath = New List(Of GeoCoordinates)
                        Dim BR As New BingRoute(IIf(ThisIsCanada, "km", "mi"), "excludeItinerary,routePath")
                        BR.PopulateBingListDrivingResults(CurrentStops, RoutePath, SRControl.SessionKey)
                    End If

                    Dim routePoints As String = JScriptRoutePathCoordinatesStr(RoutePath)
                    If Not String.IsNullOrWhiteSpace(routePoints) Then
                        ReDim Preserve params(1)
                        params(1) = routePoints
                    End If
                End If
                SRControl.Browser.Document.InvokeScript("showStops", params)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the route/date list with one row per UserDate: the text column shows the scheduled
    ''' date as day, month and day number followed by the initial, and a second subitem shows the
    ''' route color.
    ''' </summary>
    Private Sub FillTechList()
        Try
            TechDateList.BeginUpdate()
            TechDateList.Items.Clear()
            TechDateList.OwnerDraw = True

            For Each kvp In MultiTech.OrderedUserDates
                Dim lvi As New ListViewItem

                ' Needed so the color subitem's own BackColor is painted instead of the row style.
                lvi.UseItemStyleForSubItems = False
                Dim txt As String = String.Format(" {1} - {0}", kvp.Value.UInitial, kvp.Value.SchedDate.ToString("ddd MMM dd"))
                lvi.SubItems(0).Text = txt

                Dim sic As ListViewItem.ListViewSubItem = lvi.SubItems.Add("")
                sic.BackColor = ColorList.GetColor(kvp.Key)
                lvi.Tag = kvp.Value

                TechDateList.Items.Add(lvi)
            Next

            ' Moves the color column to the left edge; TechDateList_DrawSubItem depends on this
            ' layout when it draws the selection.
            TechDateList.Columns(1).DisplayIndex = 0
        Finally
            TechDateList.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Lists CurrentStops in order, labelling them with letters from 1 upward so the labels follow
    ''' stop order; start and end locations are included.
    ''' </summary>
    Private Sub FillStopsList()
        Try
            StopsList.BeginUpdate()
            StopsList.Items.Clear()
            Dim stopIdx As Integer = 0

            For Each d In CurrentStops
                stopIdx += 1
                Dim lvi As New ListViewItem
                lvi.SubItems(0).Text = MySmart.IntToLetters(stopIdx)
                lvi.SubItems.Add(d.CName)

                StopsList.Items.Add(lvi)
            Next
        Finally
            StopsList.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Re-checks the selection buttons, then enables Optimize only for more than two distinct
    ''' locations and Reverse for more than one stop.
    ''' </summary>
    Private Sub SetButtonsEnabled()
        stopsListTimer_Tick(Me, New EventArgs)

        btnOptimize.Enabled = UniqueGeoCodeCount() > 2
        btnReverse.Enabled = CurrentStops.Count > 1

    End Sub

    ''' <summary>
    ''' Sends the stops to the RealRoad optimizer and replaces CurrentStops with its output order.
    ''' Each stop gets a location name used as a dictionary key to map results back, so duplicate
    ''' names would make Dictionary.Add throw.
    ''' </summary>
    Private Sub OptimizeRoute()
        Dim bacStops As New Dictionary(Of String, BingControlDataCode)
        RealRoad = New RSRealRoad
        For d As Integer = 0 To CurrentStops.Count - 1
            Dim locationName As String
            ' "Advanced Routing" keys stops by customer id; other modes use positional names such
            ' as Loc0, Loc1, Loc2.
            If ControlName = "Advanced Routing" Then
                locationName = CurrentStops(d).CustId.ToString
            Else
                locationName = String.Format("Loc{0}", d)
            End If
            RealRoad.InputLocations.Add(New RSRealRoadStopOpt.Location() With {.Latitude = CStr(CurrentStops(d).GCord.Latitude), .Longitude = CStr(CurrentStops(d).GCord.Longitude), .LocationName = locationName, .VisitDurationInMinutes = CurrentStops(d).JobDurationMinutes})
            bacStops.Add(locationName, CurrentStops(d))
        Next

        RealRoad.BacStops = bacStops
        ' Passes True to the optimizer only in "Advanced Routing" mode.
        RealRoad.Optimize(IIf(ControlName = "Advanced Routing", True, False))

        ' Kept after optimizing so CompleteData can compare it with the list the user ends up
        ' with.
        OptimizedCodes = New BingControlDataCodeList

        For Each loc As RSRealRoadStopOpt.Location In RealRoad.OutputLocations
            OptimizedCodes.Add(bacStops(loc.LocationName))
        Next
        ' The list is changed in place rather than replaced, so anything else holding this same
        ' list object sees the new order.
        CurrentStops.Clear()
        CurrentStops.AddRange(OptimizedCodes)
        CurrentStops.IsOptimized = True
    End Sub

    ''' <summary>
    ''' Builds the stops for the current mode, fills the list, shows the panels and map, and reports
    ''' the first data error last. The cursor layout started here is always ended by the Finally
    ''' block, even on the early exit in "Advanced Routing".
    ''' </summary>
    Public Overrides Sub ShowData(Optional StopsOption As CurrentStopsOption = CurrentStopsOption.Ignore)
        ExToBeReported = Nothing
        Dim Ex As SSException = Nothing
        Try
            BeginCursorLayout()

            If ControlName <> "Smart Find" Then
                ' Static local, so the page preload and the wait below run only on the first
                ' ShowData call for this control, and never in "Smart Find" mode.
                Static TESTING As Boolean = False
                If Not TESTING Then
                    TESTING = True
                    PreLoadPage()
                    Dim dtStart As Date = Now()
                    ' Waits up to 15 seconds while pumping messages, and stops as soon as the page
                    ' reports loaded or a session key arrives, since the later geocoding calls
                    ' pass the session key.
                    While (Now() - dtStart).TotalMilliseconds < 15000 AndAlso
                        Not SRControl.JSIsLoaded AndAlso
                        String.IsNullOrWhiteSpace(SRControl.SessionKey)
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(0)
                        System.Threading.Thread.Sleep(250)
                    End While
                End If
            End If

            Select Case ControlName
                Case "Office Work Orders"
                    ClearRouteData()
                    ExToBeReported = InitializeWorkOrderRoute()

                Case "Customer Map"
                    ClearRouteData()
                    ExToBeReported = InitializeCustomerMapRoute()

                Case "Route Map"
                    ClearRouteData()
                    ' Single-route map in non-multi mode: CurrentStopsController repopulates from
                    ' CustomerIds and UserId, and the stops panel starts collapsed.
                    ExToBeReported = CurrentStopsController(CurrentStopsOption.Ignore)
                    CollapseStops(True)

                Case "Smart Find"
                    StopsList.Items.Clear()
                    If CurrentStops Is Nothing Then CurrentStops = New BingControlDataCodeList
                    CurrentStops.Clear()
                    ' "Smart Find" starts from a copy of OriginalStops, so earlier edits are
                    ' discarded on each ShowData.
                    CurrentStops.AddRange(OriginalStops)

                Case "Advanced Routing"
                    ClearRouteData()
                    ExToBeReported = PlotAdvancedRoutingStops()

                    ' Optimization runs straight away; if it fails, btnOptimize_Click appends its
                    ' error to ExToBeReported instead of showing it, so the single message below
                    ' covers both.
                    btnOptimize_Click(Me, New EventArgs)

                    If ExToBeReported IsNot Nothing Then
                        ExToBeReported.Message.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    ' This mode skips the shared list filling and map display below, because
                    ' btnOptimize_Click has already done them.
                    Exit Sub

                Case "Route MapEx"
                    ' Only the first call loads stops for every route/date; later calls reuse what
                    ' was stored in each UserDate.
                    If Not TechListFilled Then
                        InitializingTechList = True
                        For Each ud In MultiTech.OrderedUserDates.Values
                            Ex = PopulateCurrentStops(ud.CurrentStops, New List(Of Guid)(ud.CustomerIds), ud.UserId)
                            ' Only the first error across all routes is kept for reporting.
                            If Ex IsNot Nothing AndAlso ExToBeReported Is Nothing Then
                                ExToBeReported = Ex
                            End If
                        Next

                        FillTechList()
                        DisplayTechList()
                        TechListFilled = True
                    End If

                    StopsList.Items.Clear()
                    ' StopsOption decides whether the selected route is reloaded or kept.
                    Ex = CurrentStopsController(StopsOption)
                    If Ex IsNot Nothing AndAlso ExToBeReported Is Nothing Then
                        ExToBeReported = Ex
                    End If

            End Select

            FillStopsList()

            ' With an error and two or fewer stops (often just start and end), the main panel is
            ' forced visible without drawing the map.
            If ExToBeReported Is Nothing OrElse CurrentStops.Count > 2 Then
                DisplayMain()
                ShowStopsOnMap()
            Else
                DisplayMain(True)
            End If

            SetButtonsEnabled()

            If ExToBeReported IsNot Nothing Then
                ExToBeReported.Message.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Finally
            EndCursorLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "Advanced Routing" stop list from the routing temp table: start location, each
    ''' customer that geocodes, then end location. Customers that cannot be mapped are left out and
    ''' listed in the returned exception; an empty temp table throws instead.
    ''' </summary>
    Private Function PlotAdvancedRoutingStops() As SSException
        Dim Ex As SSException = Nothing
        Dim errMsgs As New Text.StringBuilder

        ' Case-insensitive check: the setup value "CA" in any case selects kilometres for later
        ' route requests.
        ThisIsCanada = Db.Execute_Scalar_String("select top 1 IsNull(SQBUSorCA, '') from dbo.tblSetup").ToUpper = "CA"
        AdvRouting.ThisIsCanada = ThisIsCanada

        Dim custIds As DataTable = AdvRouting.TmpRs
        If custIds Is Nothing OrElse custIds.Rows Is Nothing OrElse custIds.Rows.Count = 0 Then
            Throw New Exception("Unable to read temporary data.")
        End If
        ' Every stop is routed for the scheduled user found on the first row.
        UserId = custIds.Rows(0)("SchedUserid")

        Dim startEndGeoCodeBCA As StartEndLocations = StartEndLocations.Factory(Db, UserId, SRControl.SessionKey)

        CurrentStops = New BingControlDataCodeList()
        ' Start and end stops carry the Guids built from AdvancedRouting.StartName and EndName, so
        ' they can be told apart from customers.
        CurrentStops.Add(New BingControlDataCode(startEndGeoCodeBCA.geoStart, startEndGeoCodeBCA.startCompany, startEndGeoCodeBCA.bcaStart, True, True, False, New Guid(AdvancedRouting.StartName)))

        Dim cust As Customer = Nothing
        Dim ca As BingCustomerAddress = Nothing

        For Each custRow As DataRow In custIds.Rows
            Dim custId As Guid = New Guid(custRow("CustomerId").ToString)
            ' The geocode result is checked only afterwards, so the address for the message is
            ' built from cust either way.
            Dim gCode As GeoCoordinates = MyBing.CustomerGeocode(custId, cust, AdvRouting.RouteByZip, SRControl.SessionKey)
            ca = New BingCustomerAddress(cust.ServiceAddress)
            If gCode Is Nothing Then
                ' The heading is added only once, before the first unmapped customer; each later
                ' one is added on a new line.
                If errMsgs.Length = 0 Then errMsgs.AppendFormat("{0}: Bing is unable to map these addresses with good confidence.", ControlName)
                errMsgs.AppendLine()
                errMsgs.AppendFormat("Name: {0}, {1}", custRow.RowStr("CName"), ca.FullAddressString)
            Else
                ' Customer stops also carry the visit duration that OptimizeRoute passes to the
                ' optimizer.
                CurrentStops.Add(New BingControlDataCode(gCode, custRow.RowStr("CName"), ca, False, False, False, custId, AdvRouting.VisitDurationMinutes(custRow)))
            End If
        Next

        CurrentStops.Add(New BingControlDataCode(startEndGeoCodeBCA.geoEnd, startEndGeoCodeBCA.endCompany, startEndGeoCodeBCA.bcaEnd, True, False, True, New Guid(AdvancedRouting.EndName)))

        If errMsgs.Length > 0 Then Ex = New SSException(errMsgs.ToString())

        Return Ex
    End Function

    ''' <summary>
    ''' Finishes "Advanced Routing" scheduling. When the user changed the order after optimizing,
    ''' driving results are recomputed for their order and passed in; otherwise the optimizer's
    ''' result is handed over. Any failure is rethrown with a list of stops whose coordinates look
    ''' bad.
    ''' </summary>
    Public Overrides Sub CompleteData()
        Try
            Dim isOptimized As Boolean = False
            If ControlName = "Advanced Routing" AndAlso Not CurrentStops.IsOptimized Then
                ' The list still counts as optimized if its items equal the optimizer's output, so
                ' undoing edits back to that order still uses the optimizer path.
                CurrentStops.IsOptimized = BingControlDataCodeList.ItemsDataIsEqual(CurrentStops, OptimizedCodes)
                isOptimized = Not CurrentStops.IsOptimized
            End If

            If isOptimized Then
                Dim BR1 As New BingRoute(IIf(ThisIsCanada, "km", "mi"), "excludeItinerary")
                ' Scheduling runs only if driving results could be populated; no route path is
                ' needed here.
                If BR1.PopulateBingListDrivingResults(CurrentStops, Nothing, SRControl.SessionKey) Then
                    If AdvRouting.UseNumStopsPerDay Then
                        AdvRouting.FixedStopsPerDay(CurrentStops)
                    Else
                        AdvRouting.FixedEndTimePerDay(CurrentStops)
                    End If
                End If
            Else
                AdvRouting.RealRoad = RealRoad
                If AdvRouting.UseNumStopsPerDay Then
                    AdvRouting.FixedStopsPerDay()
                Else
                    AdvRouting.FixedEndTimePerDay()
                End If
            End If

        Catch ex As Exception
            Throw New SSException(MapErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Adds to an error message every stop whose coordinates are missing, zero or have a positive
    ''' longitude, with its name and multi-line address. Any failure while adding is ignored, so at
    ''' least the original message is always returned.
    ''' </summary>
    Private Function MapErrorMessage(mex As Exception) As String
        Dim errMsg As New Text.StringBuilder(2048)

        Try
            errMsg.Append(mex.Message)

            Dim isFirst As Boolean = False
            If Me.CurrentStops IsNot Nothing AndAlso Me.CurrentStops.Count > 0 Then
                For Each stop1 As BingControlDataCode In CurrentStops
                    If stop1.GCord Is Nothing OrElse stop1.GCord.IsZero OrElse stop1.GCord.Longitude > 0 Then
                        If Not isFirst Then
                            isFirst = True
                            errMsg.AppendLine()
                            errMsg.AppendLine()
                            errMsg.Append("Finish Optimizing, stops with possible issues:")
                        End If
                        errMsg.AppendLine()
                        errMsg.AppendLine("************************************************************************")
                        If stop1.GCord Is Nothing Then
                            errMsg.AppendFormat("Name: {0} (address cannot be mapped)", stop1.CName)
                        Else
                            ' GCord is called with the fallback text, which is what this message
                            ' shows when the address cannot be mapped.
                            errMsg.AppendFormat("Name: {0} ({1})", stop1.CName, stop1.GCord("address cannot be mapped"))
                        End If
                        If stop1.BCAddress IsNot Nothing Then
                            errMsg.AppendLine()
                            errMsg.Append(stop1.BCAddress.FullAddressMultiLine)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            'no objections, this is an attempt to decorate the error message
        End Try
        Return errMsg.ToString
    End Function

    ''' <summary>
    ''' After base setup, "Advanced Routing" builds its scheduler from the parent control's settings
    ''' and links it back to this control; "Route MapEx" loads multi-technician data and turns on
    ''' multi-tech mode.
    ''' </summary>
    Friend Overrides Sub Initialize()
        MyBase.Initialize()

        If ControlName = "Advanced Routing" Then
            Dim control As SmartRoutesComControl = ParentControl
            AdvRouting = New AdvancedRouting(TempDbConnectionString, AccessHWnd, control.JobTimeMinutes, control.StartDate, control.StartTimeMinutes, control.EndTimeMinutes, control.StopsPerDay, control.UseNumStopsPerDay, control.IncludeWeekends, control.IncludeDriveTime, control.RouteByZip)
            AdvRouting.MyBingAjaxControl = Me
            AdvRouting.Initialize()
            control = Nothing
            ' Adding addresses by hand is disabled in "Advanced Routing" mode.
            gboxAddAddress.Enabled = False
        ElseIf ControlName = "Route MapEx" Then
            MultiTech.Initialize(Db)
            IsMultiTech = True

        End If
    End Sub

    ''' <summary>
    ''' Clears the stop list reference, not the list object, so a UserDate sharing the old list
    ''' keeps its stops.
    ''' </summary>
    Private Sub ClearRouteData()
        CurrentStops = Nothing
        StopsList.Items.Clear()
    End Sub

    ''' <summary>
    ''' Replaces the caller's list (ByRef) with start location, each mapped customer in id order,
    ''' then end location. A null id list gives just start and end; unmapped customers are left out
    ''' and listed in the returned exception.
    ''' </summary>
    Private Function PopulateCurrentStops(ByRef pCurrentStops As BingControlDataCodeList, pCustomerIds As List(Of Guid), pUserId As Integer) As SSException
        Dim Ex As SSException = Nothing
        Dim errMsgs As New Text.StringBuilder

        Dim startEndGeoCodeBCA As StartEndLocations = StartEndLocations.Factory(Db, pUserId, SRControl.SessionKey)

        pCurrentStops = New BingControlDataCodeList
        pCurrentStops.Add(New BingControlDataCode(startEndGeoCodeBCA.geoStart, startEndGeoCodeBCA.startCompany, startEndGeoCodeBCA.bcaStart, True, True, False))

        Dim cust As Customer = Nothing
        Dim ca As BingCustomerAddress = Nothing
        If pCustomerIds IsNot Nothing Then
            For Each custId As Guid In pCustomerIds
                Dim gCode As GeoCoordinates = MyBing.CustomerGeocode(custId, cust, False, SRControl.SessionKey)
                ca = New BingCustomerAddress(cust.ServiceAddress)
                If gCode Is Nothing Then
                    If errMsgs.Length = 0 Then errMsgs.AppendFormat("{0}: Bing is unable to map these addresses with good confidence.", ControlName)
                    errMsgs.AppendLine()
                    errMsgs.AppendFormat("Name: {0}, {1}", cust.List("CName").ToString, ca.FullAddressString)
                Else
                    pCurrentStops.Add(New BingControlDataCode(gCode, cust.List("CName").ToString, ca, False, False, False, custId))
                End If
            Next
        End If

        pCurrentStops.Add(New BingControlDataCode(startEndGeoCodeBCA.geoEnd, startEndGeoCodeBCA.endCompany, startEndGeoCodeBCA.bcaEnd, True, False, True))

        If errMsgs.Length > 0 Then Ex = New SSException(errMsgs.ToString())

        Return Ex
    End Function

    ''' <summary>
    ''' Fills CurrentStops for the current route. In multi-technician mode exactly one route/date
    ''' must be selected: Reload repopulates it from the UserDate ids, Keep returns the stops
    ''' already stored, and any other option throws. Outside that mode it always repopulates from
    ''' CustomerIds and UserId.
    ''' </summary>
    Private Function CurrentStopsController(StopsOption As BingAjaxBaseControl.CurrentStopsOption) As SSException
        Dim Ex As SSException = Nothing
        Dim UD As UserDate = Nothing
        If IsMultiTech Then
            If TechDateList.SelectedItems.Count <> 1 Then
                Dim reportError As Boolean = True
                'this kludge deals with a weird JS->.Net handshake/timing anomaly in an obscure error scenario
                If TechDateList.SelectedItems.Count = 0 AndAlso Not TechDateList.IsHandleCreated Then
                    Dim h1 As IntPtr = TechDateList.Handle 'note: this is just reading Handle property to cause Handle creation, but otherwise not used
                    If TechDateList.SelectedItems.Count = 1 Then reportError = False
                End If
                If reportError Then
                    Throw New Exception("Unexpected Route/Date list selection count.")
                End If
            End If

            UD = TechDateList.SelectedItems(0).Tag
            CurrentStops = UD.CurrentStops
            If StopsOption = CurrentStopsOption.Reload Then
                CustomerIds = New List(Of Guid)(UD.CustomerIds)
                UserId = UD.UserId
            ElseIf StopsOption = CurrentStopsOption.Keep Then
                'already got it
                Return Ex
            Else
                Throw New Exception("Unexpected show option parameter.")
            End If
        End If

        Ex = PopulateCurrentStops(CurrentStops, CustomerIds, UserId)
        If IsMultiTech Then
            ' PopulateCurrentStops assigned a new list object, so it must be stored back into the
            ' UserDate for the route list to see it.
            UD.CurrentStops = CurrentStops
        End If
        Return Ex
    End Function

    ''' <summary>
    ''' Builds a three-stop route for one customer: start, the customer when it can be geocoded, and
    ''' end. An unmapped customer leaves only start and end and returns an exception naming the
    ''' customer.
    ''' </summary>
    Private Function InitializeCustomerMapRoute() As SSException
        Dim Ex As SSException = Nothing
        Dim startEndGeoCodeBCA As StartEndLocations = StartEndLocations.Factory(Db, UserId, SRControl.SessionKey)

        CurrentStops = New BingControlDataCodeList()
        CurrentStops.Add(New BingControlDataCode(startEndGeoCodeBCA.geoStart, startEndGeoCodeBCA.startCompany, startEndGeoCodeBCA.bcaStart, True, True, False, New Guid("00000000-0000-0000-0000-000000000000")))
        Dim cust As Customer = Nothing
        Dim gCode As GeoCoordinates = MyBing.CustomerGeocode(CustomerId, cust, False, SRControl.SessionKey)
        Dim ca As BingCustomerAddress = New BingCustomerAddress(cust.ServiceAddress)

        If gCode Is Nothing Then
            Ex = New SSException(String.Format("Customer Map: Bing is unable to map this address with good confidence.{0}Name: {1}, {2}", vbCrLf, cust.List("CName").ToString, ca.FullAddressString))
        Else
            CurrentStops.Add(New BingControlDataCode(gCode, cust.List("CName").ToString, ca, False, False, False))
        End If
        CurrentStops.Add(New BingControlDataCode(startEndGeoCodeBCA.geoEnd, startEndGeoCodeBCA.endCompany, startEndGeoCodeBCA.bcaEnd, True, False, True, New Guid("10000000-0000-0000-0000-000000000001")))

        Return Ex
    End Function

    ''' <summary>
    ''' Builds the work-order route from the rows marked Include = -1 in the work-order temp table,
    ''' in their sort, date and start-time order. With UserId 0 the query returns 0 as the scheduled
    ''' user.
    ''' </summary>
    Private Function InitializeWorkOrderRoute() As SSException
        Dim Ex As SSException = Nothing
        Dim errMsgs As New Text.StringBuilder
        Dim sql As String = Nothing
        If UserId = 0 Then
            sql = "SELECT 0 as SchedUserid, c.CustomerId, c.CName, tmp.SchedDate, tmp.SchedStart, tmp.SchedEnd FROM tblCustomer AS c INNER JOIN tmpPrintWorkOrders AS tmp ON c.CustomerId = tmp.CustomerId WHERE tmp.Include = -1 ORDER BY tmp.Sort, tmp.SchedDate, tmp.SchedStart"
        Else
            sql = "SELECT c.SchedUserid, c.CustomerId, c.CName, tmp.SchedDate, tmp.SchedStart, tmp.SchedEnd FROM tblCustomer AS c INNER JOIN tmpPrintWorkOrders AS tmp ON c.CustomerId = tmp.CustomerId WHERE tmp.Include = -1 ORDER BY tmp.Sort, tmp.SchedDate, tmp.SchedStart"
        End If

        Dim custIds As DataTable = Nothing
        ' A named temp table is queried through the main database by swapping its name into the
        ' SQL; otherwise the separate temp database is used. If neither applies, no table is read
        ' and the check below throws.
        If Len(TempPrintWOTableName) > 0 Then
            sql = sql.Replace("tmpPrintWorkOrders", TempPrintWOTableName)
            custIds = Db.Execute_DataTable(sql)
        ElseIf TmpDb IsNot Nothing Then
            custIds = TmpDb.Execute_DataTable(sql)
        End If

        If custIds Is Nothing OrElse custIds.Rows Is Nothing OrElse custIds.Rows.Count = 0 Then
            Throw New Exception("Unable to read temporary data.")
        End If

        ' The start and end locations come from the scheduled user on the first row.
        Dim techUser As Integer = custIds.Rows(0)("SchedUserid")
        Dim startEndGeoCodeBCA As StartEndLocations = StartEndLocations.Factory(Db, techUser, SRControl.SessionKey)

        CurrentStops = New BingControlDataCodeList()
        CurrentStops.Add(New BingControlDataCode(startEndGeoCodeBCA.geoStart, startEndGeoCodeBCA.startCompany, startEndGeoCodeBCA.bcaStart, True, True, False))

        Dim cust As Customer = Nothing
        Dim ca As BingCustomerAddress = Nothing

        For Each custRow As DataRow In custIds.Rows
            Dim gCode As GeoCoordinates = MyBing.CustomerGeocode(New Guid(custRow("CustomerId").ToString), cust, False, SRControl.SessionKey)
            ca = New BingCustomerAddress(cust.ServiceAddress)
            If gCode IsNot Nothing Then
                CurrentStops.Add(New BingControlDataCode(gCode, custRow.RowStr("CName"), ca, False, False, False))
            Else
                If errMsgs.Length = 0 Then errMsgs.AppendFormat("{0}: Bing is unable to map these addresses with good confidence.", ControlName)
                errMsgs.AppendLine()
                errMsgs.AppendFormat("Name: {0}, {1}", custRow.RowStr("CName"), ca.FullAddressString)
            End If

        Next
        CurrentStops.Add(New BingControlDataCode(startEndGeoCodeBCA.geoEnd, startEndGeoCodeBCA.endCompany, startEndGeoCodeBCA.bcaEnd, True, False, True))

        If errMsgs.Length > 0 Then Ex = New SSException(errMsgs.ToString())

        Return Ex
    End Function

    ''' <summary>
    ''' Relabels every row with a letter from its current position after inserts, deletes or
    ''' reordering.
    ''' </summary>
    Private Sub RefreshStopListOrder()
        Try
            StopsList.BeginUpdate()
            For i As Integer = 0 To StopsList.Items.Count - 1
                StopsList.Items(i).SubItems(0).Text = MySmart.IntToLetters(i + 1)
            Next
        Finally
            StopsList.EndUpdate()
        End Try
    End Sub

    Private Sub btnReload_Click(sender As Object, e As EventArgs) Handles btnReload.Click
        Try
            If IsMultiTech Then
                ' In multi-technician mode only the selected route is redrawn after a reload.
                MultiTechMapLoad = MultiTechMapLoadOption.Selected
            End If
            ShowData(CurrentStopsOption.Reload)
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected stop from both the list and CurrentStops at the same index, then
    ''' selects the row that moved into its place, or the previous row if the last one was removed.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            BeginCursorLayout()
            ' Also guards against the list having more rows than CurrentStops, so RemoveAt below
            ' cannot go past the stop list.
            If StopsList.SelectedIndices.Count < 1 OrElse StopsList.SelectedIndices(0) > CurrentStops.Count - 1 Then Exit Sub
            Dim idx As Integer = StopsList.SelectedItems(0).Index
            StopsList.BeginUpdate()
            StopsList.Items.RemoveAt(idx)
            CurrentStops.RemoveAt(idx)
            If idx > StopsList.Items.Count - 1 Then
                If idx > 0 Then
                    StopsList.Items(idx - 1).Selected = True
                    StopsList.Items(idx - 1).EnsureVisible()
                End If
            Else
                StopsList.Items(idx).Selected = True
                StopsList.Items(idx).EnsureVisible()
            End If
            StopsList.EndUpdate()
            RefreshStopListOrder()
            SetButtonsEnabled()

            ' The map is not redrawn here; the refresh button starts blinking to show it is out of
            ' date.
            showStopsOnMapTimer.Start()
            EndCursorLayout()
        Catch ex As Exception
            StopsList.EndUpdate()
            EndCursorLayout()
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selected stop one place down in both the list and CurrentStops; only the two
    ''' affected letter labels are swapped, so no full relabel is needed.
    ''' </summary>
    Private Sub btnDown_Click(sender As Object, e As EventArgs) Handles btnDown.Click
        Try
            BeginCursorLayout()
            If StopsList.SelectedIndices.Count < 1 OrElse StopsList.SelectedIndices(0) >= StopsList.Items.Count - 1 OrElse StopsList.SelectedIndices(0) >= CurrentStops.Count - 1 Then Exit Sub
            Dim lvi As ListViewItem = StopsList.SelectedItems(0)
            Dim idx As Integer = lvi.Index
            Dim gc As BingControlDataCode = CurrentStops(idx)

            StopsList.BeginUpdate()
            ' Example: moving row index 1 (letter B) down makes it C and makes the old index 2 row
            ' B.
            lvi.SubItems(0).Text = MySmart.IntToLetters(idx + 2)
            StopsList.Items(idx + 1).SubItems(0).Text = MySmart.IntToLetters(idx + 1)
            StopsList.Items.Remove(lvi)
            StopsList.Items.Insert(idx + 1, lvi)

            ' Remove takes the first matching item, which is the selected stop as long as the same
            ' object is not in the list twice.
            CurrentStops.Remove(gc)
            CurrentStops.Insert(idx + 1, gc)

            lvi.Selected = True
            lvi.EnsureVisible()
            StopsList.EndUpdate()
            SetButtonsEnabled()

            showStopsOnMapTimer.Start()

            EndCursorLayout()
        Catch ex As Exception
            StopsList.EndUpdate()
            EndCursorLayout()
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selected stop one place up; for example index 2 (C) becomes B and the row above
    ''' becomes C.
    ''' </summary>
    Private Sub btnUp_Click(sender As Object, e As EventArgs) Handles btnUp.Click
        Try
            BeginCursorLayout()
            If StopsList.SelectedIndices.Count < 1 OrElse StopsList.SelectedIndices(0) < 1 OrElse CurrentStops.Count < 2 Then Exit Sub
            Dim lvi As ListViewItem = StopsList.SelectedItems(0)
            Dim idx As Integer = lvi.Index
            Dim gc As BingControlDataCode = CurrentStops(idx)

            StopsList.BeginUpdate()
            lvi.SubItems(0).Text = MySmart.IntToLetters(idx)
            StopsList.Items(idx - 1).SubItems(0).Text = MySmart.IntToLetters(idx + 1)
            StopsList.Items.Remove(lvi)
            StopsList.Items.Insert(idx - 1, lvi)

            CurrentStops.Remove(gc)
            CurrentStops.Insert(idx - 1, gc)

            lvi.Selected = True
            lvi.EnsureVisible()
            StopsList.EndUpdate()
            SetButtonsEnabled()

            showStopsOnMapTimer.Start()

            EndCursorLayout()
        Catch ex As Exception
            StopsList.EndUpdate()
            EndCursorLayout()
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses the order of both the list rows and CurrentStops, keeps the selection on the same
    ''' stop, relabels, and redraws the map at once rather than setting it stale.
    ''' </summary>
    Private Sub btnReverse_Click(sender As Object, e As EventArgs) Handles btnReverse.Click
        Try
            BeginCursorLayout()

            If StopsList.Items.Count < 2 OrElse CurrentStops.Count < 2 Then Exit Sub

            Dim currentListItem As ListViewItem = Nothing
            If StopsList.SelectedItems.Count > 0 Then currentListItem = StopsList.SelectedItems(0)

            Dim reverseListItems As New Generic.List(Of ListViewItem)
            For Each lvi As ListViewItem In StopsList.Items
                reverseListItems.Add(lvi)
            Next

            reverseListItems.Reverse()

            StopsList.BeginUpdate()

            StopsList.Items.Clear()
            StopsList.Items.AddRange(reverseListItems.ToArray)

            CurrentStops.Reverse()

            If currentListItem IsNot Nothing Then
                currentListItem.Selected = True
                currentListItem.EnsureVisible()
            End If

            StopsList.EndUpdate()
            RefreshStopListOrder()
            SetButtonsEnabled()

            If IsMultiTech Then
                MultiTechMapLoad = MultiTechMapLoadOption.Selected
            End If
            ShowStopsOnMap()

            EndCursorLayout()
        Catch ex As Exception
            StopsList.EndUpdate()
            EndCursorLayout()
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Optimizes the stop order, refills the list and redraws the map. On failure an error already
    ''' waiting in ExToBeReported gets this error appended to it rather than being shown here, so
    ''' ShowData can report both together.
    ''' </summary>
    Private Sub btnOptimize_Click(sender As Object, e As EventArgs) Handles btnOptimize.Click
        Try
            BeginCursorLayout()

            OptimizeRoute()
            FillStopsList()
            DisplayMain()

            If IsMultiTech Then
                MultiTechMapLoad = MultiTechMapLoadOption.Selected
            End If
            ShowStopsOnMap()
            SetButtonsEnabled()

            EndCursorLayout()
        Catch ex As Exception
            EndCursorLayout()
            If ExToBeReported IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ExToBeReported.Message) Then
                Try
                    Dim msg As String = String.Format("{1}{0}{0}{2}", vbCrLf, ExToBeReported.Message, ex.Message)
                    ExToBeReported = New SSException(msg)
                Catch inex As Exception
                    ShowError(ex)
                End Try
            Else
                ShowError(ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Public because ShowJSError calls it to retry after a directions error.
    ''' </summary>
    Public Sub btnRefreshMap_Click(sender As Object, e As EventArgs) Handles btnRefreshMap.Click
        Try
            BeginCursorLayout()
            If IsMultiTech Then
                MultiTechMapLoad = MultiTechMapLoadOption.Selected
            End If
            ShowStopsOnMap()
            EndCursorLayout()
        Catch ex As Exception
            EndCursorLayout()
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the typed address, geocodes it with the session key, and inserts it above the
    ''' selected stop, or at the end when nothing is selected. An address that cannot be geocoded is
    ''' reported and nothing is added.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Try
            BeginCursorLayout()
            Dim origAddress As New ObraVan.SSAddressCertify With {.AddressLine = txtStreet.Text, .City = txtCity.Text, .State = txtState.Text, .Zip = txtZip.Text}
            origAddress.CertifyWithGoogle()
            Dim newAddress As New BingCustomerAddress(origAddress.AddressLine, origAddress.City, origAddress.State, origAddress.Zip)
            Dim newLoc As New BingLocation(newAddress, False)

            EndCursorLayout()
            If newLoc(SRControl.SessionKey) Is Nothing Then
                String.Format("Unable to validate address{0}", IIf(String.IsNullOrWhiteSpace(origAddress.Reason), ".", String.Format(", reason: {0}", origAddress.Reason))).MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' The text boxes are updated with the address as corrected by the certification step.
            txtStreet.Text = origAddress.AddressLine
            txtCity.Text = origAddress.City
            txtState.Text = origAddress.State
            txtZip.Text = origAddress.Zip
            ' Names are made unique within CurrentStops (case-insensitive) and kept within 50
            ' characters.
            Dim cName As String = GetUniqueCName(origAddress.AddressLine)
            Dim gc As New BingControlDataCode(newLoc(SRControl.SessionKey), cName, False, False, False, New Guid("00000000-0000-0000-0000-000000000000"))
            Dim lvi As New ListViewItem(New String() {String.Empty, cName})
            StopsList.BeginUpdate()
            If StopsList.SelectedIndices.Count > 0 Then
                Dim selectedIndex As Integer = StopsList.SelectedIndices(0)
                StopsList.Items.Insert(selectedIndex, lvi)
                CurrentStops.Insert(selectedIndex, gc)
            Else
                StopsList.Items.Add(lvi)
                CurrentStops.Add(gc)
            End If
            lvi.Selected = True
            lvi.EnsureVisible()
            StopsList.EndUpdate()
            RefreshStopListOrder()
            SetButtonsEnabled()
            showStopsOnMapTimer.Start()
        Catch ex As Exception
            StopsList.EndUpdate()
            EndCursorLayout()
            ShowError(ex)
        End Try
    End Sub

    Private Sub btnCollapse_Click(sender As Object, e As EventArgs) Handles btnCollapse.Click
        ' Splitter widths are 38 when collapsed and 300 when expanded; anything above 200 counts
        ' as expanded and is collapsed.
        If MainSplitter.SplitterDistance > 200 Then
            CollapseStops(True)
        Else
            CollapseStops(False)
        End If
    End Sub

    ''' <summary>
    ''' Tells the page to show directions with "1", or to hide them with an empty string.
    ''' </summary>
    Public Sub ShowDirections(show As Boolean)
        Dim netScript As Object() = New Object() {IIf(show, "1", String.Empty)}
        SRControl.Browser.Document.InvokeScript("showDirections", netScript)
    End Sub

    ''' <summary>
    ''' Collapsing hides the editing controls and clears the selection, then re-runs the button
    ''' check so Up, Down and Delete turn off.
    ''' </summary>
    Public Sub CollapseStops(collapse As Boolean)
        If collapse Then
            gboxAddAddress.Visible = False
            btnReload.Visible = False
            btnOptimize.Visible = False
            btnCollapse.Image = My.Resources.right_arrow
            StopsList.Visible = False
            MainSplitter.SplitterDistance = 38
            StopsList.SelectedIndices.Clear()
            stopsListTimer_Tick(Me, New EventArgs)
        Else
            gboxAddAddress.Visible = True
            btnReload.Visible = True
            btnOptimize.Visible = True
            btnCollapse.Image = My.Resources.left_arrow
            StopsList.Visible = True
            MainSplitter.SplitterDistance = 300
        End If
    End Sub

    ''' <summary>
    ''' Returns baseName if unused, otherwise baseName followed by " (n)" for the first free n from
    ''' 2 on, shortening the base so the result stays within 50 characters. Example: a 50-character
    ''' base with n=2 gives 54 characters, so the base is cut to 46. If the base shrinks to one
    ''' character, the 50-character original is returned even though it is taken.
    ''' </summary>
    Private Function GetUniqueCName(baseName As String) As String
        baseName = Strings.Left(baseName, 50)
        'max length 50 chars
        Dim result As String
        Dim firstName As String = baseName
        result = baseName
        Dim nextNum As Integer = 1
        While CNameExists(result) AndAlso nextNum < 1000000
            nextNum += 1
            result = String.Format("{0} ({1})", baseName, nextNum.ToString)
            While result.Length > 50
                If baseName.Length <= 1 Then
                    Return firstName
                End If
                baseName = Strings.Left(baseName, baseName.Length - 1)
                result = String.Format("{0} ({1})", baseName, nextNum.ToString)
            End While
        End While
        Return result
    End Function

    ''' <summary>
    ''' Counts distinct coordinates with the GeoCoordinates = operator, comparing each stop only
    ''' against the ones already kept. Example: start and end at the same place plus one customer
    ''' gives 2, which leaves Optimize disabled.
    ''' </summary>
    Private Function UniqueGeoCodeCount() As Integer
        If CurrentStops Is Nothing OrElse CurrentStops.Count = 0 Then Return 0
        Dim UniqueCodes As New Generic.List(Of GeoCoordinates)
        UniqueCodes.Add(CurrentStops(0).GCord)
        For i As Integer = 1 To CurrentStops.Count - 1
            Dim match As Boolean = False
            For j As Integer = 0 To UniqueCodes.Count - 1
                If CurrentStops(i).GCord = UniqueCodes(j) Then
                    match = True
                    Exit For
                End If
            Next
            If Not match Then
                UniqueCodes.Add(CurrentStops(i).GCord)
            End If
        Next
        Return UniqueCodes.Count
    End Function

    Private Function CNameExists(testName As String) As Boolean
        For Each sc As BingControlDataCode In CurrentStops
            ' Text comparison makes the check case-insensitive, so "Main St" and "MAIN ST" count
            ' as the same name.
            If StrComp(sc.CName, testName, CompareMethod.Text) = 0 Then Return True
        Next
        Return False
    End Function

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnAdd.MouseEnter, btnUp.MouseEnter, btnDown.MouseEnter, btnDelete.MouseEnter, btnReload.MouseEnter, btnOptimize.MouseEnter, btnCollapse.MouseEnter, btnRefreshMap.MouseEnter, btnReverse.MouseEnter
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnAdd.MouseLeave, btnUp.MouseLeave, btnDown.MouseLeave, btnDelete.MouseLeave, btnReload.MouseLeave, btnOptimize.MouseLeave, btnCollapse.MouseLeave, btnRefreshMap.MouseLeave, btnReverse.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
    End Sub

    Private Sub BingAjaxControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim th As New ToolTip
        th.SetToolTip(btnReload, "Reset the list to the original stops in their original order.")
        th.SetToolTip(btnOptimize, "Optimize stop order for minimum driving time.")
        th.SetToolTip(btnUp, "Move the selected stop up in the stop order.")
        th.SetToolTip(btnDown, "Move the selected stop down in the stop order.")
        th.SetToolTip(btnDelete, "Remove the selected stop from the list of stops.")
        th.SetToolTip(btnAdd, "Insert the additional address above the selected stop or at the end if none selected.")
        th.SetToolTip(btnRefreshMap, "Refresh the map.")
        th.SetToolTip(btnReverse, "Reverse the stop order.")
        th.SetToolTip(btnCollapse, "Expand or collapse the stops list.")

        ' Makes this control's public methods callable from the page script, which is how the page
        ' reports loading, errors, messages and the session key.
        SRControl.MyObjectForScripting = Me
    End Sub

    Private Sub StopsList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StopsList.SelectedIndexChanged
        stopsListTimer.Stop()
        stopsListTimer.Start()
    End Sub

    Private Sub stopsListTimer_Tick(sender As Object, e As EventArgs) Handles stopsListTimer.Tick
        stopsListTimer.Stop()
        ' Up is off for the first row and Down for the last; with no selection all three buttons
        ' are off.
        If StopsList.SelectedIndices.Count > 0 Then
            btnUp.Enabled = (StopsList.SelectedIndices(0) > 0)
            btnDown.Enabled = (StopsList.SelectedIndices(0) < StopsList.Items.Count - 1)
            btnDelete.Enabled = True
        Else
            btnUp.Enabled = False
            btnDown.Enabled = False
            btnDelete.Enabled = False
        End If
    End Sub

    Private Sub showStopsOnMapTimer_Tick(sender As Object, e As EventArgs) Handles showStopsOnMapTimer.Tick
        If btnRefreshMap.BackgroundImage Is Nothing Then
            btnRefreshMap.BackgroundImage = My.Resources.Highlight
        Else
            btnRefreshMap.BackgroundImage = Nothing
        End If
    End Sub

    ''' <summary>
    ''' When the user picks a different route/date, its ids become current and ShowData runs with
    ''' Keep, so the stored stops are reused and the selected route is highlighted on the map.
    ''' </summary>
    Private Sub TechDateList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TechDateList.SelectedIndexChanged
        If TechDateList.SelectedItems.Count = 1 Then
            If InitializingTechList Then
                InitializingTechList = False
            Else
                Dim UD As UserDate = TryCast(TechDateList.SelectedItems(0).Tag, UserDate)
                If UD IsNot Nothing Then
                    UserId = UD.UserId
                    CustomerIds = New List(Of Guid)(UD.CustomerIds)
                    MultiTechMapLoad = MultiTechMapLoadOption.HighlightSelected
                    ShowData(CurrentStopsOption.Keep)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left empty with owner drawing on, so no column headers are painted.
    ''' </summary>
    Private Sub TechDateList_DrawColumnHeader(sender As Object, e As DrawListViewColumnHeaderEventArgs) Handles TechDateList.DrawColumnHeader
    End Sub

    ''' <summary>
    ''' Draws the selection only on the text column; everything else uses default drawing.
    ''' </summary>
    Private Sub TechDateList_DrawSubItem(sender As Object, e As DrawListViewSubItemEventArgs) Handles TechDateList.DrawSubItem
        If e.Item.Selected AndAlso e.ColumnIndex = 0 Then
            Using sf As New StringFormat(StringFormatFlags.FitBlackBox)
                sf.LineAlignment = StringAlignment.Center
                Using brushSelection As New SolidBrush(SystemColors.Highlight)
                    Using brushText As New SolidBrush(SystemColors.HighlightText)
                        Dim rectSelection As New Rectangle
                        ' Subitem 0 bounds start at the row's left edge, where the color column
                        ' now sits, so the selection rectangle is moved right by that column's
                        ' width to leave the color swatch visible.
                        rectSelection.X = e.SubItem.Bounds.X + e.Item.SubItems(1).Bounds.Width
                        rectSelection.Y = e.SubItem.Bounds.Y
                        rectSelection.Width = e.SubItem.Bounds.Width - e.Item.SubItems(1).Bounds.Width
                        rectSelection.Height = e.SubItem.Bounds.Height

                        e.Graphics.FillRectangle(brushSelection, rectSelection)
                        e.Graphics.DrawString(e.SubItem.Text, e.SubItem.Font, brushText, rectSelection, sf)
                        e.DrawFocusRectangle(rectSelection)
                    End Using
                End Using
            End Using
        Else
            e.DrawDefault = True
        End If
    End Sub

    Private Sub TechDateList_DrawItem(sender As Object, e As DrawListViewItemEventArgs) Handles TechDateList.DrawItem
        e.DrawDefault = True
    End Sub
End Class
