' Builds the Smart Find form in code and supplies its data helpers. LoadControls lays out the
' inputs, slot list and map in nested tables, using the km/miles and lat/long flags that Load sets
' beforehand. After a slot lookup, GetQuickDistances or GetDrivingDistances fills each row's
' distance columns from the searched customer to the slot's two neighboring customers, swapping
' which column gets which neighbor for "Before Stop" rows. The remaining helpers format mapping
' errors, fill the employee or department list, and choose units and input mode from the
' customer's stored data.
Imports ObraVan.ObraVan.DataClasses
Imports ObraVan.ObraVan.Utilities
Imports System.Text
Imports System.Data.SqlClient
Imports System.Globalization
Imports MiroRia.Data
Imports MapPoint
Imports ObraVan.ObraVan.CustomControls

Namespace ObraVan
Partial Public Class frmSmartFindBingAjax
    Inherits Form

    ''' <summary>
    ''' Parses the customer id. A malformed string makes New Guid throw; the error is shown, and
    ''' SetProperties is skipped.
    ''' </summary>
    Public Sub New(ByVal pCustomerGuid As String)

        Try
            m_CustomerId = New Guid(pCustomerGuid)
            SetProperties()
        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    Public Sub New()

        Try
            SetProperties()
        Catch ex As Exception
            ex.ToString.MsgBox(MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try

    End Sub

    Public Sub SetProperties()

        Me.Text = "Smart Find™"
        Icon = ApplicationIcon
        FormBorderStyle = FormBorderStyle.Sizable
        Font = New Drawing.Font("Calibri", 11)
        BackColor = Color.White
        Size = New Drawing.Size(1010, 720)
        MinimumSize = New Drawing.Size(800, 600)
        StartPosition = FormStartPosition.CenterScreen

    End Sub

    ''' <summary>
    ''' Creates and places every control. tblTop stacks the banner (an auto-size row) over m_tblMain
    ''' (the remaining height). Layout is suspended while controls are added and resumed in Finally,
    ''' even when building fails.
    ''' </summary>
    Private Sub LoadControls()
        Dim tblTop As TableLayoutPanel = Nothing
        Try
            SuspendLayout()

            With mToolTip
                .AutoPopDelay = 5000
                .InitialDelay = 1000
                .ReshowDelay = 500
                .ShowAlways = True
            End With

            tblTop = New TableLayoutPanel()
            With tblTop
                .SuspendLayout()
                .RowCount = 2
                .ColumnCount = 1
                .Margin = New Padding(0, 0, 0, 15)
                .Padding = New Padding(0)
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            End With

            Me.Controls.Add(tblTop)
            tblTop.Dock = DockStyle.Fill

            m_TopNav.Margin = New Padding(0)
            tblTop.Controls.Add(m_TopNav, 0, 0)
            m_TopNav.Dock = DockStyle.Top

            ' Grid layout: column 0 is a 15 px indent under the spanning "Step" headings, column 1
            ' holds labels, column 2 holds inputs, column 3 is a 10 px gap, and column 4 holds the
            ' map, which takes all remaining width. Of the 14 rows, only row 12 (the slot list) is
            ' percentage-sized, so it absorbs the spare height.
            With m_tblMain
                .RowCount = 14
                .ColumnCount = 5
                .Margin = New Padding(8)
                .Padding = New Padding(2)
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .RowStyles.Add(New RowStyle(SizeType.Percent, 100))
                .RowStyles.Add(New RowStyle(SizeType.AutoSize))
                .ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 15))
                .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                .ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 10))
                .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
                .BackColor = Color.Transparent
                .AutoSizeMode = AutoSizeMode.GrowAndShrink
                .AutoSize = True
            End With

            tblTop.Controls.Add(m_tblMain, 0, 1)
            m_tblMain.Dock = DockStyle.Fill

            Dim lblHead As New Label
            With lblHead
                .Font = New Font(Font, FontStyle.Bold)
                .Text = "Step 1:"
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
            End With
            m_tblMain.Controls.Add(lblHead, 0, 0)
            m_tblMain.SetColumnSpan(lblHead, 3)

            Dim padLabel As New Padding(0, 5, 0, 0)

            lblHead = New Label
            With lblHead
                .Text = "Find"
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
                .Anchor = AnchorStyles.Left
                .Padding = padLabel
            End With
            m_tblMain.Controls.Add(lblHead, 1, 1)

            With m_cmbTimeSlot
                .Font = New Font("Calibri", 10)
                .DropDownStyle = ComboBoxStyle.DropDownList
                ' IntValue is the slot length in minutes and is sent as @slotminutes; for example,
                ' "1 1/4 Hours" is 75.
                .Items.Add(New ComboBoxItem("1/12 Hour", 5))
                .Items.Add(New ComboBoxItem("1/6 Hour", 10))
                .Items.Add(New ComboBoxItem("1/4 Hour", 15))
                .Items.Add(New ComboBoxItem("1/2 Hour", 30))
                .Items.Add(New ComboBoxItem("3/4 Hour", 45))
                .Items.Add(New ComboBoxItem("1 Hour", 60))
                .Items.Add(New ComboBoxItem("1 1/4 Hours", 75))
                .Items.Add(New ComboBoxItem("1 1/2 Hours", 90))
                .Items.Add(New ComboBoxItem("1 3/4 Hours", 105))
                .Items.Add(New ComboBoxItem("2 Hours", 120))
                .Items.Add(New ComboBoxItem("3 Hours", 180))
                .Items.Add(New ComboBoxItem("4 Hours", 240))
                .Items.Add(New ComboBoxItem("5 Hours", 300))
                .Items.Add(New ComboBoxItem("6 Hours", 360))
                .Items.Add(New ComboBoxItem("7 Hours", 420))
                .Items.Add(New ComboBoxItem("8 Hours", 480))
                ' Index 3 is "1/2 Hour", that is 30 minutes.
                .SelectedIndex = 3
                .Cursor = Cursors.Hand
            End With
            m_tblMain.Controls.Add(m_cmbTimeSlot, 2, 1)
            m_cmbTimeSlot.Dock = DockStyle.Fill

            lblHead = New Label
            With lblHead
                .Text = "In the next"
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
                .Anchor = AnchorStyles.Left
                .Padding = padLabel
            End With
            m_tblMain.Controls.Add(lblHead, 1, 2)

            With m_cmbTimeRange
                .Font = New Font("Calibri", 10)
                .DropDownStyle = ComboBoxStyle.DropDownList
                ' Fourteen entries with IntValue 1–14 days, labelled "1 Day", "2 Days" and so on.
                ' Index 6 selects 7 days.
                For ctr As Integer = 1 To 14
                    .Items.Add(New ComboBoxItem(ctr.ToString & IIf(ctr = 1, " Day", " Days"), ctr))
                Next
                .SelectedIndex = 6
                .Cursor = Cursors.Hand
            End With
            m_tblMain.Controls.Add(m_cmbTimeRange, 2, 2)
            m_cmbTimeRange.Dock = DockStyle.Fill

            lblHead = New Label
            With lblHead
                .Text = "Starting on"
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
                .Anchor = AnchorStyles.Left
                .Padding = padLabel
            End With
            m_tblMain.Controls.Add(lblHead, 1, 3)

            With m_txtStartDate
                .Width = 440
            End With
            m_tblMain.Controls.Add(m_txtStartDate, 2, 3)
            m_txtStartDate.Dock = DockStyle.Top
            ' Defaults to today's date as text, which the lookup later parses with CDate.
            m_txtStartDate.Text = Today

            lblHead = New Label
            With lblHead
                .Text = "For"
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
                .Padding = padLabel
            End With
            m_tblMain.Controls.Add(lblHead, 1, 4)

            With m_cmbFor
                .Font = New Font("Calibri", 10)
                .DropDownStyle = ComboBoxStyle.DropDownList
                ' IntValue 0 or 1 is the mode that both the lookup and FillSelectedFor switch on.
                .Items.Add(New ComboBoxItem("For Employee", 0))
                .Items.Add(New ComboBoxItem("For Department", 1))
                .SelectedIndex = 0
                .Cursor = Cursors.Hand
            End With
            m_tblMain.Controls.Add(m_cmbFor, 2, 4)
            m_cmbFor.Dock = DockStyle.Fill

            With m_cmbSelectedFor
                .Font = New Font("Calibri", 10)
                .DropDownStyle = ComboBoxStyle.DropDownList
                ' Filled directly here because m_cmbFor's SelectedIndexChanged handler does
                ' nothing until m_Loaded is set.
                FillSelectedFor(0)
                .Margin = New Padding(3, 3, 3, 15)
                .Cursor = Cursors.Hand
            End With
            m_tblMain.Controls.Add(m_cmbSelectedFor, 2, 5)
            m_cmbSelectedFor.Dock = DockStyle.Fill

            lblHead = New Label
            With lblHead
                Dim caption As String = "For address"
                ' The caption follows m_isLatLong, which LatLongOrAddress has already set.
                If m_isLatLong Then caption = "For lat/long"
                .Text = caption
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
                .Anchor = AnchorStyles.Left
                .Padding = padLabel
            End With
            m_tblMain.Controls.Add(lblHead, 1, 6)

            ' Only the boxes for the current mode are added to the grid; the other mode's text
            ' boxes exist but are never shown.
            If m_isLatLong Then
                With m_txtLat
                    .Width = 346
                End With
                m_tblMain.Controls.Add(m_txtLat, 2, 6)
                m_txtLat.Dock = DockStyle.Top

                With m_txtLong
                    .Width = 346
                End With
                m_tblMain.Controls.Add(m_txtLong, 2, 7)
                m_txtLong.Dock = DockStyle.Top
            Else
                With m_txtAddress
                    .Width = 346
                End With
                m_tblMain.Controls.Add(m_txtAddress, 2, 6)
                m_txtAddress.Dock = DockStyle.Top

                ' City stretches in the percentage column, while state (30 px) and zip (60 px) sit
                ' beside it in auto-size columns.
                Dim tblCSZ As New TableLayoutPanel
                With tblCSZ
                    .RowCount = 1
                    .ColumnCount = 3
                    .Margin = New Padding(0, 0, 0, 15)
                    .Padding = New Padding(0)
                    With tblCSZ
                        .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
                        .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                        .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                        .AutoSize = True
                    End With
                End With
                m_tblMain.Controls.Add(tblCSZ, 2, 7)
                tblCSZ.Dock = DockStyle.Top

                tblCSZ.Controls.Add(m_txtCity, 0, 0)
                m_txtCity.Dock = DockStyle.Top

                With m_txtState
                    .Width = 30
                End With
                tblCSZ.Controls.Add(m_txtState, 1, 0)

                With m_txtZip
                    .Width = 60
                End With
                tblCSZ.Controls.Add(m_txtZip, 2, 0)
            End If

            ' Both radio buttons have m_tblMain as their parent, so WinForms keeps them mutually
            ' exclusive. Line-of-sight (the default) sets @getdistance and selects
            ' GetQuickDistances.
            With m_radQuickMileage
                .TextAlign = ContentAlignment.MiddleRight
                .Text = "Mileage based on line of sight (fast)."
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
                .Checked = True
                .Cursor = Cursors.Hand
            End With
            m_tblMain.Controls.Add(m_radQuickMileage, 2, 8)

            With m_radActualMileage
                .TextAlign = ContentAlignment.MiddleRight
                .Text = "Actual drive time and mileage."
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
                .Margin = New Padding(3, 3, 3, 12)
                .Cursor = Cursors.Hand
            End With
            m_tblMain.Controls.Add(m_radActualMileage, 2, 9)

            With m_btnLookupSlots
                .Text = "Lookup Available Slots"
                .AutoSize = True
                .Margin = New Padding(3, 3, 3, 12)
                .BackColor = SystemColors.Control
                .UseVisualStyleBackColor = True
                .Cursor = Cursors.Hand
            End With
            mToolTip.SetToolTip(m_btnLookupSlots, "Find available time slots adjacent to existing jobs.")

            ' Places the lookup button and the help button on one row, with the lookup button
            ' stretching.
            Dim tblBtnLookup As New TableLayoutPanel
            With tblBtnLookup
                .RowCount = 1
                .ColumnCount = 2
                .Margin = New Padding(0, 0, 0, 15)
                .Padding = New Padding(0)
                With tblBtnLookup
                    .ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
                    .ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                    .AutoSize = True
                End With
            End With
            m_tblMain.Controls.Add(tblBtnLookup, 2, 10)
            tblBtnLookup.Dock = DockStyle.Top

            tblBtnLookup.Controls.Add(m_btnLookupSlots, 0, 0)
            m_btnLookupSlots.Dock = DockStyle.Top

            With btnSmartFindInfo
                .Size = New Drawing.Size(28, 28)
                .Image = Get_Resource_Bitmap("help-resized.png")
                .BackColor = SystemColors.Control
                .UseVisualStyleBackColor = True
                .Cursor = Cursors.Help
                .TabStop = False
            End With
            tblBtnLookup.Controls.Add(btnSmartFindInfo, 1, 0)
            btnSmartFindInfo.Dock = DockStyle.Top

            lblHead = New Label
            With lblHead
                .Font = New Font(Font, FontStyle.Bold)
                .Text = "Step 2:  Available Slots"
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
            End With
            m_tblMain.Controls.Add(lblHead, 0, 11)
            m_tblMain.SetColumnSpan(lblHead, 3)

            ' Starts disabled until the first lookup. The nine columns match the subitems the
            ' lookup adds: indexes 5–6 and 7–8 are the distance/minute pairs that the selection
            ' handler overwrites. The distance headers read Km or Miles from m_isKm, so that flag
            ' must be set before this runs.
            With m_lvTimeSlots
                .Enabled = False
                .View = View.Details
                .FullRowSelect = True
                .MultiSelect = False
                .LabelEdit = False
                .ListViewItemSorter = m_ListViewSorter
                .Columns.Add("Day", 40, HorizontalAlignment.Left)
                .Columns.Add("Date", 78, HorizontalAlignment.Right)
                .Columns.Add("Start", 57, HorizontalAlignment.Right)
                .Columns.Add("End", 57, HorizontalAlignment.Right)
                .Columns.Add("Employee", 80, HorizontalAlignment.Left)
                If m_isKm Then
                    .Columns.Add("Km", 48, HorizontalAlignment.Right)
                Else
                    .Columns.Add("Miles", 48, HorizontalAlignment.Right)
                End If
                .Columns.Add("Mins", 46, HorizontalAlignment.Right)
                If m_isKm Then
                    .Columns.Add("Km", 48, HorizontalAlignment.Right)
                Else
                    .Columns.Add("Miles", 48, HorizontalAlignment.Right)
                End If
                .Columns.Add("Mins", 46, HorizontalAlignment.Right)
            End With
            m_tblMain.Controls.Add(m_lvTimeSlots, 1, 12)
            m_tblMain.SetColumnSpan(m_lvTimeSlots, 2)
            m_lvTimeSlots.Dock = DockStyle.Fill
            ' Keeps the selected row highlighted after focus moves elsewhere, such as to the map.
            m_lvTimeSlots.HideSelection = False

            With m_btnUseSlot
                .Text = "Use Selected Time Slot"
                .AutoSize = True
                .BackColor = SystemColors.Control
                .UseVisualStyleBackColor = True
                .Enabled = False
                .Cursor = Cursors.Hand
            End With
            m_tblMain.Controls.Add(m_btnUseSlot, 1, 13)
            m_tblMain.SetColumnSpan(m_btnUseSlot, 2)
            m_btnUseSlot.Dock = DockStyle.Top

            lblHead = New Label
            With lblHead
                .Font = New Font(Font, FontStyle.Bold)
                .Text = "Map"
                .ForeColor = CustomColors.LabelColor
                .AutoSize = True
            End With
            m_tblMain.Controls.Add(lblHead, 4, 0)

            ' The map spans rows 1–13 of column 4, so it runs alongside all the inputs and the
            ' list.
            m_tblMain.Controls.Add(mbaControl, 4, 1)
            m_tblMain.SetRowSpan(mbaControl, 13)
            mbaControl.Dock = DockStyle.Fill
            mbaControl.CollapseStops(True)
            mbaControl.ControlName = "Smart Find"

        Finally
            ' Only tblTop had its layout suspended. It can still be Nothing if its creation
            ' failed, hence the check.
            If tblTop IsNot Nothing Then tblTop.ResumeLayout(False)
            ResumeLayout(False)
        End Try

    End Sub

    ''' <summary>
    ''' Used in address mode. Selecting a slot later requires all four boxes to be non-empty.
    ''' </summary>
    Private Sub GetCustomerAddress()

        m_txtAddress.Text = mCustomer.AddressLine
        m_txtCity.Text = mCustomer.CSCity
        m_txtState.Text = mCustomer.CSState
        m_txtZip.Text = mCustomer.CSPostalCode

    End Sub

    ''' <summary>
    ''' Fills straight-line distances from the start point (the searched customer) to each row's
    ''' neighbors by evaluating dbo.fnGpsDistanceBetweenPoints per pair; the minutes columns are
    ''' left untouched. The result is treated as miles: -1 leaves the column as the procedure
    ''' returned it, and other values are multiplied by 1.609344 when showing km (10 → 16.09344).
    ''' </summary>
    Private Sub GetQuickDistances(ByVal pDb As Database, ByVal pTbl As DataTable, ByVal pStartLon As Decimal, ByVal pStartLat As Decimal)

        For Each tblRow As DataRow In pTbl.Rows
            ' "After Stop" rows put the AvailCustomerId distance in the Avail column and the
            ' NextCustomerId distance in the Next column, while "Before Stop" rows swap them. A
            ' row with no next customer gets 0 in that neighbor's column, and rows with any other
            ' SlotType are not changed.
            Select Case tblRow("SlotType")
                Case "After Stop"
                    Dim custB As GeoCoordinates = MyBing.CustomerGeocode(New Guid(tblRow("AvailCustomerId").ToString), False, mbaControl.SRControl.SessionKey)

                    If custB IsNot Nothing Then
                        ' Coordinates are written with the invariant culture so the SQL text
                        ' always uses "." as the decimal separator. Each point is passed latitude
                        ' first.
                        Dim commandText As String = "select dbo.fnGpsDistanceBetweenPoints(" & pStartLat.ToString(CultureInfo.InvariantCulture) & ", " & pStartLon.ToString(CultureInfo.InvariantCulture) & ", " & custB.Latitude.ToString(CultureInfo.InvariantCulture) & ", " & custB.Longitude.ToString(CultureInfo.InvariantCulture) & ")"
                        Dim dist As Decimal = pDb.Execute_Scalar_Decimal(commandText)
                        If dist <> -1 Then
                            If m_isKm Then dist = dist * 1.609344
                            tblRow("AvailMilesToTarget") = dist
                        End If
                    End If

                    If IsDBNull(tblRow("NextCustomerId")) = False Then
                        Dim custA As GeoCoordinates = MyBing.CustomerGeocode(New Guid(tblRow("NextCustomerId").ToString), False, mbaControl.SRControl.SessionKey)

                        If custA IsNot Nothing Then
                            Dim commandText As String = "select dbo.fnGpsDistanceBetweenPoints(" & pStartLat.ToString(CultureInfo.InvariantCulture) & ", " & pStartLon.ToString(CultureInfo.InvariantCulture) & ", " & custA.Latitude.ToString(CultureInfo.InvariantCulture) & ", " & custA.Longitude.ToString(CultureInfo.InvariantCulture) & ")"
                            Dim dist As Decimal = pDb.Execute_Scalar_Decimal(commandText)
                            If dist <> -1 Then
                                If m_isKm Then dist = dist * 1.609344
                                tblRow("NextMilesToTarget") = dist
                            End If
                        End If
                    Else
                        tblRow("NextMilesToTarget") = 0
                    End If

                Case "Before Stop"
                    Dim custB As GeoCoordinates = MyBing.CustomerGeocode(New Guid(tblRow("AvailCustomerId").ToString), False, mbaControl.SRControl.SessionKey)

                    If custB IsNot Nothing Then
                        Dim commandText As String = "select dbo.fnGpsDistanceBetweenPoints(" & pStartLat.ToString(CultureInfo.InvariantCulture) & ", " & pStartLon.ToString(CultureInfo.InvariantCulture) & ", " & custB.Latitude.ToString(CultureInfo.InvariantCulture) & ", " & custB.Longitude.ToString(CultureInfo.InvariantCulture) & ")"
                        Dim dist As Decimal = pDb.Execute_Scalar_Decimal(commandText)
                        If dist <> -1 Then
                            If m_isKm Then dist = dist * 1.609344
                            tblRow("NextMilesToTarget") = dist
                        End If
                    End If

                    If IsDBNull(tblRow("NextCustomerId")) = False Then
                        Dim custA As GeoCoordinates = MyBing.CustomerGeocode(New Guid(tblRow("NextCustomerId").ToString), False, mbaControl.SRControl.SessionKey)

                        If custA IsNot Nothing Then
                            Dim commandText As String = "select dbo.fnGpsDistanceBetweenPoints(" & pStartLat.ToString(CultureInfo.InvariantCulture) & ", " & pStartLon.ToString(CultureInfo.InvariantCulture) & ", " & custA.Latitude.ToString(CultureInfo.InvariantCulture) & ", " & custA.Longitude.ToString(CultureInfo.InvariantCulture) & ")"
                            Dim dist As Decimal = pDb.Execute_Scalar_Decimal(commandText)
                            If dist <> -1 Then
                                If m_isKm Then dist = dist * 1.609344
                                tblRow("AvailMilesToTarget") = dist
                            End If
                        End If
                    Else
                        tblRow("AvailMilesToTarget") = 0
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Fills driving distance and minutes for each neighbor using one route that always starts at
    ''' the searched customer. Each neighbor is appended as waypoint 1 and the route is computed, so
    ''' leg 0 is start → neighbor; RemoveAfter(0) then trims the route back to the start for the
    ''' next neighbor. Results are already in the route's km or mi units, so no conversion is
    ''' applied. Column placement matches GetQuickDistances, including the swap for "Before Stop".
    ''' </summary>
    Private Sub GetDrivingDistances(ByVal db As Database, ByVal tbl As DataTable, ByVal startCust As Customer)

        Dim route As New BingRoute(IIf(m_isKm, "km", "mi"), "excludeItinerary")
        route.AddWayPoint(startCust.GeoData.Latitude, startCust.GeoData.Longitude)

        Dim custA As Customer = Nothing
        Dim custB As Customer = Nothing

        Try
            For Each tblRow As DataRow In tbl.Rows
                ' Reset per row so that an error message names only the current row's customers.
                custA = Nothing
                custB = Nothing
                Select Case tblRow("SlotType")
                    Case "After Stop"
                        ' custA receives through ByRef the customer geocoded first in each case
                        ' (AvailCustomerId here, NextCustomerId for "Before Stop"), and custB
                        ' receives the second.
                        Dim cust As GeoCoordinates = MyBing.CustomerGeocode(New Guid(tblRow("AvailCustomerId").ToString), custA, False, mbaControl.SRControl.SessionKey)
                        If cust IsNot Nothing Then
                            route.AddWayPoint(cust)
                            Dim data As List(Of DrivingResults) = route(mbaControl.SRControl.SessionKey)
                            If data IsNot Nothing Then

                                If data.Count >= 1 Then
                                    tblRow("AvailMilesToTarget") = data(0).DrivingMiles
                                    tblRow("AvailMinsToTarget") = data(0).DrivingMinutes
                                End If

                            End If
                            route.RemoveAfter(0)

                        End If

                        If IsDBNull(tblRow("NextCustomerId")) = False Then

                            Dim cust2 As GeoCoordinates = MyBing.CustomerGeocode(New Guid(tblRow("NextCustomerId").ToString), custB, False, mbaControl.SRControl.SessionKey)
                            If cust2 IsNot Nothing Then
                                route.AddWayPoint(cust2)
                                Dim data As List(Of DrivingResults) = route(mbaControl.SRControl.SessionKey)
                                If data IsNot Nothing Then

                                    If data.Count >= 1 Then
                                        tblRow("NextMilesToTarget") = data(0).DrivingMiles
                                        tblRow("NextMinsToTarget") = data(0).DrivingMinutes
                                    End If

                                End If
                                route.RemoveAfter(0)

                            End If

                        End If


                    Case "Before Stop"

                        If IsDBNull(tblRow("NextCustomerId")) = False Then
                            Dim cust2 As GeoCoordinates = MyBing.CustomerGeocode(New Guid(tblRow("NextCustomerId").ToString), custA, False, mbaControl.SRControl.SessionKey)

                            If cust2 IsNot Nothing Then
                                route.AddWayPoint(cust2)
                                Dim data As List(Of DrivingResults) = route(mbaControl.SRControl.SessionKey)
                                If data IsNot Nothing Then

                                    If data.Count >= 1 Then
                                        tblRow("AvailMilesToTarget") = data(0).DrivingMiles
                                        tblRow("AvailMinsToTarget") = data(0).DrivingMinutes
                                    End If

                                End If
                                route.RemoveAfter(0)

                            End If
                        End If

                        Dim cust As GeoCoordinates = MyBing.CustomerGeocode(New Guid(tblRow("AvailCustomerId").ToString), custB, False, mbaControl.SRControl.SessionKey)
                        If cust IsNot Nothing Then
                            route.AddWayPoint(cust)
                            Dim data As List(Of DrivingResults) = route(mbaControl.SRControl.SessionKey)
                            If data IsNot Nothing Then

                                If data.Count >= 1 Then
                                    tblRow("NextMilesToTarget") = data(0).DrivingMiles
                                    tblRow("NextMinsToTarget") = data(0).DrivingMinutes
                                End If

                            End If
                            route.RemoveAfter(0)
                        End If

                End Select
            Next
        Catch ex As SSException
            ' An SSException from a route call is rethrown with the start customer and the current
            ' row's customers listed. Other exceptions pass through unchanged, and the lookup's
            ' Catch shows them.
            Throw New SSException(MapErrorMessage(ex, startCust, custA, custB))
        End Try

    End Sub

    ''' <summary>
    ''' Builds the message for driving-route failures: the original message, then a starred block
    ''' for each non-null customer in the order start, custA, custB, then a closing starred line.
    ''' Errors while building are ignored, and whatever text exists is returned, so the new
    ''' SSException always gets a message.
    ''' </summary>
    Private Function MapErrorMessage(ByVal sex As SSException, ByVal startCust As Customer, ByVal custA As Customer, ByVal custB As Customer) As String

        Dim sb As New StringBuilder(2048)

        Try
            sb.AppendLine(sex.Message)
            sb.AppendLine()
            sb.Append("List of Stops:")
            MapErrorMessageAddCustInfo(sb, startCust)
            MapErrorMessageAddCustInfo(sb, custA)
            MapErrorMessageAddCustInfo(sb, custB)
            sb.AppendLine()
            sb.Append("************************************************************************")

        Catch ex As Exception

        End Try

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Appends one stop: its name with its stored coordinates, then its multi-line service address.
    ''' A null customer adds nothing.
    ''' </summary>
    Private Sub MapErrorMessageAddCustInfo(ByVal sb As StringBuilder, ByVal cust As Customer)

        If cust IsNot Nothing Then
            Dim bcaLines As New BingCustomerAddress(cust.ServiceAddress)
            Dim geoData As New GeoCoordinates With {.Latitude = cust.GeoData.Latitude, .Longitude = cust.GeoData.Longitude}

            sb.AppendLine()
            sb.AppendLine("************************************************************************")
            sb.AppendFormat("Name: {0} ({1})", cust.CName, geoData("address cannot be mapped"))
            sb.AppendLine()
            sb.Append(bcaLines.FullAddressMultiLine)

        End If

    End Sub

    ''' <summary>
    ''' Loads the second "For" list. Type 0 loads active users (IntValue = UserId, text = UInitial);
    ''' type 1 loads each distinct non-null department (IntValue 0, and the lookup sends the text).
    ''' Any other type exits after clearing, leaving the list empty.
    ''' </summary>
    Private Sub FillSelectedFor(ByVal pType As Integer)

        Dim cmb As ComboBox = m_cmbSelectedFor

        cmb.Items.Clear()
        ' Sorting is on while loading so the entries come out alphabetical. It is turned off
        ' before the "<All …>" entry is inserted, so that entry stays at index 0, which the lookup
        ' treats as "all".
        cmb.Sorted = True
        Dim cmd As String = Nothing
        Select Case pType
            Case 0 'employee
                cmd = "SELECT UserId, UInitial FROM tblUser WHERE UIsActive = -1"
            Case 1 'department
                cmd = "SELECT UDepartment FROM tblUser WHERE UDepartment IS NOT NULL GROUP BY UDepartment"
            Case Else
                Exit Sub
        End Select


        Using db As Database = Get_Database()
            Using tbl As DataTable = db.Execute_DataTable(cmd)
                For Each row As DataRow In tbl.Rows
                    Select Case pType
                        Case 0
                            cmb.Items.Add(New ComboBoxItem(row("UInitial").ToString, CInt(row("UserId"))))
                        Case 1
                            cmb.Items.Add(New ComboBoxItem(row("UDepartment").ToString, 0))
                    End Select
                Next
            End Using
        End Using

        ' Must come before the Insert below, so the inserted entry is not re-sorted away from
        ' index 0.
        cmb.Sorted = False

        Select Case pType
            Case 0
                cmb.Items.Insert(0, New ComboBoxItem("<All Available Employees>", 0))
            Case 1
                cmb.Items.Insert(0, New ComboBoxItem("<All Available Departments>", 0))
        End Select
        cmb.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Chooses lat/long mode when the customer has a nonzero stored longitude. Otherwise the flag
    ''' keeps its False default, and the form uses address fields.
    ''' </summary>
    Private Sub LatLongOrAddress()
        If mCustomer.CLongitude <> 0 Then
            m_isLatLong = True
        End If

    End Sub

    ''' <summary>
    ''' The stored coordinates are converted implicitly to text; the selection handler later parses
    ''' them back with CDec.
    ''' </summary>
    Private Sub GetCustomerLatLong()

        m_txtLat.Text = mCustomer.CLatitude
        m_txtLong.Text = mCustomer.CLongitude

    End Sub

    ''' <summary>
    ''' Uses km when the fourth character of the service postal code is a space, as in "A1B 2C3". A
    ''' code such as "12345", or one shorter than four characters, leaves miles.
    ''' </summary>
    Private Sub KmOrMiles()

        If Mid(mCustomer.ServiceAddress.PostalCode, 4, 1) = " " Then m_isKm = True

    End Sub
End Class
End Namespace
