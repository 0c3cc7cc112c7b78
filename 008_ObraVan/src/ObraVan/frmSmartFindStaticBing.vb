Imports System.Data.SqlClient
Imports System.Globalization

Namespace ObraVan

''' <summary>
''' Windows form that searches for open schedule slots near one customer and books the chosen slot
''' onto that customer. The Load handler decides the units and the input mode, builds the controls,
''' then fills in the start location. Lookup runs the stored procedure and fills the list with
''' distances. Selecting a row draws a route on the embedded map and refreshes that row's figures.
''' Use Selected Time Slot saves the slot and closes the form.
''' </summary>
Public Class frmSmartFindStaticBing : Inherits Form

#Region "    Class Variables"

    ''' <summary>
    ''' Inner grid of five columns and fourteen rows that holds every Step 1 and Step 2 control on
    ''' the left and the map on the right; LoadControls puts it in the second row of an outer
    ''' layout, below the banner.
    ''' </summary>
    Private m_tblMain As New TableLayoutPanel
    ''' <summary>
    ''' Banner control, declared WithEvents so its CloseClicked event can close the form.
    ''' </summary>
    Private WithEvents m_TopNav As New topNav
    Private m_cmbTimeSlot As New ComboBox
    Private m_cmbTimeRange As New ComboBox
    ''' <summary>
    ''' Chooses employee (IntValue 0) or department (IntValue 1); changing it refills
    ''' m_cmbSelectedFor once the form has loaded.
    ''' </summary>
    Private WithEvents m_cmbFor As New ComboBox
    ''' <summary>
    ''' Holds the employees or departments, with a catch-all entry kept at index 0.
    ''' </summary>
    Private m_cmbSelectedFor As New ComboBox
    ''' <summary>
    ''' The address, city, state and zip boxes are placed and filled only in address mode; in
    ''' lat/long mode they stay off the form and empty.
    ''' </summary>
    Private m_txtAddress As New TextBox
    Private m_txtCity As New TextBox
    Private m_txtState As New TextBox
    Private m_txtZip As New TextBox
    Private m_radQuickMileage As New RadioButton
    Private m_radActualMileage As New RadioButton
    Private WithEvents m_btnLookupSlots As New Button
    ''' <summary>
    ''' Results list; each item's Tag holds its row's DataList, which the selection handler and the
    ''' Use handler read back.
    ''' </summary>
    Private WithEvents m_lvTimeSlots As New ListView
    Private WithEvents m_btnUseSlot As New Button
    ''' <summary>
    ''' Start date typed as text; the lookup converts it with CDate.
    ''' </summary>
    Private WithEvents m_txtStartDate As New TextBox
    ''' <summary>
    ''' Latitude and longitude boxes, used instead of the address boxes when the customer already
    ''' has coordinates.
    ''' </summary>
    Private WithEvents m_txtLat As New TextBox
    Private WithEvents m_txtLong As New TextBox
    ''' <summary>
    ''' Embedded browser that shows the map image URLs built by MyBing and BingRoute.
    ''' </summary>
    Private mBrowser As New WebBrowser
    ''' <summary>
    ''' True when the customer's postal code has a space as its fourth character. It switches the
    ''' column headers to Km, converts quick distances and requests routes in km. It must be set
    ''' before LoadControls builds the columns.
    ''' </summary>
    Private m_isKm As Boolean = False
    ''' <summary>
    ''' True when the customer record has a non-zero longitude. It decides which start-location
    ''' inputs LoadControls creates and how the selection handler finds the start point, so it must
    ''' be set before LoadControls.
    ''' </summary>
    Private m_isLatLong As Boolean = False
    ''' <summary>
    ''' Sorter shared between the list and the column-click handler, which changes its column and
    ''' order.
    ''' </summary>
    Private m_ListViewSorter As New ListViewSorter
    ''' <summary>
    ''' Guid.Empty unless the string constructor sets it; several methods return early when it is
    ''' empty.
    ''' </summary>
    Private m_CustomerId As New Guid
    ''' <summary>
    ''' Stays False until the Load handler finishes, so handlers raised during construction and
    ''' control setup (Resize, combo and list selection changes) do nothing.
    ''' </summary>
    Private m_Loaded As Boolean = False

#End Region

#Region "    Constructor"

    ''' <summary>
    ''' The string must parse as a Guid; otherwise the Guid constructor throws before the form is
    ''' built.
    ''' </summary>
    Sub New(ByVal pCustomerGuid As String)
        m_CustomerId = New Guid(pCustomerGuid)
        SetProperties()
    End Sub

    ''' <summary>
    ''' Leaves m_CustomerId as Guid.Empty, so filling in the customer's address or coordinates is
    ''' skipped.
    ''' </summary>
    Sub New()
        SetProperties()
    End Sub

#End Region

#Region "    Private Methods"

    ''' <summary>
    ''' Sets only form-level appearance; the controls are built later in the Load handler. Setting
    ''' Size here raises Resize before the map browser has a parent, which is why the Resize handler
    ''' checks m_Loaded.
    ''' </summary>
    Public Sub SetProperties()
        Text = "Smart Find™"
        Icon = My.ApplicationIcon
        FormBorderStyle = FormBorderStyle.Sizable
        Font = New Font("Calibri", 11)
        BackColor = Color.White
        Size = New Size(1010, 720)
        MinimumSize = New System.Drawing.Size(800, 600)
        StartPosition = FormStartPosition.CenterScreen
    End Sub

    ''' <summary>
    ''' Builds the whole UI: an outer two-row layout with the banner on top, then the grid. It reads
    ''' m_isKm and m_isLatLong, so Load must call KmOrMiles and LatLongOrAddress first. It ends by
    ''' pointing the map at a starting view.
    ''' </summary>
    Private Sub LoadControls()
        Dim tblMainLayout As New TableLayoutPanel

        'TableLayout for menu to go across the top and main table to fill rest
        With tblMainLayout
            ' Row 0 sizes itself to the banner's height and row 1 takes the remaining space for
            ' the grid.
            .RowCount = 2
            .ColumnCount = 1
            .Margin = New Padding(0, 0, 0, 15)
            .Padding = New Padding(0)
            With .RowStyles
                .Add(New RowStyle(SizeType.AutoSize))
                .Add(New RowStyle(SizeType.Percent, 100))
            End With
        End With
        Controls.Add(tblMainLayout)
        tblMainLayout.Dock = DockStyle.Fill


        'Add the Top Nav
        m_TopNav.Margin = New Padding(0)
        tblMainLayout.Controls.Add(m_TopNav, 0, 0)
        m_TopNav.Dock = DockStyle.Top

        ' 1st column is 15 wide
        With m_tblMain
            ' Column 0 is a fixed 15-px indent used by the bold step labels, column 1 holds
            ' captions, column 2 holds inputs, column 3 is a 10-px gap and column 4 stretches to
            ' fill with the map.
            .RowCount = 14
            .ColumnCount = 5
            .Margin = New Padding(8)
            .Padding = New Padding(2)
            With .RowStyles
                .Add(New RowStyle(SizeType.AutoSize)) 'Step 1
                .Add(New RowStyle(SizeType.AutoSize)) 'Find 1/2 hour actual distance
                .Add(New RowStyle(SizeType.AutoSize)) 'In the next 7 days
                .Add(New RowStyle(SizeType.AutoSize)) 'Starting in on
                .Add(New RowStyle(SizeType.AutoSize)) 'For
                .Add(New RowStyle(SizeType.AutoSize)) 'Employee
                .Add(New RowStyle(SizeType.AutoSize)) 'Address
                .Add(New RowStyle(SizeType.AutoSize)) 'City/State/Zip
                .Add(New RowStyle(SizeType.AutoSize)) 'Quick
                .Add(New RowStyle(SizeType.AutoSize)) 'Actual 
                .Add(New RowStyle(SizeType.AutoSize)) 'Button
                .Add(New RowStyle(SizeType.AutoSize)) 'Step 2
                ' Only the slot list's row is sized by percentage, so it absorbs all extra height
                ' when the form grows.
                .Add(New RowStyle(SizeType.Percent, 100)) 'Available Slots
                .Add(New RowStyle(SizeType.AutoSize)) 'Button
            End With
            With .ColumnStyles
                .Add(New ColumnStyle(SizeType.Absolute, 15))
                .Add(New ColumnStyle(SizeType.AutoSize))
                .Add(New ColumnStyle(SizeType.AutoSize))
                .Add(New ColumnStyle(SizeType.Absolute, 10))
                .Add(New ColumnStyle(SizeType.Percent, 100))
            End With
            .BackColor = Color.Transparent
            .AutoSizeMode = AutoSizeMode.GrowAndShrink
            .AutoSize = True
        End With
        tblMainLayout.Controls.Add(m_tblMain, 0, 1)
        m_tblMain.Dock = DockStyle.Fill

        ' Step 1
        Dim mLabel As New Label
        With mLabel
            .Font = New Font(Font, FontStyle.Bold)
            .Text = "Step 1:"
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
        End With
        m_tblMain.Controls.Add(mLabel, 0, 0)
        ' Spanning columns 0 to 2 lets the step heading start at the indent without widening
        ' column 1.
        m_tblMain.SetColumnSpan(mLabel, 3)
        ' Top padding of 5 shared by the caption labels, so their text lines up with the inputs
        ' beside them.
        Dim mSpacer As New Padding(0, 5, 0, 0)

        ' Find ... in the time slot
        mLabel = New Label
        With mLabel
            .Text = "Find"
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
            .Anchor = AnchorStyles.Left
            .Padding = mSpacer
        End With
        m_tblMain.Controls.Add(mLabel, 1, 1)
        With m_cmbTimeSlot
            .Font = New Drawing.Font("Calibri", 10)
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' Each item pairs display text with minutes; for example "1/12 Hour" carries 5.
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("1/12 Hour", 5))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("1/6 Hour", 10))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("1/4 Hour", 15))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("1/2 Hour", 30))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("3/4 Hour", 45))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("1 Hour", 60))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("1 1/4 Hours", 75))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("1 1/2 Hours", 90))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("1 3/4 Hours", 105))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("2 Hours", 120))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("3 Hours", 180))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("4 Hours", 240))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("5 Hours", 300))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("6 Hours", 360))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("7 Hours", 420))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("8 Hours", 480))
            ' Index 3 is "1/2 Hour", so a new lookup defaults to 30-minute slots.
            .SelectedIndex = 3
            .Cursor = Cursors.Hand
        End With
        m_tblMain.Controls.Add(m_cmbTimeSlot, 2, 1)
        m_cmbTimeSlot.Dock = DockStyle.Fill

        ' in the next ... days
        mLabel = New Label
        With mLabel
            .Text = "In the next"
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
            .Anchor = AnchorStyles.Left
            .Padding = mSpacer
        End With
        m_tblMain.Controls.Add(mLabel, 1, 2)
        With m_cmbTimeRange
            .Font = New Font("Calibri", 10)
            .DropDownStyle = ComboBoxStyle.DropDownList

            For vI As Integer = 1 To 14
                ' Builds "1 Day" for 1 and "N Days" for the rest, with IntValue equal to the
                ' number.
                .Items.Add(New CustomControls.ComboBoxItem(vI.ToString & CStr(IIf(vI = 1, " Day", " Days")), vI))
            Next
            ' Index 6 is the entry for 7, so the default range is seven days.
            .SelectedIndex = 6
            .Cursor = Cursors.Hand
        End With
        m_tblMain.Controls.Add(m_cmbTimeRange, 2, 2)
        m_cmbTimeRange.Dock = DockStyle.Fill

        ' Starting on ...
        mLabel = New Label
        With mLabel
            .Text = "Starting on"
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
            .Anchor = AnchorStyles.Left
            .Padding = mSpacer
        End With
        m_tblMain.Controls.Add(mLabel, 1, 3)
        m_txtStartDate.Width = 440
        m_tblMain.Controls.Add(m_txtStartDate, 2, 3)
        m_txtStartDate.Dock = DockStyle.Top
        ' Today is turned into text in the current culture; the lookup later parses it back with
        ' CDate in the same culture.
        m_txtStartDate.Text = Today

        ' For ... employee or department 
        mLabel = New Label
        With mLabel
            .Text = "For"
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
            .Padding = mSpacer
        End With
        m_tblMain.Controls.Add(mLabel, 1, 4)
        With m_cmbFor
            .Font = New Font("Calibri", 10)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("For Employee", 0))
            .Items.Add(New ObraVan.CustomControls.ComboBoxItem("For Department", 1))
            ' Setting the index here raises SelectedIndexChanged, but m_Loaded is still False, so
            ' the handler ignores it; the employee list is filled explicitly below.
            .SelectedIndex = 0
            .Cursor = Cursors.Hand
        End With
        m_tblMain.Controls.Add(m_cmbFor, 2, 4)
        m_cmbFor.Dock = DockStyle.Fill


        'Dropdowns for employee or departments
        With m_cmbSelectedFor
            .Font = New Font("Calibri", 10)
            .DropDownStyle = ComboBoxStyle.DropDownList
            ' Called inside the With block but works on m_cmbSelectedFor directly; it fills
            ' employees because m_cmbFor starts at index 0.
            FillSelectedFor(0)
            .Margin = New Padding(3, 3, 3, 15)
            .Cursor = Cursors.Hand
        End With
        m_tblMain.Controls.Add(m_cmbSelectedFor, 2, 5)
        m_cmbSelectedFor.Dock = DockStyle.Fill

        'Address stuff
        mLabel = New Label
        With mLabel
            ' The caption follows the mode chosen in Load; grid rows 6 and 7 take either the two
            ' coordinate boxes or the address box plus the city/state/zip row.
            .Text = IIf(m_isLatLong, "For lat/long", "For address")
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
            .Anchor = AnchorStyles.Left
            .Padding = mSpacer
        End With
        m_tblMain.Controls.Add(mLabel, 1, 6)
        If m_isLatLong Then

            m_txtLat.Width = 346
            m_tblMain.Controls.Add(m_txtLat, 2, 6)
            m_txtLat.Dock = DockStyle.Top
            m_txtLong.Width = 346
            m_tblMain.Controls.Add(m_txtLong, 2, 7)
            m_txtLong.Dock = DockStyle.Top
        Else
            m_txtAddress.Width = 346
            m_tblMain.Controls.Add(m_txtAddress, 2, 6)
            m_txtAddress.Dock = DockStyle.Top
            ' Sub-table for city, state and zip: the city box stretches, while state (30 px) and
            ' zip (60 px) keep fixed widths.
            Dim tblCSZ As New TableLayoutPanel
            With tblCSZ
                .RowCount = 1
                .ColumnCount = 3
                .Margin = New Padding(0, 0, 0, 15)
                .Padding = New Padding(0)
                With .ColumnStyles
                    .Add(New ColumnStyle(SizeType.Percent, 100))
                    .Add(New ColumnStyle(SizeType.AutoSize))
                    .Add(New ColumnStyle(SizeType.AutoSize))
                End With
                .AutoSize = True
            End With
            m_tblMain.Controls.Add(tblCSZ, 2, 7)
            tblCSZ.Dock = DockStyle.Top
            ' City
            tblCSZ.Controls.Add(m_txtCity, 0, 0)
            m_txtCity.Dock = DockStyle.Top
            ' State
            m_txtState.Width = 30
            tblCSZ.Controls.Add(m_txtState, 1, 0)
            ' Zip
            m_txtZip.Width = 60
            tblCSZ.Controls.Add(m_txtZip, 2, 0)
        End If

        ' Quick, line of sight,  distance 
        With m_radQuickMileage
            .TextAlign = ContentAlignment.MiddleRight
            .Text = "Mileage based on line of sight (fast)."
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
            ' Quick mode is checked by default; both radio buttons sit in the same grid, so
            ' checking one clears the other.
            .Checked = True
            .Cursor = Cursors.Hand
        End With
        m_tblMain.Controls.Add(m_radQuickMileage, 2, 8)
        ' Actual, driving distances and time
        With m_radActualMileage
            .TextAlign = ContentAlignment.MiddleRight
            .Text = "Actual drive time and mileage."
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
            .Margin = New Padding(3, 3, 3, 12)
            .Cursor = Cursors.Hand
        End With
        m_tblMain.Controls.Add(m_radActualMileage, 2, 9)

        ' Button to show available slots
        With m_btnLookupSlots
            .Text = "Lookup Available Slots"
            .AutoSize = True
            .Margin = New Padding(3, 3, 3, 12)
            .BackColor = SystemColors.Control
            .UseVisualStyleBackColor = True
            .Cursor = Cursors.Hand
        End With
        m_tblMain.Controls.Add(m_btnLookupSlots, 2, 10)
        m_btnLookupSlots.Dock = DockStyle.Top

        ' Step 2
        mLabel = New Label
        With mLabel
            .Font = New Font(Font, FontStyle.Bold)
            .Text = "Step 2:  Available Slots"
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
        End With
        m_tblMain.Controls.Add(mLabel, 0, 11)
        m_tblMain.SetColumnSpan(mLabel, 3)

        'Listview of available slots
        With m_lvTimeSlots
            ' Disabled until the first lookup completes.
            .Enabled = False
            .View = View.Details
            .FullRowSelect = True
            .MultiSelect = False
            .LabelEdit = False
            .ListViewItemSorter = m_ListViewSorter
            ' Nine columns in order: day, date, start, end and employee, then distance and minutes
            ' for the first leg (indexes 5 and 6) and for the second leg (7 and 8). The selection
            ' handler writes to those indexes, so the order must not change.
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
        ' Spans columns 1 and 2, leaving the indent column empty.
        m_tblMain.Controls.Add(m_lvTimeSlots, 1, 12)
        m_tblMain.SetColumnSpan(m_lvTimeSlots, 2)
        m_lvTimeSlots.Dock = DockStyle.Fill

        ' Button to use selected slot
        With m_btnUseSlot
            .Text = "Use Selected Time Slot"
            .AutoSize = True
            .BackColor = SystemColors.Control
            .UseVisualStyleBackColor = True
            ' Enabled by the lookup together with the list.
            .Enabled = False
            .Cursor = Cursors.Hand
        End With
        m_tblMain.Controls.Add(m_btnUseSlot, 1, 13)
        m_tblMain.SetColumnSpan(m_btnUseSlot, 2)
        m_btnUseSlot.Dock = DockStyle.Top


        ' Map
        mLabel = New Label
        With mLabel
            .Font = New Font(Font, FontStyle.Bold)
            .Text = "Map"
            .ForeColor = ObraVan.CustomControls.CustomColors.LabelColor
            .AutoSize = True
        End With
        m_tblMain.Controls.Add(mLabel, 4, 0)
        ' Docked fill 
        m_tblMain.Controls.Add(mBrowser, 4, 1)
        ' Spans rows 1 to 13, so the map runs from just below its label to the bottom button row.
        m_tblMain.SetRowSpan(mBrowser, 13)
        mBrowser.Dock = DockStyle.Fill

        ' Starting map centred on MyBing.NorthAmericaCenterPoint, called with the argument 2. The
        ' size is the browser's size less 37 and 30 pixels; route maps use the same margins.
        Dim vUrl = MyBing.CenterPointRoadMapUrl(MyBing.NorthAmericaCenterPoint, 2, mBrowser.Width - 37, mBrowser.Height - 30)
        mBrowser.Navigate(vUrl)

    End Sub

    ''' <summary>
    ''' Copies the customer's address parts into the address boxes; returns at once for Guid.Empty.
    ''' </summary>
    Private Sub GetCustomerAddress()
        ' Comparing a Guid to Nothing compares it with Guid.Empty.
        If m_CustomerId = Nothing Then Return
        Dim vCust As New ObraVan.DataClasses.Customer(m_CustomerId)
        m_txtAddress.Text = vCust.AddressLine
        m_txtCity.Text = vCust.CSCity
        m_txtState.Text = vCust.CSState
        m_txtZip.Text = vCust.CSPostalCode
    End Sub

    ''' <summary>
    ''' Fills the distance columns of each slot row with straight-line distances from the start
    ''' point, computed in SQL by dbo.fnGpsDistanceBetweenPoints. The parameters take longitude
    ''' before latitude, matching the caller. Rows whose type is neither "After Stop" nor "Before
    ''' Stop" are left as they are.
    ''' </summary>
    Private Sub GetQuickDistances(pDb As MiroRia.Data.Database, pTbl As DataTable, pStartLon As Decimal, pStartLat As Decimal)
        For Each vRow As DataRow In pTbl.Rows
            ' "After Stop" rows store the available stop's customer in the Avail column and the
            ' next customer in the Next column; "Before Stop" rows store the available stop in
            ' Next and the other customer in Avail.
            Select Case vRow("SlotType")
                Case "After Stop"
                    Dim vGeo As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(New Guid(vRow("AvailCustomerId").ToString), False, Nothing)
                    If vGeo IsNot Nothing Then
                        ' Invariant culture keeps the decimal point a period in the SQL text
                        ' whatever the user's culture; in a comma-decimal culture, 45,5 would
                        ' otherwise split into two arguments.
                        Dim vSql = "select dbo.fnGpsDistanceBetweenPoints(" & pStartLat.ToString(CultureInfo.InvariantCulture) & ", " & pStartLon.ToString(CultureInfo.InvariantCulture) & ", " & vGeo.Latitude.ToString(CultureInfo.InvariantCulture) & ", " & vGeo.Longitude.ToString(CultureInfo.InvariantCulture) & ")"
                        Dim vScalar = pDb.Execute_Scalar_Decimal(vSql)
                        ' A result of -1 is treated as no distance and leaves the column
                        ' untouched.
                        If vScalar <> -1 Then
                            If m_isKm Then
                                ' Converts miles to kilometres; for example, 10 becomes 16.09344.
                                vScalar = vScalar * 1.609344
                            End If
                            vRow("AvailMilesToTarget") = vScalar
                        End If
                    End If
                    If Not IsDBNull(vRow("NextCustomerId")) Then
                        Dim vGeoNext As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(New Guid(vRow("NextCustomerId").ToString), False, Nothing)
                        If vGeoNext IsNot Nothing Then
                            Dim vSql = "select dbo.fnGpsDistanceBetweenPoints(" & pStartLat.ToString(CultureInfo.InvariantCulture) & ", " & pStartLon.ToString(CultureInfo.InvariantCulture) & ", " & vGeoNext.Latitude.ToString(CultureInfo.InvariantCulture) & ", " & vGeoNext.Longitude.ToString(CultureInfo.InvariantCulture) & ")"
                            Dim vScalar = pDb.Execute_Scalar_Decimal(vSql)
                            If vScalar <> -1 Then
                                If m_isKm Then
                                    vScalar = vScalar * 1.609344
                                End If
                                vRow("NextMilesToTarget") = vScalar
                            End If
                        End If
                    Else
                        ' With no next customer the column is set to 0, which the list shows blank
                        ' through the zero section of its format.
                        vRow("NextMilesToTarget") = 0
                    End If
                Case "Before Stop"
                    Dim vGeo As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(New Guid(vRow("AvailCustomerId").ToString), False, Nothing)
                    If vGeo IsNot Nothing Then
                        Dim vSql = "select dbo.fnGpsDistanceBetweenPoints(" & pStartLat.ToString(CultureInfo.InvariantCulture) & ", " & pStartLon.ToString(CultureInfo.InvariantCulture) & ", " & vGeo.Latitude.ToString(CultureInfo.InvariantCulture) & ", " & vGeo.Longitude.ToString(CultureInfo.InvariantCulture) & ")"
                        Dim vScalar = pDb.Execute_Scalar_Decimal(vSql)
                        If vScalar <> -1 Then
                            If m_isKm Then
                                vScalar = vScalar * 1.609344
                            End If
                            vRow("NextMilesToTarget") = vScalar
                        End If
                    End If
                    If Not IsDBNull(vRow("NextCustomerId")) Then
                        Dim vGeoPrev As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(New Guid(vRow("NextCustomerId").ToString), False, Nothing)
                        If vGeoPrev IsNot Nothing Then
                            Dim vSql = "select dbo.fnGpsDistanceBetweenPoints(" & pStartLat.ToString(CultureInfo.InvariantCulture) & ", " & pStartLon.ToString(CultureInfo.InvariantCulture) & ", " & vGeoPrev.Latitude.ToString(CultureInfo.InvariantCulture) & ", " & vGeoPrev.Longitude.ToString(CultureInfo.InvariantCulture) & ")"
                            Dim vScalar = pDb.Execute_Scalar_Decimal(vSql)
                            If vScalar <> -1 Then
                                If m_isKm Then
                                    vScalar = vScalar * 1.609344
                                End If
                                vRow("AvailMilesToTarget") = vScalar
                            End If
                        End If
                    Else
                        vRow("AvailMilesToTarget") = 0
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Fills distances and minutes with driving routes. One route object keeps the start customer
    ''' as waypoint 0. For each target it adds a second waypoint, reads the first leg, then trims
    ''' back with RemoveAfter(0), so the next query is again a two-point route. Each target costs a
    ''' separate routing request.
    ''' </summary>
    Private Sub GetDrivingDistances(pDb As MiroRia.Data.Database, pTbl As DataTable, pStartCustGeo As ObraVan.DataClasses.CustomerGeoData)
        ' The unit comes from m_isKm and no further conversion is done here, unlike
        ' GetQuickDistances.
        Dim vR As New BingRoute(IIf(m_isKm, "km", "mi"), "excludeItinerary")
        vR.AddWayPoint(pStartCustGeo.Latitude, pStartCustGeo.Longitude)

        For Each vRow As DataRow In pTbl.Rows
            Select Case vRow("SlotType")
                Case "After Stop"
                    Dim vGeo As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(New Guid(vRow("AvailCustomerId").ToString), False, Nothing)
                    If vGeo IsNot Nothing Then
                        vR.AddWayPoint(vGeo)
                        ' The default indexer with Nothing runs the route request; a result of
                        ' Nothing or an empty one leaves the columns unchanged.
                        Dim vDR = vR(Nothing)
                        If vDR IsNot Nothing Then
                            If vDR.Count >= 1 Then
                                vRow("AvailMilesToTarget") = vDR(0).DrivingMiles
                                vRow("AvailMinsToTarget") = vDR(0).DrivingMinutes
                            End If
                        End If
                        ' Must run after every added waypoint; otherwise the next target would be
                        ' appended as a third point, and leg 0 would still measure the previous
                        ' target.
                        vR.RemoveAfter(0)
                    End If
                    If Not IsDBNull(vRow("NextCustomerId")) Then
                        Dim vGeoNext As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(New Guid(vRow("NextCustomerId").ToString), False, Nothing)
                        If vGeoNext IsNot Nothing Then
                            vR.AddWayPoint(vGeoNext)
                            Dim vDR = vR(Nothing)
                            If vDR IsNot Nothing Then
                                If vDR.Count >= 1 Then
                                    vRow("NextMilesToTarget") = vDR(0).DrivingMiles
                                    vRow("NextMinsToTarget") = vDR(0).DrivingMinutes
                                End If
                            End If
                            vR.RemoveAfter(0)
                        End If
                    End If
                ' As in GetQuickDistances, the pairing is mirrored: NextCustomerId fills the Avail
                ' columns and AvailCustomerId fills the Next columns. Unlike the quick path, a
                ' missing NextCustomerId leaves the Avail columns as they are rather than setting
                ' 0.
                Case "Before Stop"
                    If Not IsDBNull(vRow("NextCustomerId")) Then
                        Dim vGeoPrev As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(New Guid(vRow("NextCustomerId").ToString), False, Nothing)
                        If vGeoPrev IsNot Nothing Then
                            vR.AddWayPoint(vGeoPrev)
                            Dim vDR = vR(Nothing)
                            If vDR IsNot Nothing Then
                                If vDR.Count >= 1 Then
                                    vRow("AvailMilesToTarget") = vDR(0).DrivingMiles
                                    vRow("AvailMinsToTarget") = vDR(0).DrivingMinutes
                                End If
                            End If
                            vR.RemoveAfter(0)
                        End If
                    End If
                    Dim vGeo As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(New Guid(vRow("AvailCustomerId").ToString), False, Nothing)
                    If vGeo IsNot Nothing Then
                        vR.AddWayPoint(vGeo)
                        Dim vDR = vR(Nothing)
                        If vDR IsNot Nothing Then
                            If vDR.Count >= 1 Then
                                vRow("NextMilesToTarget") = vDR(0).DrivingMiles
                                vRow("NextMinsToTarget") = vDR(0).DrivingMinutes
                            End If
                        End If
                        vR.RemoveAfter(0)
                    End If

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the second combo for type 0 (active employees, IntValue UserId) or type 1 (distinct
    ''' departments, IntValue 0); any other value leaves the list cleared.
    ''' </summary>
    Private Sub FillSelectedFor(ByVal pType As Integer)
        Dim vCmb As ComboBox = m_cmbSelectedFor
        vCmb.Items.Clear()
        ' Sorting is on while rows are added, so the names come out alphabetical; it is switched
        ' off before the catch-all entry is inserted, so that entry stays at index 0.
        vCmb.Sorted = True
        Dim vSql As String
        Select Case pType
            Case 0  'Employee
                ' Only rows whose UIsActive equals -1 are listed.
                vSql = "SELECT UserId, UInitial FROM tblUser WHERE UIsActive = -1"
            Case 1  'Departments
                ' GROUP BY returns each non-null department once.
                vSql = "SELECT UDepartment FROM tblUser WHERE UDepartment IS NOT NULL GROUP BY UDepartment"
            Case Else
                Return
        End Select
        Using vDb As MiroRia.Data.Database = My.Get_Database()
            Using vTbl As DataTable = vDb.Execute_DataTable(vSql)
                For Each vRow As DataRow In vTbl.Rows
                    Select Case pType
                        Case 0  'Employee
                            vCmb.Items.Add(New ObraVan.CustomControls.ComboBoxItem(vRow("UInitial").ToString, CInt(vRow("UserId"))))
                        Case 1  'Departments
                            ' Departments carry 0; the lookup sends the display text instead.
                            vCmb.Items.Add(New ObraVan.CustomControls.ComboBoxItem(vRow("UDepartment").ToString, 0))
                    End Select
                Next
            End Using
        End Using
        vCmb.Sorted = False
        Select Case pType
            Case 0
                vCmb.Items.Insert(0, New ObraVan.CustomControls.ComboBoxItem("<All Available Employees>", 0))
            Case 1
                vCmb.Items.Insert(0, New ObraVan.CustomControls.ComboBoxItem("<All Available Departments>", 0))
        End Select
        ' Index 0 is the "all" choice, and the lookup relies on it: for employees its IntValue 0
        ' goes as @empid, and for departments an index below 1 sends NULL.
        vCmb.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Switches to lat/long mode when the customer has a non-zero longitude; a longitude of exactly
    ''' 0 is treated as no coordinates.
    ''' </summary>
    Private Sub LatLongOrAddress()
        Dim vCust As New ObraVan.DataClasses.Customer(m_CustomerId)
        If vCust.CLongitude <> 0 Then
            m_isLatLong = True
        End If
    End Sub
    ''' <summary>
    ''' Fills the coordinate boxes from the customer record; returns at once for Guid.Empty.
    ''' </summary>
    Private Sub GetCustomerLatLong()
        If m_CustomerId = Nothing Then Return
        Dim vCust As New ObraVan.DataClasses.Customer(m_CustomerId)
        m_txtLat.Text = vCust.CLatitude
        m_txtLong.Text = vCust.CLongitude
    End Sub

    ''' <summary>
    ''' Mid is 1-based, so this tests the fourth character; for example "A1B 2C3" has a space there
    ''' and switches to kilometres, while "12345" does not.
    ''' </summary>
    Private Sub KmOrMiles()
        Dim vCust As New ObraVan.DataClasses.Customer(m_CustomerId)
        If Mid(vCust.ServiceAddress.PostalCode, 4, 1) = " " Then
            m_isKm = True
        End If
    End Sub

#End Region

#Region "    Event Handlers"

    ''' <summary>
    ''' The order matters: LoadControls reads the unit and mode flags, and the fill methods need the
    ''' boxes it creates. m_Loaded is set last, so handlers raised during setup are ignored.
    ''' </summary>
    Private Sub frmSmartFind_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Get Customer Defaults
        KmOrMiles()
        LatLongOrAddress()
        LoadControls()
        If m_isLatLong Then
            GetCustomerLatLong()
        Else
            GetCustomerAddress()
        End If
        m_Loaded = True
    End Sub

    ''' <summary>
    ''' Raised by the banner's close button; closing without Use Selected Time Slot leaves the
    ''' customer unchanged.
    ''' </summary>
    Private Sub m_TopNav_CloseClicked(sender As Object, e As EventArgs) Handles m_TopNav.CloseClicked
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the slot search and refills the list. The parameters come from the Step 1 controls, the
    ''' result rows get distances by the chosen method, and each row becomes a sortable list item
    ''' whose Tag keeps the row data.
    ''' </summary>
    Private Sub m_btnLookupSlots_Click(sender As Object, e As EventArgs) Handles m_btnLookupSlots.Click
        Try
            Cursor = System.Windows.Forms.Cursors.WaitCursor
            m_lvTimeSlots.Items.Clear()
            Dim vCust As ObraVan.DataClasses.Customer = Nothing
            ' vCust starts as Nothing and is read below as vCust.GeoData, so the lookup relies on
            ' this call supplying the customer.
            MyBing.CustomerGeocode(m_CustomerId, vCust, False, Nothing)

            Dim vCommand As New SqlClient.SqlCommand("dbo.uspSmartFindAvailableSlots")
            vCommand.CommandType = CommandType.StoredProcedure
            vCommand.Parameters.Add(New SqlParameter("@customerid", m_CustomerId))
            ' With the default choices, this sends 30 as @slotminutes and 7 as @numofdays.
            vCommand.Parameters.Add(New SqlParameter("@slotminutes", CType(m_cmbTimeSlot.SelectedItem, ObraVan.CustomControls.ComboBoxItem).IntValue))
            vCommand.Parameters.Add(New SqlParameter("@numofdays", CType(m_cmbTimeRange.SelectedItem, ObraVan.CustomControls.ComboBoxItem).IntValue))
            ' Employee mode sends the chosen UserId (0 for the catch-all) and a NULL department;
            ' department mode sends @empid 0 and either NULL for the catch-all at index 0 or the
            ' department name.
            If CType(m_cmbFor.SelectedItem, ObraVan.CustomControls.ComboBoxItem).IntValue = 0 Then
                vCommand.Parameters.Add(New SqlParameter("@empid", CType(m_cmbSelectedFor.SelectedItem, ObraVan.CustomControls.ComboBoxItem).IntValue))
                vCommand.Parameters.Add(New SqlParameter("@department", DBNull.Value))
            Else
                vCommand.Parameters.Add(New SqlParameter("@empid", 0))
                If m_cmbSelectedFor.SelectedIndex < 1 Then
                    vCommand.Parameters.Add(New SqlParameter("@department", DBNull.Value))
                Else
                    vCommand.Parameters.Add(New SqlParameter("@department", CType(m_cmbSelectedFor.SelectedItem, ObraVan.CustomControls.ComboBoxItem).ToString))
                End If
            End If
            ' CDate throws if the text is not a date; in that case the Finally block still
            ' restores the cursor.
            vCommand.Parameters.Add(New SqlParameter("@startdate", CDate(m_txtStartDate.Text)))
            ' Sends 1 when the quick radio button is checked and 0 for actual driving.
            vCommand.Parameters.Add(New SqlParameter("@getdistance", IIf(m_radQuickMileage.Checked, 1, 0)))

            Using vDb As MiroRia.Data.Database = My.Get_Database()
                Using vTbl As DataTable = vDb.Execute_DataTable(vCommand)
                    If vTbl.Rows.Count > 0 Then
                        ' Minute columns added so the driving fill and the list can address them
                        ' by name; the empty expression makes them plain data columns.
                        vTbl.Columns.Add("AvailMinsToTarget", GetType(Integer), String.Empty)
                        vTbl.Columns.Add("NextMinsToTarget", GetType(Integer), String.Empty)
                        ' Without customer coordinates (longitude 0), no distances are computed
                        ' here and the rows show what the procedure returned.
                        If vCust.GeoData.Longitude <> 0 Then
                            ' Quick Distance
                            If m_radQuickMileage.Checked Then
                                GetQuickDistances(vDb, vTbl, vCust.GeoData.Longitude, vCust.GeoData.Latitude)
                                'Driving Distance
                            Else
                                GetDrivingDistances(vDb, vTbl, vCust.GeoData)
                            End If
                        End If

                        For Each vRow As DataRow In vTbl.Rows
                            Dim vDR As MiroRia.Data.DataList = MiroRia.Data.DataObject.DataRow_To_DataList(vRow)
                            ' The day column sorts by DayOfWeek value and shows the short day
                            ' name, so rows order Sunday to Saturday rather than alphabetically.
                            Dim vItem As New SortableListViewItem(vDR("AvailSchedDate").ToDate.DayOfWeek, vDR("AvailSchedDate").ToDate.ToString("ddd"))
                            vItem.SubItems.Add(New SortableListViewSubItem(vDR("AvailSchedDate").ToDate, vDR("AvailSchedDate").ToDate.ToShortDateString))
                            ' Start and end are kept as integers for sorting and formatted for
                            ' display by Utilities.Format.FormatTime.
                            vItem.SubItems.Add(New SortableListViewSubItem(vDR("AvailSchedStart").ToInt32, Utilities.Format.FormatTime(vDR("AvailSchedStart").ToInt32)))
                            vItem.SubItems.Add(New SortableListViewSubItem(vDR("AvailSchedEnd").ToInt32, Utilities.Format.FormatTime(vDR("AvailSchedEnd").ToInt32)))
                            vItem.SubItems.Add(New SortableListViewSubItem(vDR("UInitial").ToString, vDR("UInitial").ToString))
                            ' Two columns for distances
                            vItem.SubItems.Add(New SortableListViewSubItem(vDR("AvailMilesToTarget").ToDecimal, Math.Round(vDR("AvailMilesToTarget").ToDecimal, 1).ToString("0.#;-0.#;,")))
                            vItem.SubItems.Add(New SortableListViewSubItem(vDR("AvailMinsToTarget").ToDecimal, vDR("AvailMinsToTarget").ToDecimal.ToString("0;-0;,")))
                            vItem.SubItems.Add(New SortableListViewSubItem(vDR("NextMilesToTarget").ToDecimal, Math.Round(vDR("NextMilesToTarget").ToDecimal, 1).ToString("0.#;-0.#;,")))
                            vItem.SubItems.Add(New SortableListViewSubItem(vDR("NextMinsToTarget").ToDecimal, vDR("NextMinsToTarget").ToDecimal.ToString("0;-0;,")))
                            ' The selection and Use handlers read the slot back from this
                            ' DataList.
                            vItem.Tag = vDR
                            m_lvTimeSlots.Items.Add(vItem)
                        Next

                    End If
                End Using
            End Using
            ' Enabled even when no rows came back.
            m_lvTimeSlots.Enabled = True
            m_btnUseSlot.Enabled = True

        Finally
            ' Runs even if the lookup throws.
            Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the map filling the form up to 10 pixels from the right edge. The m_Loaded check
    ''' matters because Resize fires from SetProperties before the browser has a parent.
    ''' </summary>
    Private Sub frmSmartFind_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        If m_Loaded Then
            'Adjust map browser width based on form size
            Dim point As Point = mBrowser.Parent.PointToScreen(mBrowser.Location)
            ' Converts through screen coordinates to get the browser's X relative to the form
            ' rather than to the grid; for example, a client width of 1000 with X at 520 gives a
            ' width of 470.
            point = Me.PointToClient(point)
            mBrowser.Width = Me.ClientSize.Width - point.X - 10
        End If
    End Sub

    ''' <summary>
    ''' Writes the selected slot's date, start, end and employee onto the customer record, saves it
    ''' and closes the form.
    ''' </summary>
    Private Sub m_btnUseSlot_Click(sender As Object, e As EventArgs) Handles m_btnUseSlot.Click

        If m_lvTimeSlots.SelectedItems.Count = 0 Then
            My.MsgBox("Please select an available time slot.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        Dim vItem As ListViewItem = m_lvTimeSlots.SelectedItems(0)
        ' The lookup set Tag to the row's DataList.
        Dim vDR As MiroRia.Data.DataList = vItem.Tag
        Dim vCust As New ObraVan.DataClasses.Customer(m_CustomerId)
        vCust.SchedDate = vDR("AvailSchedDate").ToDateEx
        vCust.SchedStart = vDR("AvailSchedStart").ToInt32
        vCust.SchedEnd = vDR("AvailSchedEnd").ToInt32
        ' The employee comes from AvailSchedEmployeeId, not from the m_cmbSelectedFor choice.
        vCust.SchedUserId = vDR("AvailSchedEmployeeId").ToInt32
        vCust.Save(My.Get_DataObject(), "user")
        Me.Close()

    End Sub

    ''' <summary>
    ''' Clicking the same column again flips the order and a new column starts ascending; Sort then
    ''' reads the shared sorter through ListViewItemSorter.
    ''' </summary>
    Private Sub m_lvTimeSlots_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles m_lvTimeSlots.ColumnClick

        'Determine whether the column is the same as the last column clicked.
        If e.Column = m_ListViewSorter.SortColumn Then
            'Reverse the current sort direction for this column.
            m_ListViewSorter.Order = IIf(m_ListViewSorter.Order = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)
        Else
            'Set the column number that is to be sorted; default to ascending.
            m_ListViewSorter.SortColumn = e.Column
            m_ListViewSorter.Order = SortOrder.Ascending
        End If

        'Perform the sort with these new sort options.
        m_lvTimeSlots.Sort()

    End Sub

    ''' <summary>
    ''' Shows a hand cursor only over rows, so the empty area of the list keeps the default cursor.
    ''' </summary>
    Private Sub m_lvTimeSlots_MouseMove(sender As Object, e As MouseEventArgs) Handles m_lvTimeSlots.MouseMove
        Dim vLvHitTestInfo As ListViewHitTestInfo = m_lvTimeSlots.HitTest(e.X, e.Y)
        m_lvTimeSlots.Cursor = IIf(vLvHitTestInfo.Item Is Nothing, Cursors.Default, Cursors.Hand)
    End Sub

    ''' <summary>
    ''' On each selection, it checks the start location and geocodes the start and the slot's stop
    ''' customers. It then requests a driving route through them, overwrites the row's four distance
    ''' and minute cells with the route's legs, and shows the route map.
    ''' </summary>
    Private Sub m_lvTimeSlots_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_lvTimeSlots.SelectedIndexChanged
        If Not m_Loaded Then Exit Sub
        If m_lvTimeSlots.SelectedItems.Count = 0 Then Exit Sub

        ' In address mode all four address parts are required; each empty box is tinted and named
        ' in the message.
        If Not m_isLatLong Then
            Dim vMsg As New System.Text.StringBuilder
            If m_txtAddress.Text.Length = 0 Then
                vMsg.AppendCommaSpace("Address")
                ' ARGB with blue at 20 gives a yellow highlight; filled boxes are reset to white.
                m_txtAddress.BackColor = Color.FromArgb(255, 255, 255, 20)
            Else
                m_txtAddress.BackColor = Color.FromArgb(255, 255, 255, 255)
            End If
            If m_txtCity.Text.Length = 0 Then
                vMsg.AppendCommaSpace("City")
                m_txtCity.BackColor = Color.FromArgb(255, 255, 255, 20)
            Else
                m_txtCity.BackColor = Color.FromArgb(255, 255, 255, 255)
            End If
            If m_txtState.Text.Length = 0 Then
                vMsg.AppendCommaSpace("State")
                m_txtState.BackColor = Color.FromArgb(255, 255, 255, 20)
            Else
                m_txtState.BackColor = Color.FromArgb(255, 255, 255, 255)
            End If
            If m_txtZip.Text.Length = 0 Then
                vMsg.AppendCommaSpace("Zip Code")
                m_txtZip.BackColor = Color.FromArgb(255, 255, 255, 20)
            Else
                m_txtZip.BackColor = Color.FromArgb(255, 255, 255, 255)
            End If

            ' Replaces the last comma with " and": if the builder holds "City, Zip Code", the text
            ' becomes "City and Zip Code" and takes "are". A single name has no comma and takes
            ' "is".
            Dim vCommaPos As Integer
            Dim vMsgStr = vMsg.ToString
            vCommaPos = vMsgStr.LastIndexOf(",")
            If vCommaPos > 0 Then
                vMsgStr = vMsgStr.Substring(0, vCommaPos) & " and" & vMsgStr.Substring(vCommaPos + 1)
            End If

            If vMsgStr.Length > 0 Then
                My.MsgBox(vMsgStr & IIf(vCommaPos > 0, " are", " is") & " required in order to show this location on the map.", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If
        End If

        Try
            Cursor = Cursors.WaitCursor

            Dim vGeo As ObraVan.Utilities.GeoCoordinates
            'Start with start
            If m_isLatLong Then
                vGeo = New ObraVan.Utilities.GeoCoordinates
                ' CDec throws on non-numeric text; the Finally block still restores the cursor.
                vGeo.Latitude = CDec(m_txtLat.Text)
                vGeo.Longitude = CDec(m_txtLong.Text)
            Else
                Dim aCustomer As New BingCustomerAddress(m_txtAddress.Text, m_txtCity.Text, m_txtState.Text, m_txtZip.Text)
                ' The address is geocoded afresh from the boxes, so edits there are used without
                ' saving the customer.
                Dim aBingLocation As New BingLocation(aCustomer, False)
                vGeo = aBingLocation(Nothing)
                If vGeo Is Nothing Then
                    My.MsgBox("The address entered could not be mapped. (1)", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
            End If

            Dim vItem As ListViewItem = m_lvTimeSlots.SelectedItems(0)
            Dim vDR As MiroRia.Data.DataList = vItem.Tag
            ' Geocodes the slot's own customer and, when present, the adjacent one; either result
            ' may be Nothing, and only both missing stops the handler here.
            Dim vGeoAvail As ObraVan.Utilities.GeoCoordinates = MyBing.CustomerGeocode(vDR("AvailCustomerId").ToGuid, False, Nothing)
            Dim vGeoNext As ObraVan.Utilities.GeoCoordinates = Nothing
            If Not vDR("NextCustomerId").IsDBNull Then
                vGeoNext = MyBing.CustomerGeocode(vDR("NextCustomerId").ToGuid, False, Nothing)
            End If
            If vGeoNext Is Nothing And vGeoAvail Is Nothing Then
                My.MsgBox("The address selected could not be mapped. (2)", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' A new route is built for each selection, with waypoints ordered to follow the day.
            ' For "Before Stop" the order is the other customer, the target, then the slot
            ' customer; for "After Stop" it is the slot customer, the target, then the next
            ' customer.
            Dim vR As New BingRoute(IIf(m_isKm, "km", "mi"), "excludeItinerary")
            Select Case vDR("SlotType").ToString
                Case "Before Stop"
                    If vGeoNext IsNot Nothing Then
                        vR.AddWayPoint(vGeoNext)
                    End If
                    vR.AddWayPoint(vGeo)
                    If vGeoAvail IsNot Nothing Then
                        vR.AddWayPoint(vGeoAvail)
                    End If
                    Dim vDrivingResults = vR(Nothing)
                    If vDrivingResults IsNot Nothing Then
                        ' Requires one leg for each gap between waypoints, and a missing endpoint
                        ' shifts the index. With both endpoints there are two legs: leg 0 goes to
                        ' columns 5 and 6, leg 1 to 7 and 8. If the first endpoint is missing,
                        ' vCount stays 0 and the only leg goes to 7 and 8.
                        If vDrivingResults.Count >= vR.WayPoints.Count - 1 Then
                            Dim vCount As Integer = 0
                            If vGeoNext IsNot Nothing Then
                                ' Only the displayed text changes; the sort value stays the one
                                ' the lookup set.
                                vItem.SubItems(5).Text = Math.Round(vDrivingResults(0).DrivingMiles, 1)
                                vItem.SubItems(6).Text = vDrivingResults(0).DrivingMinutes.ToString("0;-0;,")
                                vCount = 1
                            End If
                            If vGeoAvail IsNot Nothing Then
                                vItem.SubItems(7).Text = Math.Round(vDrivingResults(vCount).DrivingMiles, 1)
                                vItem.SubItems(8).Text = vDrivingResults(vCount).DrivingMinutes.ToString("0;-0;,")
                            End If
                        End If
                    End If
                Case "After Stop"
                    If vGeoAvail IsNot Nothing Then
                        vR.AddWayPoint(vGeoAvail)
                    End If
                    vR.AddWayPoint(vGeo)
                    If vGeoNext IsNot Nothing Then
                        vR.AddWayPoint(vGeoNext)
                    End If
                    Dim vDrivingResults = vR(Nothing)
                    If vDrivingResults IsNot Nothing Then
                        If vDrivingResults.Count >= vR.WayPoints.Count - 1 Then
                            Dim vCount As Integer = 0
                            If vGeoAvail IsNot Nothing Then
                                vItem.SubItems(5).Text = Math.Round(vDrivingResults(0).DrivingMiles, 1)
                                vItem.SubItems(6).Text = vDrivingResults(0).DrivingMinutes.ToString("0;-0;,")
                                vCount = 1
                            End If
                            If vGeoNext IsNot Nothing Then
                                vItem.SubItems(7).Text = Math.Round(vDrivingResults(vCount).DrivingMiles, 1)
                                vItem.SubItems(8).Text = vDrivingResults(vCount).DrivingMinutes.ToString("0;-0;,")
                            End If
                        End If
                    End If
            End Select

            ' The map is sized with the same 37 and 30 pixel margins as the starting view; an
            ' empty URL leaves the current map in place.
            Dim url = vR.RouteRoadMapUrlGet(mBrowser.Width - 37, mBrowser.Height - 30)
            If Not String.IsNullOrWhiteSpace(url) Then
                mBrowser.Navigate(url)
            End If

        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' FillSelectedFor receives 0 or 1 from the choice's IntValue.
    ''' </summary>
    Private Sub m_cmbFor_SelectedIndexChanged(sender As Object, e As EventArgs) Handles m_cmbFor.SelectedIndexChanged
        If m_Loaded Then FillSelectedFor(CType(m_cmbFor.SelectedItem, ObraVan.CustomControls.ComboBoxItem).IntValue)
    End Sub

    ''' <summary>
    ''' Warns and returns focus to the box when the text is not a date; the lookup still parses it
    ''' with CDate.
    ''' </summary>
    Private Sub m_txtStartDate_LostFocus(sender As Object, e As EventArgs) Handles m_txtStartDate.LostFocus
        If Not IsDate(m_txtStartDate.Text) Then
            MsgBox("Please enter a date.", MsgBoxStyle.Information, "Smart Find™")
            m_txtStartDate.Focus()
        End If
    End Sub

#End Region

#Region "    topNav Class"
    ''' <summary>
    ''' Banner strip with the title and a close button. It builds itself in its constructor and only
    ''' reports clicks through CloseClicked, leaving the closing to the form.
    ''' </summary>
    Private Class topNav : Inherits UserControl

#Region "        Class Variables"
        Private m_tblMain As New TableLayoutPanel
        Private m_lblCaption As New Label
        Private m_ToolTip As New ToolTip
        Private WithEvents m_btnClose As CustomControls.ImageButton
        Private m_Loaded As Boolean = False

#End Region

#Region "        Events Exposed"
        ''' <summary>
        ''' Raised with the close button as sender.
        ''' </summary>
        Event CloseClicked(sender As Object, e As EventArgs)
#End Region

#Region "        Constructor"
        Sub New()
            SetProperties()
            LoadControls()
            m_Loaded = True
        End Sub

#End Region

#Region "        Properties"

        Private Sub SetProperties()
            ' Stretched background image; the height of 71 matches the inner table.
            Me.BackgroundImage = My.Get_Resource_Bitmap("BannerBackground.png")
            Me.BackgroundImageLayout = ImageLayout.Stretch
            Me.Height = 71
            Me.Font = New Drawing.Font("Calibri", 11)
        End Sub

#End Region

#Region "        Private Methods"

        Private Sub LoadControls()

            ' Setup Tooltip
            With m_ToolTip
                .AutoPopDelay = 5000
                .InitialDelay = 1000
                .ReshowDelay = 500
                .ShowAlways = True
            End With

            'tblMain is two rows
            With m_tblMain
                ' Row 0, at 43 px, holds the title; row 1 takes the rest and holds the
                ' right-aligned close button in column 1.
                .RowCount = 2
                .ColumnCount = 2
                .Height = 71
                .Margin = New Padding(0)
                With .RowStyles
                    .Add(New RowStyle(SizeType.Absolute, 43))
                    .Add(New RowStyle(SizeType.Percent, 100))
                End With
                .BackColor = Color.Transparent
            End With
            Controls.Add(m_tblMain)
            m_tblMain.Dock = DockStyle.Fill

            With m_lblCaption
                .Font = New Font(Font.Name, 24)
                .Text = "Smart Find™"
                .AutoSize = True
            End With
            m_tblMain.Controls.Add(m_lblCaption, 0, 0)
            m_lblCaption.Anchor = AnchorStyles.Left

            'Create flow layout for close
            Dim vFLP As New FlowLayoutPanel
            With vFLP
                ' Right-to-left flow with a right anchor keeps the button at the banner's right
                ' edge.
                .FlowDirection = FlowDirection.RightToLeft
                .Margin = New Padding(0)
                .Padding = New Padding(0)
                .AutoSize = True
                .AutoSizeMode = AutoSizeMode.GrowAndShrink
                .Anchor = AnchorStyles.Right
            End With
            m_tblMain.Controls.Add(vFLP, 1, 1)

            ' Setup and add Close button
            m_btnClose = New CustomControls.ImageButton(My.Get_Resource_Icon("Close.ico").ToBitmap)
            m_ToolTip.SetToolTip(m_btnClose, "Close")
            With m_btnClose
                .Size = New Size(22, 22)
                .Margin = New Padding(2, 2, 4, 2)
                .Anchor = AnchorStyles.Right
            End With
            vFLP.Controls.Add(m_btnClose)

        End Sub

#End Region

#Region "        Event Handlers"

        ''' <summary>
        ''' Forwards the click with the original sender and arguments, so the form's handler sees
        ''' the button as sender.
        ''' </summary>
        Private Sub m_btnClose_Click(sender As Object, e As EventArgs) Handles m_btnClose.Click
            RaiseEvent CloseClicked(sender, e)
        End Sub

#End Region

    End Class

#End Region

End Class
End Namespace
