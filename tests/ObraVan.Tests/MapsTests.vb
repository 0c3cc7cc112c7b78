Imports System.Data.Odbc
Imports System.Windows.Forms

''' <summary>
''' Maps and routing (SmartFind, the map control, geocoding, routes, route optimisation) on the SQL Server,
''' Bing Maps and RouteSavvy stand-ins (stubs/SqlServer, stubs/BingMaps, stubs/RouteSavvy at their default ports
''' and keys), reached through the part's own user settings. The map windows are modal: a timer closes each one
''' once it shows what the test waits for, and dismisses any message box on the way.
''' </summary>
Public Class MapsTests
    Private Const Adams As String = "11111111-1111-1111-1111-111111111111"
    Private Const Baker As String = "22222222-2222-2222-2222-222222222222"
    Private Const Clark As String = "33333333-3333-3333-3333-333333333333"
    Private Const Nowhere As String = "44444444-4444-4444-4444-444444444444"
    Private ReadOnly Db As SqlDatabase

    Public Sub New()
        Dim enc As New SSEncrypt.Encryption()
        Using us As New SSSettings.UserSettings()
            us.AppSetting("BingRestUrl") = "http://127.0.0.1:18483/REST/v1"
            us.AppSetting("BingKey") = enc.Encrypt("bing-stand-in-key")
            us.AppSetting("RSRealRoadUrl") = "http://127.0.0.1:18484/RouteSavvyRealRoad.svc"
            us.AppSetting("RSKey") = enc.Encrypt("routesavvy-stand-in-key")
            us.Save()
        End Using
        ' Addresses known to the Bing stand-in (stubs/BingMaps/addresses.tsv), one it doesn't know, and the
        ' technician's depot as the route's start and end.
        Db = New SqlDatabase(
            "CREATE TABLE tblCustomer (CustomerId uniqueidentifier PRIMARY KEY, CName nvarchar(50), CSAddr1 nvarchar(50), CSAddr2 nvarchar(50), CSAddr3 nvarchar(50), " &
                "CSCity nvarchar(50), CSState nvarchar(20), CSPostalCode nvarchar(20), CLatitude decimal(12,6), CLongitude decimal(12,6))",
            "CREATE TABLE tblCustomerGeoData (CustomerId uniqueidentifier PRIMARY KEY, Latitude decimal(12,6), Longitude decimal(12,6))",
            "CREATE TABLE tblUser (UserId int, UInitial nvarchar(5), UIsActive smallint, UDepartment nvarchar(50))",
            "CREATE TABLE tblSetup (SQBUSorCA nvarchar(2))",
            "CREATE TABLE vwUserMapAddressEx (SchedUserId int, startHasLatLon int, startAddress1 nvarchar(50), startAddress2 nvarchar(50), startAddress3 nvarchar(50), " &
                "startCity nvarchar(50), startState nvarchar(20), startZip nvarchar(20), startLatitude decimal(12,6), startLongitude decimal(12,6), startCompany nvarchar(50), " &
                "endHasLatLon int, endAddress1 nvarchar(50), endAddress2 nvarchar(50), endAddress3 nvarchar(50), endCity nvarchar(50), endState nvarchar(20), " &
                "endZip nvarchar(20), endLatitude decimal(12,6), endLongitude decimal(12,6), endCompany nvarchar(50))",
            "INSERT INTO vwUserMapAddressEx (SchedUserId, startHasLatLon, startAddress1, startCity, startState, startZip, startCompany, endHasLatLon, endAddress1, endCity, endState, endZip, endCompany) " &
                "VALUES (1, 0, '1 Depot Way', 'Springfield', 'IL', '62703', 'Depot', 0, '1 Depot Way', 'Springfield', 'IL', '62703', 'Depot')",
            "INSERT INTO tblUser VALUES (1, 'JD', -1, 'Service')",
            "INSERT INTO tblSetup VALUES ('US')",
            "INSERT INTO tblCustomer VALUES ('" & Adams & "', 'Adams', '100 Main St', NULL, NULL, 'Springfield', 'IL', '62701', 0, 0)",
            "INSERT INTO tblCustomer VALUES ('" & Baker & "', 'Baker', '600 River Rd', NULL, NULL, 'Petersburg', 'IL', '62675', 0, 0)",
            "INSERT INTO tblCustomer VALUES ('" & Clark & "', 'Clark', '200 Oak Ave', NULL, NULL, 'Springfield', 'IL', '62702', 0, 0)",
            "INSERT INTO tblCustomer VALUES ('" & Nowhere & "', 'Nowhere', '9 Unknown Ln', NULL, NULL, 'Springfield', 'IL', '62701', 0, 0)")
    End Sub

    ''' <summary>The front end hands the part its database once, through ObraVanInfo.</summary>
    Private Function SmartFindOnDatabase() As Object
        CreateObject("ObraVan.ObraVanInfo").Initialize(Db.OdbcConnectionString, 0)
        Return CreateObject("ObraVan.SmartFind")
    End Function

''' <summary>The front end's own window, whose handle it hands the map windows as their owner.</summary>
    Private Shared Function AccessWindow() As Integer
        Dim owner As New Form With {.Text = "Access", .ShowInTaskbar = False}
        owner.Show()
        Return owner.Handle.ToInt32()
    End Function

    Private Shared Function FindControl(parent As Control, name As String) As Control
        For Each c As Control In parent.Controls
            If c.Name = name Then Return c
            Dim inner = FindControl(c, name)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Shared Function StopNames(parent As Control) As String()
        Dim list = DirectCast(FindControl(parent, "StopsList"), ListView)
        Return list.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray()
    End Function

    ''' <summary>
    ''' Runs show (which opens a modal window of type T) and closes that window once ready says so (or after
    ''' 90 s); any other window that opens meanwhile (a message box) is closed and its title kept in messages.
    ''' </summary>
    Private Shared Function WhileShown(Of T As Form)(show As Func(Of Integer), ready As Func(Of T, Boolean), messages As List(Of String)) As Integer
        Dim started = Date.Now
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                        If TypeOf f Is T Then
                            If (Date.Now - started).TotalSeconds > 90 OrElse ready(DirectCast(f, T)) Then f.Close()
                        ElseIf f.Modal Then
                            Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                            messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                            f.Close()
                        End If
                    Next
                End Sub
            timer.Start()
            Return show()
        End Using
    End Function

    <Fact>
    Public Sub IsBingGoodConfidence_GeocodesTheServiceAddress()
        Dim smartFind = SmartFindOnDatabase()
        Assert.True(CBool(smartFind.IsBingGoodConfidence(Adams)))
        ' Only the postal code is known: Bing's answer is not of good confidence.
        Assert.False(CBool(smartFind.IsBingGoodConfidence(Nowhere)))
        Assert.ThrowsAny(Of Exception)(Sub() smartFind.IsBingGoodConfidence("not a guid"))
    End Sub

    <Fact>
    Public Sub ShowJobBingMap_OpensTheJobsRouteAndStoresTheCustomersGeocode()
        Dim smartFind = SmartFindOnDatabase()
        Dim messages As New List(Of String)
        Dim activated As Boolean = False
        Dim result = WhileShown(Of Global.ObraVan.frmJobStaticBing)(
            Function() CInt(smartFind.ShowJobBingMap(AccessWindow(), 1, Adams)),
            Function(f)
                ' Mono raises no Activated event (under Xvfb, with or without a window manager): raise the one
                ' Windows raises when the dialog opens.
                If Not activated Then
                    activated = True
                    GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
                End If
                Return Db.Execute("select count(*) from tblCustomerGeoData").Equals(1)
            End Function, messages)

        Assert.Equal(CInt(DialogResult.Cancel), result)
        Assert.Equal(39.8017D, CDec(Db.Execute("select Latitude from tblCustomerGeoData")))
        Assert.Equal(-89.6437D, CDec(Db.Execute("select Longitude from tblCustomerGeoData")))
    End Sub

    <Fact>
    Public Sub ShowRouteMap_ShowsTheCustomersBetweenTheDepotStops()
        Dim smartFind = SmartFindOnDatabase()
        Dim messages As New List(Of String)
        Dim stops As String() = Nothing
        Dim result = WhileShown(Of Global.ObraVan.frmRouteMap)(
            Function() CInt(smartFind.ShowRouteMap(AccessWindow(), 1, Adams & "," & Baker)),
            Function(f)
                stops = StopNames(f)
                Return stops.Length > 0
            End Function, messages)

        Assert.Equal(CInt(DialogResult.Cancel), result)
        Assert.Equal({"Depot", "Adams", "Baker", "Depot"}, stops)
        Assert.True(messages.Count = 0, String.Join(vbLf, messages))

        ' A customer Bing can't place is left out and named in the message.
        result = WhileShown(Of Global.ObraVan.frmRouteMap)(
            Function() CInt(smartFind.ShowRouteMap(AccessWindow(), 1, Adams & "," & Nowhere)),
            Function(f)
                stops = StopNames(f)
                Return stops.Length > 0 AndAlso messages.Count > 0
            End Function, messages)
        Assert.Equal({"Depot", "Adams", "Depot"}, stops)
    End Sub

    <Fact>
    Public Sub ShowRouteMapEx_ShowsOneRoutePerTechnicianAndDay()
        Dim smartFind = SmartFindOnDatabase()
        Dim messages As New List(Of String)
        Dim mapData As String() = {"1,2026-12-15," & Clark, "1,2026-12-14," & Baker, "1,2026-12-14," & Adams}
        Dim days As String() = Nothing, stops As String() = Nothing
        Dim result = WhileShown(Of Global.ObraVan.frmRouteMap)(
            Function() CInt(smartFind.ShowRouteMapEx(AccessWindow(), mapData)),
            Function(f)
                days = DirectCast(FindControl(f, "TechDateList"), ListView).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
                stops = StopNames(f)
                Return stops.Length > 0
            End Function, messages)

        Assert.Equal(CInt(DialogResult.Cancel), result)
        Assert.Equal({" Mon Dec 14 - JD", " Tue Dec 15 - JD"}, days)
        ' The first day is selected: its stops in the order given.
        Assert.Equal({"Depot", "Baker", "Adams", "Depot"}, stops)
    End Sub

    <Fact>
    Public Sub ShowSmartFindBing_OpensOnTheCustomersServiceAddress()
        Dim smartFind = SmartFindOnDatabase()
        Dim messages As New List(Of String)
        Dim result = WhileShown(Of Global.ObraVan.ObraVan.frmSmartFindBingAjax)(
            Function() CInt(smartFind.ShowSmartFindBing(Clark)),
            Function(f) FindText(f, "200 Oak Ave") AndAlso FindText(f, "62702") AndAlso Not PageIsInitializing(f), messages)

        Assert.True(messages.Count = 0, String.Join(vbLf, messages))
        Assert.Equal(CInt(DialogResult.Cancel), result)
    End Sub

    <Fact>
    Public Sub ShowSmartFind_OpensOnTheDatabaseItIsHanded()
        Dim smartFind = CreateObject("ObraVan.SmartFind")
        Dim messages As New List(Of String)
        Dim result = WhileShown(Of Global.ObraVan.ObraVan.frmSmartFind)(
            Function() CInt(smartFind.ShowSmartFind(Db.OdbcConnectionString, Baker)),
            Function(f) FindText(f, "600 River Rd") AndAlso FindText(f, "Petersburg"), messages)

        Assert.True(messages.Count = 0, String.Join(vbLf, messages))
        Assert.Equal(CInt(DialogResult.Cancel), result)
    End Sub

    <Fact>
    Public Sub ShowSmartFind_LookupOffersTheSlotsOfTheTechniciansNearestTheCustomer()
        ' The application's database as 004 makes it, with JD's jobs at Adams and Evans and AB's at Baker and Dover
        ' on one day (its date written as text), and Clark to fit in (a technician's slot is next to one of his jobs).
        ' The day is ahead of today: the form offers no slots in the past.
        Dim day As Date = Date.Today.AddDays(7)
        Dim app As New SqlDatabase()
        Dim target As New UpgradeDatabase.Database With {.ServerName = SqlDatabase.Server, .UserName = "sa", .Password = "sa", .DatabaseName = app.Name}
        Assert.True(New UpgradeDatabase.Conversion With {.TargetDb = target}.Create_Blank_Database(False))
        app.Execute("SET IDENTITY_INSERT tblUser ON; " &
            "INSERT INTO tblUser (UserId, UInitial, UIsActive, UFullName, UDepartment) VALUES (2, 'JD', -1, 'John Doe', 'Service'); " &
            "INSERT INTO tblUser (UserId, UInitial, UIsActive, UFullName, UDepartment) VALUES (3, 'AB', -1, 'Ann Brown', 'Service'); SET IDENTITY_INSERT tblUser OFF")
        For Each c As Object() In New Object()() {New Object() {Adams, "Adams", "100 Main St", "Springfield", "62701", 2, 540, 39.8017, -89.6437}, New Object() {Baker, "Baker", "600 River Rd", "Petersburg", "62675", 3, 540, 40.0117, -89.8484},
                       New Object() {Clark, "Clark", "200 Oak Ave", "Springfield", "62702", 0, 0, 39.8251, -89.6503}, New Object() {Guid.NewGuid(), "Dover", "300 Elm St", "Chatham", "62629", 3, 720, 39.6761, -89.7044},
                       New Object() {Guid.NewGuid(), "Evans", "400 Pine Rd", "Rochester", "62563", 2, 780, 39.7495, -89.5318}}
            app.Execute("INSERT INTO tblCustomer (CustomerId, CName, CSAddr2, CSCity, CSState, CSPostalCode, CIsActive, RecordType, CJobStatus, SchedUserId, SchedDate, SchedStart, SchedEnd) " &
                "VALUES (@p0, @p1, @p2, @p3, 'IL', @p4, -1, 2, CASE WHEN @p5 = 0 THEN 0 ELSE 1 END, @p5, " & If(CInt(c(5)) = 0, "NULL", "'" & day.ToString("yyyy-MM-dd") & "'") & ", @p6, @p6 + 60); " &
                "INSERT INTO tblCustomerGeoData (CustomerId, Latitude, Longitude) VALUES (@p0, @p7, @p8)", c)
        Next
        Dim slots As ListView = Nothing
        Dim messages As New List(Of String)
        WhileShown(Of Global.ObraVan.ObraVan.frmSmartFind)(
            Function() CInt(CreateObject("ObraVan.SmartFind").ShowSmartFind(app.OdbcConnectionString, Clark)),
            Function(f)
                If slots Is Nothing Then
                    slots = DirectCast(FormField(f, "m_lvTimeSlots"), ListView)
                    DirectCast(FormField(f, "m_txtStartDate"), TextBox).Text = day.ToShortDateString()
                    DirectCast(FormField(f, "m_btnLookupSlots"), Button).PerformClick()
                End If
                If slots.Items.Count = 0 Then Return False
                ' The nearest slot is chosen (its drive is drawn on the map) and taken, which closes the form.
                slots.Items.Cast(Of ListViewItem)().OrderBy(Function(i) DirectCast(i.Tag, MiroRia.Data.DataList)("AvailMilesToTarget").ToDecimal()).First().Selected = True
                DirectCast(FormField(f, "m_btnUseSlot"), Button).PerformClick()
                Return True
            End Function, messages)

        Assert.True(messages.Count = 0, String.Join(vbLf, messages))
        Dim offered = slots.Items.Cast(Of ListViewItem)().Select(Function(i) DirectCast(i.Tag, MiroRia.Data.DataList)).ToList()
        Assert.Equal({"AB", "JD"}, offered.Select(Function(d) d("UInitial").ToString()).Distinct().OrderBy(Function(u) u))
        ' JD's job at Adams, 1.6 miles away, is the nearest.
        Assert.Equal("JD", offered.OrderBy(Function(d) d("AvailMilesToTarget").ToDecimal()).First()("UInitial").ToString())
        Assert.All(slots.Items.Cast(Of ListViewItem)(), Sub(i) Assert.Equal(9, i.SubItems.Count))
        Assert.Equal(2, CInt(app.Execute("SELECT SchedUserId FROM tblCustomer WHERE CustomerId = @p0", Clark)))
        Assert.Equal(day, CDate(app.Execute("SELECT SchedDate FROM tblCustomer WHERE CustomerId = @p0", Clark)))
    End Sub

    Private Shared Function FormField(f As Form, name As String) As Object
        ' A WithEvents field is a property.
        Return GetType(Global.ObraVan.ObraVan.frmSmartFindStaticBing).GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)
    End Function

    ''' <summary>The form loads its map on its timer's first tick; closed before that, the tick would come to a closed form.</summary>
    Private Shared Function PageIsInitializing(f As Form) As Boolean
        Return CBool(f.GetType().GetField("PageIsInitializing", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f))
    End Function

    Private Shared Function FindText(parent As Control, text As String) As Boolean
        For Each c As Control In parent.Controls
            If TypeOf c Is TextBox AndAlso c.Text = text OrElse FindText(c, text) Then Return True
        Next
        Return False
    End Function

    <Fact>
    Public Sub AdvancedRouting_OrdersTheDaysStopsAndWritesTheScheduleBack()
        ' The front end's temporary Access database, here an SQLite file reached through ODBC.
        Dim tmpFile = IO.Path.Combine(IO.Path.GetTempPath(), "ObraVanTmp_" & Guid.NewGuid().ToString("N") & ".db")
        Dim tmpOdbc = "ODBC;DRIVER=SQLite3;Database=" & tmpFile
        Using cn As New OdbcConnection(tmpOdbc.Substring(5))
            cn.Open()
            For Each ddl In {"CREATE TABLE tmpAdvancedRouting (SchedUserId INTEGER, CustomerId TEXT, Include INTEGER, NewSchedDate DATETIME, NewSchedStart INTEGER, NewSchedEnd INTEGER)",
                             "CREATE TABLE tblAdvRoutingCustomer (CustomerId TEXT, SchedStart INTEGER, SchedEnd INTEGER, CName TEXT)"}
                Call New OdbcCommand(ddl, cn).ExecuteNonQuery()
            Next
            Dim names As New Dictionary(Of String, String) From {{Adams, "Adams"}, {Baker, "Baker"}, {Clark, "Clark"}}
            For Each c In {Adams, Baker, Clark}
                Dim id = "{" & c & "}"
                Call New OdbcCommand(String.Format("INSERT INTO tmpAdvancedRouting (SchedUserId, CustomerId, Include) VALUES (1, '{0}', -1)", id), cn).ExecuteNonQuery()
                Call New OdbcCommand(String.Format("INSERT INTO tblAdvRoutingCustomer VALUES ('{0}', 480, 540, '{1}')", id, names(c)), cn).ExecuteNonQuery()
            Next
        End Using

        ' As in AccessHost: under Mono, the route optimiser's synchronous WCF call on a thread holding the WinForms
        ' synchronization context at times never returns.
        Dim context = Threading.SynchronizationContext.Current
        WindowsFormsSynchronizationContext.AutoInstall = False
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Using host As New Form With {.Width = 1000, .Height = 700}
            Dim control As Object = CreateObject("ObraVan.SmartRoutesComControl")
            DirectCast(control, Control).Dock = DockStyle.Fill
            host.Controls.Add(DirectCast(control, Control))
            host.Show()
            control.StartDate = #12/14/2026#
            control.JobTimeMinutes = 60
            control.IncludeDriveTime = True
            Assert.True(CBool(control.ShowMap(Db.OdbcConnectionString, tmpOdbc, 1, 0, "Advanced Routing", "", "")))

            ' Nearest first from the depot (Adams, Clark, then Baker far to the north-west), back to the depot.
            Assert.Equal({"Depot", "Adams", "Clark", "Baker", "Depot"}, StopNames(DirectCast(control, Control)))
            control.CompleteData()
        End Using
        WindowsFormsSynchronizationContext.AutoInstall = True
        Threading.SynchronizationContext.SetSynchronizationContext(context)

        Using cn As New OdbcConnection(tmpOdbc.Substring(5))
            cn.Open()
            Dim starts As New Dictionary(Of String, Integer)
            Using r = New OdbcCommand("SELECT CustomerId, NewSchedStart FROM tmpAdvancedRouting", cn).ExecuteReader()
                While r.Read()
                    starts(r.GetString(0).Trim("{"c, "}"c)) = r.GetInt32(1)
                End While
            End Using
            Assert.True(starts(Adams) < starts(Clark) AndAlso starts(Clark) < starts(Baker))
            ' The drive from the depot comes before the first visit (8:00 + 5 minutes, the optimiser's leg rounded to 5).
            Assert.Equal(485, starts(Adams))
        End Using
    End Sub

End Class
