' Finds open schedule slots next to existing jobs for one customer and shows the route for a
' chosen slot on an embedded Bing map. Load reads the customer and sets the unit and input-mode
' flags before any controls are built. After Shown, a one-shot timer starts the map page and waits
' for its session key; the lookup button waits on the same condition before it geocodes. Lookup
' runs a stored procedure, may fill in distances, and keeps each result row in its list item's
' Tag. Selecting an item routes between the slot's neighbors and the target, and Use Slot writes
' that row back to the customer.
Imports ObraVan.ObraVan.DataClasses
Imports ObraVan.ObraVan.Utilities
Imports System.Text
Imports System.Data.SqlClient
Imports MiroRia.Data
Imports ObraVan.ObraVan.CustomControls
Imports System.ComponentModel
Imports System.Threading

Namespace ObraVan
Partial Public Class frmSmartFindBingAjax
    Inherits Form

#Region "Form events"

    Private Sub frmSmartFind_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' Loaded first because KmOrMiles, LatLongOrAddress and the two field fillers below all
            ' read mCustomer.
            mCustomer = New Customer(m_CustomerId)
            ' Both flags must be set before LoadControls, which uses them to choose Km or Miles
            ' column headers and to build either the lat/long boxes or the address boxes.
            KmOrMiles()
            LatLongOrAddress()
            LoadControls()

            ' Fills only the boxes that LoadControls created for the chosen mode.
            If m_isLatLong Then
                GetCustomerLatLong()
            Else
                GetCustomerAddress()
            End If

            ' Set last. Resize, the list's SelectedIndexChanged and m_cmbFor's handler return
            ' early until now, so events raised while controls are built (such as setting
            ' SelectedIndex in LoadControls) do nothing.
            m_Loaded = True

        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    Private Sub m_TopNav_CloseClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_TopNav.CloseClicked

        Try
            Me.Close()
        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the slot search. It waits for the map session, geocodes the searched customer as the
    ''' distance start point, queries the stored procedure and may add distances. Each returned row
    ''' is then turned into a sortable list item.
    ''' </summary>
    Private Sub m_btnLookupSlots_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnLookupSlots.Click

        Try

            Cursor = Cursors.WaitCursor
            ' Blocks while pumping messages until the map page has a session key or 15 s have
            ' passed, because the geocoding below passes that key.
            PauseForPageIsInitializing()

            ' Cleared before the query, so a failed lookup leaves an empty list rather than the
            ' previous results.
            m_lvTimeSlots.Items.Clear()

            Dim custStart As Customer = Nothing
            ' custStart is filled through the ByRef argument with the customer and its geocoded
            ' data. Its GeoData decides below whether distances are computed.
            MyBing.CustomerGeocode(m_CustomerId, custStart, False, mbaControl.SRControl.SessionKey)

            Dim cmd As New SqlClient.SqlCommand("dbo.uspSmartFindAvailableSlots")
            With cmd
                .CommandType = System.Data.CommandType.StoredProcedure
                .Parameters.Add(New SqlParameter("@customerid", m_CustomerId))
                ' IntValue is the slot length in minutes; for example, "1/2 Hour" sends 30.
                .Parameters.Add(New SqlParameter("@slotminutes", CType(m_cmbTimeSlot.SelectedItem, ComboBoxItem).IntValue))
                .Parameters.Add(New SqlParameter("@numofdays", CType(m_cmbTimeRange.SelectedItem, ComboBoxItem).IntValue))

                ' IntValue 0 is "For Employee". An employee entry carries the UserId, and "<All
                ' Available Employees>" sends 0.
                If CType(m_cmbFor.SelectedItem, ComboBoxItem).IntValue = 0 Then 'For Employee
                    .Parameters.Add(New SqlParameter("@empid", CType(m_cmbSelectedFor.SelectedItem, ComboBoxItem).IntValue))
                    .Parameters.Add(New SqlParameter("@department", System.DBNull.Value))
                Else 'For Department
                    .Parameters.Add(New SqlParameter("@empid", 0))
                    ' Index 0 is "<All Available Departments>", so it (and no selection, index -1)
                    ' sends DBNull. Any other entry sends its text, because every department item
                    ' carries IntValue 0.
                    If m_cmbSelectedFor.SelectedIndex < 1 Then
                        .Parameters.Add(New SqlParameter("@department", System.DBNull.Value))
                    Else
                        .Parameters.Add(New SqlParameter("@department", CType(m_cmbSelectedFor.SelectedItem, ComboBoxItem).ToString))
                    End If
                End If

                ' CDate throws on text that is not a date, and the Catch below shows the error.
                ' The LostFocus handler tries to keep a valid date in this box.
                .Parameters.Add(New SqlParameter("@startdate", CDate(m_txtStartDate.Text)))
                ' Sends 1 for line-of-sight mileage and 0 for driving routes.
                .Parameters.Add(New SqlParameter("@getdistance", IIf(m_radQuickMileage.Checked, 1, 0)))

                Using db As Database = Get_Database()

                    Using tbl As DataTable = db.Execute_DataTable(cmd)

                        If tbl.Rows.Count > 0 Then

                            ' Added here so GetDrivingDistances can write driving minutes into
                            ' each row; GetQuickDistances leaves them empty. An empty expression
                            ' makes these ordinary writable columns, not computed ones.
                            tbl.Columns.Add("AvailMinsToTarget", GetType(Integer), String.Empty)
                            tbl.Columns.Add("NextMinsToTarget", GetType(Integer), String.Empty)

                            ' A longitude of 0 is treated as "no coordinates". In that case no
                            ' distances are computed, and the rows keep whatever the procedure
                            ' returned.
                            If custStart.GeoData.Longitude <> 0 Then

                                If m_radQuickMileage.Checked Then
                                    GetQuickDistances(db, tbl, custStart.GeoData.Longitude, custStart.GeoData.Latitude)
                                Else
                                    GetDrivingDistances(db, tbl, custStart)
                                End If

                            End If

                            For Each row As DataRow In tbl.Rows
                                ' The row is kept as a DataList in the item's Tag. Use Slot and
                                ' the selection handler read the slot fields back from it.
                                Dim dlRow As DataList = MiroRia.Data.DataObject.DataRow_To_DataList(row)

                                ' Each cell pairs a raw value with its display text. The Day cell
                                ' carries the DayOfWeek next to the "ddd" label, and the Date cell
                                ' carries the DateTime next to the short date string.
                                Dim lvItem As New SortableListViewItem(dlRow("AvailSchedDate").ToDate.DayOfWeek, dlRow("AvailSchedDate").ToDate.ToString("ddd"))
                                lvItem.SubItems.Add(New SortableListViewSubItem(dlRow("AvailSchedDate").ToDate, dlRow("AvailSchedDate").ToDate.ToShortDateString))
                                ' Start and end are integer times that are turned into display
                                ' text by Format.FormatTime.
                                lvItem.SubItems.Add(New SortableListViewSubItem(dlRow("AvailSchedStart").ToInt32, Format.FormatTime(dlRow("AvailSchedStart").ToInt32)))
                                lvItem.SubItems.Add(New SortableListViewSubItem(dlRow("AvailSchedEnd").ToInt32, Format.FormatTime(dlRow("AvailSchedEnd").ToInt32)))
                                lvItem.SubItems.Add(New SortableListViewSubItem(dlRow("UInitial").ToString, dlRow("UInitial").ToString))
                                ' Subitems 5–8 are the two distance/minute pairs, which the
                                ' selection handler later overwrites with route results. Distances
                                ' are rounded to one decimal (12.34 → 12.3), and each format
                                ' string has separate sections for positive, negative and zero
                                ' values.
                                lvItem.SubItems.Add(New SortableListViewSubItem(dlRow("AvailMilesToTarget").ToDecimal, Math.Round(dlRow("AvailMilesToTarget").ToDecimal, 1).ToString("0.#;-0.#;,")))
                                lvItem.SubItems.Add(New SortableListViewSubItem(dlRow("AvailMinsToTarget").ToDecimal, dlRow("AvailMinsToTarget").ToDecimal.ToString("0;-0;,")))
                                lvItem.SubItems.Add(New SortableListViewSubItem(dlRow("NextMilesToTarget").ToDecimal, Math.Round(dlRow("NextMilesToTarget").ToDecimal, 1).ToString("0.#;-0.#;,")))
                                lvItem.SubItems.Add(New SortableListViewSubItem(dlRow("NextMinsToTarget").ToDecimal, dlRow("NextMinsToTarget").ToDecimal.ToString("0;-0;,")))
                                lvItem.Tag = dlRow
                                m_lvTimeSlots.Items.Add(lvItem)
                            Next

                        End If

                    End Using

                End Using

            End With

            ' Both controls start disabled in LoadControls and are enabled after any lookup that
            ' completes, even when no rows came back.
            m_lvTimeSlots.Enabled = True
            m_btnUseSlot.Enabled = True

        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            ' Restored in Finally, so an error or an empty result never leaves the wait cursor
            ' showing.
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Stretches the map to the form's right edge less a 10 px margin. The map sits inside nested
    ''' tables, so its location is converted through screen coordinates into form client
    ''' coordinates. For example, a client width of 1000 with the map at X 420 gives a width of 570.
    ''' </summary>
    Private Sub frmSmartFind_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        Try

            ' Skipped until Load has finished, because mbaControl has no parent before
            ' LoadControls adds it to the grid.
            If m_Loaded = False Then Exit Sub

            Dim pt As Drawing.Point = mbaControl.Parent.PointToScreen(mbaControl.Location)
            pt = Me.PointToClient(pt)
            mbaControl.Width = ClientSize.Width - pt.X - 10

        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the selected slot's date, start, end and employee onto the customer, saves it and
    ''' closes the form. If Save throws, the form stays open and shows the error.
    ''' </summary>
    Private Sub m_btnUseSlot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnUseSlot.Click

        Try

            If m_lvTimeSlots.SelectedItems.Count = 0 Then
                CStr("Please select an available time slot.").MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else

                ' The DataList was stored in Tag by the lookup.
                Dim dlRow As DataList = m_lvTimeSlots.SelectedItems(0).Tag
                With mCustomer
                    .SchedDate = dlRow("AvailSchedDate").ToDateEx
                    .SchedStart = dlRow("AvailSchedStart").ToInt32
                    .SchedEnd = dlRow("AvailSchedEnd").ToInt32
                    .SchedUserId = dlRow("AvailSchedEmployeeId").ToInt32
                    .Save(Get_DataObject, "user")
                End With

                Me.Close()

            End If

        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    Private Sub m_lvTimeSlots_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles m_lvTimeSlots.ColumnClick

        Try

            ' Clicking the current sort column flips its order, and clicking another column sorts
            ' that column ascending. m_ListViewSorter is the list's ListViewItemSorter, so Sort()
            ' applies these settings.
            If e.Column = m_ListViewSorter.SortColumn Then
                m_ListViewSorter.Order = IIf(m_ListViewSorter.Order = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)
            Else
                m_ListViewSorter.SortColumn = e.Column
                m_ListViewSorter.Order = SortOrder.Ascending
            End If

            m_lvTimeSlots.Sort()

        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    Private Sub m_lvTimeSlots_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_lvTimeSlots.MouseMove

        Try

            Dim hti As ListViewHitTestInfo = m_lvTimeSlots.HitTest(e.X, e.Y)
            ' Shows a hand cursor only over rows, signalling that clicking a row maps it.
            m_lvTimeSlots.Cursor = IIf(hti.Item Is Nothing, Cursors.Default, Cursors.Hand)

        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub


    ''' <summary>
    ''' Maps the selected slot. The target location, the slot's customer and the next customer (if
    ''' any) are geocoded and joined into one route. The route's legs replace the list item's
    ''' distance cells, and the map then shows the stops.
    ''' </summary>
    Private Sub m_lvTimeSlots_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_lvTimeSlots.SelectedIndexChanged

        ' Ignored while loading, and whenever the selection change leaves nothing selected.
        If m_Loaded = False OrElse m_lvTimeSlots.SelectedItems.Count = 0 Then Exit Sub

        ' In address mode all four fields must be filled before geocoding. Empty boxes get a
        ' tinted background and are named in the message; filled ones are set back to white.
        If m_isLatLong = False Then
            Dim sb As New StringBuilder
            If m_txtAddress.Text.Length = 0 Then
                sb.AppendCommaSpace("Address")
                m_txtAddress.BackColor = Color.FromArgb(255, 255, 255, 20)
            Else
                m_txtAddress.BackColor = Color.FromArgb(255, 255, 255, 255)
            End If
            If m_txtCity.Text.Length = 0 Then
                sb.AppendCommaSpace("City")
                m_txtCity.BackColor = Color.FromArgb(255, 255, 255, 20)
            Else
                m_txtCity.BackColor = Color.FromArgb(255, 255, 255, 255)
            End If
            If m_txtState.Text.Length = 0 Then
                sb.AppendCommaSpace("State")
                m_txtState.BackColor = Color.FromArgb(255, 255, 255, 20)
            Else
                m_txtState.BackColor = Color.FromArgb(255, 255, 255, 255)
            End If
            If m_txtZip.Text.Length = 0 Then
                sb.AppendCommaSpace("Zip Code")
                m_txtZip.BackColor = Color.FromArgb(255, 255, 255, 20)
            Else
                m_txtZip.BackColor = Color.FromArgb(255, 255, 255, 255)
            End If

            Dim msg As String = sb.ToString
            ' The last separator becomes " and", so missing City and Zip give "City, Zip Code" →
            ' "City and Zip Code are required…". A single missing field has no comma, ix is -1,
            ' and " is" is used instead.
            Dim ix As Integer = msg.LastIndexOf(",")
            If ix > 0 Then
                msg = msg.Substring(0, ix) & " and" & msg.Substring(ix + 1)
            End If
            If msg.Length > 0 Then
                CStr(msg & IIf(ix > 0, " are", " is") & " required in order to show this location on the map.").MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

        End If


        ' There are three slots because the route has at most three stops: one neighbor, the
        ' target and the other neighbor. Index i of allNames and bcas matches route waypoint i,
        ' and both arrays feed OriginalStops and MapErrorMessage.
        Dim allNames(2) As String
        allNames(0) = String.Empty
        allNames(1) = String.Empty
        allNames(2) = String.Empty

        Dim bcas(2) As BingCustomerAddress
        ' Route distances use km or miles to match the list's column headers.
        Dim route As New BingRoute(IIf(m_isKm, "km", "mi"), "excludeItinerary")

        Try

            Cursor = Cursors.WaitCursor
            Dim stopName As String = String.Empty
            Dim location As GeoCoordinates
            Dim bca As BingCustomerAddress = Nothing
            Dim bcaBefore As BingCustomerAddress = Nothing
            Dim bcaAfter As BingCustomerAddress = Nothing
            stopName = mCustomer.CName

            If m_isLatLong Then
                ' CDec throws on non-numeric text. No stop has a name yet at that point, so the
                ' Catch falls back to the raw exception text.
                location = New GeoCoordinates With {.Latitude = CDec(m_txtLat.Text), .Longitude = CDec(m_txtLong.Text)}
                bca = New BingCustomerAddress(mCustomer.ServiceAddress)
            Else
                bca = New BingCustomerAddress(m_txtAddress.Text, m_txtCity.Text, m_txtState.Text, m_txtZip.Text)
                ' Geocoded with the map's session key. Nothing means the address could not be
                ' placed, and the handler stops; the Finally still resets the cursor.
                location = (New BingLocation(bca, False))(mbaControl.SRControl.SessionKey)
                If location Is Nothing Then
                    String.Format("The 'For address' entered could not be mapped.{0}{1}", vbNewLine, bca.FullAddressMultiLine).MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            Dim lvItem As ListViewItem = m_lvTimeSlots.SelectedItems(0)
            Dim dlRow As DataList = lvItem.Tag

            Dim custStart As Customer = Nothing
            Dim beforeStopName As String = String.Empty
            ' AvailCustomerId always becomes locBefore, and NextCustomerId always becomes
            ' locAfter, whatever the slot type. custStart receives the loaded customer through
            ' ByRef.
            Dim locBefore As GeoCoordinates = MyBing.CustomerGeocode(dlRow("AvailCustomerId").ToGuid, custStart, False, mbaControl.SRControl.SessionKey)

            Dim beforeAddress As String = Nothing
            Dim bcaCheckBefore As BingCustomerAddress = Nothing
            ' When the slot customer loaded but would not geocode, its name and address are kept
            ' for the "could not be mapped" message. Failures while building that text are
            ' ignored.
            Try
                If locBefore Is Nothing AndAlso custStart IsNot Nothing Then
                    bcaCheckBefore = New BingCustomerAddress(custStart.ServiceAddress)
                    beforeAddress = String.Format("Name: {1}{0}{2}", vbNewLine, custStart.CName, bcaCheckBefore.FullAddressMultiLine)
                End If
            Catch exBefore As Exception
            End Try
            If locBefore IsNot Nothing Then
                beforeStopName = custStart.CName
                bcaBefore = New BingCustomerAddress(custStart.ServiceAddress)
            End If

            Dim locAfter As GeoCoordinates = Nothing
            Dim afterStopName As String = String.Empty
            ' Cleared before custStart is reused as the ByRef output for the next customer.
            custStart = Nothing

            If Not dlRow("NextCustomerId").IsDBNull Then
                locAfter = MyBing.CustomerGeocode(dlRow("NextCustomerId").ToGuid, custStart, False, mbaControl.SRControl.SessionKey)
                If locAfter IsNot Nothing Then
                    afterStopName = custStart.CName
                    bcaAfter = New BingCustomerAddress(custStart.ServiceAddress)
                End If
            End If

            ' There is nothing to route only when neither neighbor geocodes; one neighbor together
            ' with the target is enough.
            If locAfter Is Nothing And locBefore Is Nothing Then
                If Not String.IsNullOrWhiteSpace(beforeAddress) Then
                    String.Format("The Slot address selected could not be mapped.{1}{0}", beforeAddress, vbNewLine).MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Else
                    CStr("The Slot address selected could not be mapped.").MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                Exit Sub
            End If

            ' Before Stop orders the route NextCustomer → target → AvailCustomer, and After Stop
            ' orders it AvailCustomer → target → NextCustomer. A missing neighbor is left out, so
            ' the route has two or three waypoints. Any other SlotType adds no waypoints, and the
            ' map block below is skipped.
            Select Case dlRow("SlotType").ToString
                Case "Before Stop"

                    If locAfter IsNot Nothing Then
                        route.AddWayPoint(locAfter)
                        allNames(0) = afterStopName
                        bcas(0) = bcaAfter

                        route.AddWayPoint(location)
                        allNames(1) = stopName
                        bcas(1) = bca

                        If locBefore IsNot Nothing Then
                            route.AddWayPoint(locBefore)
                            allNames(2) = beforeStopName
                            bcas(2) = bcaBefore
                        End If
                    Else
                        route.AddWayPoint(location)
                        allNames(0) = stopName
                        bcas(0) = bca
                        If locBefore IsNot Nothing Then
                            route.AddWayPoint(locBefore)
                            allNames(1) = beforeStopName
                            bcas(1) = bcaBefore
                        End If
                    End If

                    ' Leg i runs from waypoint i to waypoint i+1, so n waypoints need n−1 results.
                    ' Cells 5–6 get the leg that ends at the target, and cells 7–8 the leg that
                    ' leaves it. For example, with three waypoints leg 0 is Next→target and leg 1
                    ' is target→Avail; ix becomes 1 only when a leg precedes the target.
                    Dim data As List(Of DrivingResults) = route(mbaControl.SRControl.SessionKey)
                    If data IsNot Nothing Then
                        If data.Count >= route.WayPoints.Count - 1 Then
                            Dim ix As Integer = 0
                            If locAfter IsNot Nothing Then
                                lvItem.SubItems(5).Text = Math.Round(data(0).DrivingMiles, 1)
                                lvItem.SubItems(6).Text = data(0).DrivingMinutes.ToString("0;-0;,")
                                ix = 1
                            End If
                            If locBefore IsNot Nothing Then
                                lvItem.SubItems(7).Text = Math.Round(data(ix).DrivingMiles, 1)
                                lvItem.SubItems(8).Text = data(ix).DrivingMinutes.ToString("0;-0;,")
                            End If
                        End If
                    End If

                Case "After Stop"

                    If locBefore IsNot Nothing Then
                        route.AddWayPoint(locBefore)
                        allNames(0) = beforeStopName
                        bcas(0) = bcaBefore

                        route.AddWayPoint(location)
                        allNames(1) = stopName
                        bcas(1) = bca

                        If locAfter IsNot Nothing Then
                            route.AddWayPoint(locAfter)
                            allNames(2) = afterStopName
                            bcas(2) = bcaAfter
                        End If
                    Else
                        route.AddWayPoint(location)
                        allNames(0) = stopName
                        bcas(0) = bca
                        If locAfter IsNot Nothing Then
                            route.AddWayPoint(locAfter)
                            allNames(1) = afterStopName
                            bcas(1) = bcaAfter
                        End If
                    End If

                    ' Same leg mapping as the Before Stop case, except that AvailCustomer supplies
                    ' the leg into the target and NextCustomer the leg out of it.
                    Dim data As List(Of DrivingResults) = route(mbaControl.SRControl.SessionKey)
                    If data IsNot Nothing Then
                        If data.Count >= route.WayPoints.Count - 1 Then
                            Dim ix As Integer = 0
                            If locBefore IsNot Nothing Then
                                lvItem.SubItems(5).Text = Math.Round(data(0).DrivingMiles, 1)
                                lvItem.SubItems(6).Text = data(0).DrivingMinutes.ToString("0;-0;,")
                                ix = 1
                            End If
                            If locAfter IsNot Nothing Then
                                lvItem.SubItems(7).Text = Math.Round(data(ix).DrivingMiles, 1)
                                lvItem.SubItems(8).Text = data(ix).DrivingMinutes.ToString("0;-0;,")
                            End If
                        End If
                    End If

            End Select

            ' The stop list is rebuilt on every selection, so the map only ever shows the current
            ' slot's stops.
            If route.WayPoints.Count > 0 Then
                mbaControl.OriginalStops = New BingControlDataCodeList
                For ctr = 0 To route.WayPoints.Count - 1
                    mbaControl.OriginalStops.Add(New BingControlDataCode(route.WayPoints(ctr), allNames(ctr), bcas(ctr), False, False, False))
                Next

                ' Two identical waypoints cannot be routed. Throwing here lets the Catch list the
                ' stops through MapErrorMessage; note that OriginalStops has already been replaced
                ' by this point.
                If route.WayPoints.Count = 2 AndAlso route.WayPoints(0) = route.WayPoints(1) Then
                    Throw New Exception("Your starting and ending locations are the actually the same and the route cannot be mapped.")
                End If

                mbaControl.ShowData(BingAjaxBaseControl.CurrentStopsOption.Ignore)

                If showDirectionsWasSet = False Then
                    showDirectionsWasSet = True
                End If

            End If

            mbaControl.BorderStyle = BorderStyle.FixedSingle
            mbaControl.ReceiveMsg(0)
            ' Runs the Resize logic so the map's width is refitted after its border and content
            ' change.
            frmSmartFind_Resize(Me, New EventArgs)

        Catch ex As Exception
            ' Builds a stop-by-stop message when any stop has a name; otherwise the full exception
            ' text is shown.
            Dim errMsg As String = Me.MapErrorMessage(ex, allNames, bcas, route.WayPoints)
            If String.IsNullOrWhiteSpace(errMsg) Then
                ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Else
                errMsg.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
            End If
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Appends each named stop in waypoint order, with its coordinates when a waypoint exists at
    ''' that index and its multi-line address when known. names always has three entries, but the
    ''' route may have fewer waypoints, which is why the index is checked against the count. Returns
    ''' Nothing when no stop is named or when building the text fails, and the caller then shows the
    ''' raw exception.
    ''' </summary>
    Private Function MapErrorMessage(ByVal exm As Exception, ByVal names() As String, ByVal bcas() As BingCustomerAddress, ByVal wayPoints As List(Of GeoCoordinates)) As String

        Try

            Dim sb As New System.Text.StringBuilder(4096)
            sb.Append(exm.Message)
            Dim hasStops As Boolean = False

            For ctr = names.GetLowerBound(0) To names.GetUpperBound(0)
                If Not String.IsNullOrWhiteSpace(names(ctr)) Then
                    sb.AppendLine()
                    ' The "List of Stops:" header is written only once, before the first named
                    ' stop.
                    If hasStops = False Then
                        hasStops = True
                        sb.AppendLine()
                        sb.AppendLine("List of Stops:")
                    End If
                    sb.AppendLine("************************************************************************")
                    sb.Append("Name: ")
                    sb.Append(names(ctr))
                    If wayPoints.Count > 0 AndAlso ctr < wayPoints.Count AndAlso wayPoints(ctr) IsNot Nothing Then
                        sb.AppendFormat(" ({0})", wayPoints(ctr).ToString)
                    End If
                    If bcas(ctr) IsNot Nothing Then
                        sb.AppendLine()
                        sb.Append(bcas(ctr).FullAddressMultiLine)
                    End If
                End If
            Next

            If hasStops Then
                Return sb.ToString
            End If

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Refills m_cmbSelectedFor with employees (0) or departments (1). Load calls
    ''' FillSelectedFor(0) itself, so the event raised when LoadControls sets the initial index is
    ''' skipped.
    ''' </summary>
    Private Sub m_cmbFor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_cmbFor.SelectedIndexChanged

        Try
            If m_Loaded = False Then Exit Sub
            FillSelectedFor(CType(m_cmbFor.SelectedItem, ComboBoxItem).IntValue)
        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    Private Sub m_txtStartDate_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_txtStartDate.LostFocus

        Try
            ' When the text is not a date, focus is put back in the box so the user corrects it
            ' before moving on.
            If IsDate(m_txtStartDate.Text) = False Then
                MsgBox("Please enter a date.", MsgBoxStyle.Information, "Smart Find™")
                m_txtStartDate.Focus()
            End If
        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    Private Sub btnSmartFindInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSmartFindInfo.Click

        MsgBox(
            "Smart Find™ looks for available time slots adjacent to existing jobs that meet the selected " +
            "criteria.  If no jobs match or no slots are available, no slots will be displayed.  Please " +
            "use the Scheduler Pop-up (Magic Wand) to find the desired time slot in those scenarios.",
            MsgBoxStyle.Information,
            "Smart Find™")

    End Sub

    ''' <summary>
    ''' Enables the one-shot timer; its first tick starts the map page after the form is visible.
    ''' </summary>
    Private Sub frmSmartFindBingAjax_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        mTimer.Enabled = True
    End Sub

    Private Sub mTimer_Tick(sender As Object, e As EventArgs) Handles mTimer.Tick

        ' Disabled first so the 150 ms timer fires only once. Widening the form by 1 px raises
        ' Resize.
        mTimer.Enabled = False
        Me.Width += 1

        Try
            ' Stays True while the page loads. PauseForPageIsInitializing also waits on this flag.
            PageIsInitializing = True

            mbaControl.PreLoadPage()

            Dim tdt As DateTime = Now
            ' Waits at most 15 s and stops as soon as the script reports loaded or a session key
            ' appears. DoEvents keeps the form and the map control processing messages between the
            ' 250 ms sleeps.
            While (Now - tdt).TotalMilliseconds < 15000 AndAlso mbaControl.SRControl.JSIsLoaded = False AndAlso String.IsNullOrWhiteSpace(mbaControl.SRControl.SessionKey)
                Application.DoEvents()
                Thread.Sleep(0)
                Thread.Sleep(250)
            End While

        Finally
            ' Cleared even when loading fails, so later lookups do not wait.
            PageIsInitializing = False
        End Try

    End Sub

    ''' <summary>
    ''' Called by the lookup before it uses the session key. The flag starts True, so a click before
    ''' the first tick also waits. Because the tick's loop pumps messages, a click can run this
    ''' inside that loop; both loops wait on the same conditions, and this one also ends when the
    ''' flag drops. Errors are ignored, and the flag is cleared afterwards.
    ''' </summary>
    Private Sub PauseForPageIsInitializing()
        If PageIsInitializing Then
            Try
                Dim tdt As DateTime = Now
                While PageIsInitializing AndAlso (Now - tdt).TotalMilliseconds < 15000 AndAlso mbaControl.SRControl.JSIsLoaded = False AndAlso String.IsNullOrWhiteSpace(mbaControl.SRControl.SessionKey)
                    Application.DoEvents()
                    Thread.Sleep(250)
                End While
            Catch ex As Exception
            Finally
                PageIsInitializing = False
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
