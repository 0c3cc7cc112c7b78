Imports System.Configuration
Imports System.IO
Imports System.Xml.Linq
Imports ObraVan.ObraVan

' (The tests run one at a time: see Helpers.vb.)

' ObraVanInfo as the front end drives it, on the SQL Server stand-in (stubs/SqlServer) and the stand-ins of its web
' services: SMS (stubs/SmsService, 18471), mover (stubs/SSMover, 18472), licensing (stubs/LicensingService, 18473),
' survey (stubs/SurveyService, 18474), installation info (stubs/PhoneHome, 18475). The clients' addresses are their settings, set here as a host's
' configuration file would set them.
Public Class ObraVanInfoTests

    ''' <summary>
    ''' Resolves the stubs folder by climbing three directories from the test assembly's folder; the
    ''' tests read the files the services write under its run subfolders to see what each call sent.
    ''' </summary>
    Private Shared ReadOnly Stubs As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(ObraVanInfoTests).Assembly.Location), "..", "..", "..", "stubs"))
    ''' <summary>
    ''' The server comes from the SQLSERVER_STANDIN environment variable when it is set, otherwise
    ''' from the fallback string.
    ''' </summary>
    Private Shared ReadOnly Server As String = If(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN"), "127.0.0.1,14330")
    Private ReadOnly mConnection As String
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own
    ''' identifier, and from it its own database and its own file names under the services' run
    ''' folders.
    ''' </summary>
    Private ReadOnly mDbId As Guid = Guid.NewGuid
    ''' <summary>
    ''' Collects every message raised through ObraVanInfoError; after the call under test each test
    ''' asserts it is empty or holds exactly one message.
    ''' </summary>
    Private ReadOnly mErrors As New List(Of String)
    ''' <summary>
    ''' Typed Object so that calls such as SendSMS and IsSurveyOn are bound late, at run time, on
    ''' the object created from its ProgID, as the front end calls it.
    ''' </summary>
    Private ReadOnly mInfo As Object

    Public Sub New()
        ' The settings are written before the object is created and initialised, so its clients
        ' read these addresses rather than the ones compiled into the settings classes.
        SetSetting(GetType(ObraVanInfo), "ObraVan.My.MySettings", "ObraVan_localhost_SendMessage", "http://127.0.0.1:18471/TwilioMessage/ClientMessage.asmx")
        SetSetting(GetType(ObraVanInfo), "ObraVan.My.MySettings", "ObraVan_SSMoverClient_Client", "http://127.0.0.1:18472/client.asmx")
        SetSetting(GetType(SSEncrypt.ObdeVikClientRef.Client), "SSEncrypt.ObdeVikClientRef.My.MySettings", "SSEncrypt_ObdeVikClientRef_Client", "http://127.0.0.1:18473/Licensing/Client.asmx")
        ' The survey address is a shared property rather than a setting, so it is assigned
        ' directly.
        Global.ObraVan.My.MyExtensions.SurveyURL = "http://127.0.0.1:18474/survey.ashx"
        ' The name takes the first 8 hex digits of the Guid, keeping it unique per test without
        ' making it long.
        Dim name As String = "ObraVanInfo" & mDbId.ToString("N").Substring(0, 8)
        ' Connects to master because the test database does not exist yet; the next statement
        ' creates it.
        Using master As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, String.Format("Data Source={0};Initial Catalog=master;User ID=sa;Password=test", Server))
            master.Execute_NonQuery("create database " & name)
        End Using
        mConnection = String.Format("Data Source={0};Initial Catalog={1};User ID=sa;Password=test", Server, name)
        Using db As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, mConnection)
            ' Only the columns the tested methods read are created; qb_mode and the columns that
            ' allow nulls can be left out of the insert that follows.
            db.Execute_NonQuery("create table dbo.USysInfo (id nvarchar(255) not null, db_version nvarchar(50) not null, db_guid uniqueidentifier not null, IsSMSAuthorized smallint not null, IsCampaignValid smallint not null, LicenseValidationUrl nvarchar(4000) null, VersionValidationDate datetime null, db_routesavvykey nvarchar(255) null, qb_mode smallint not null default 0)")
            ' The row starts with both SMS flags at 0, which the business profile test reads back
            ' as "False" before SendBusinessProfile sets them.
            db.Execute_NonQuery(String.Format("insert into dbo.USysInfo (id, db_version, db_guid, IsSMSAuthorized, IsCampaignValid, LicenseValidationUrl) values ('1', '19.2.0', '{0}', 0, 0, 'http://127.0.0.1:18475/cylerex.ashx')", mDbId))
            db.Execute_NonQuery("create table dbo.tblSetup2 (Id int not null, BPBusinessName nvarchar(1024) null, BPBusinessType nvarchar(128) null, BPCompanyType nvarchar(128) null, BPIndustry nvarchar(256) null, BPRegionOfOperations nvarchar(128) null, BPEmail nvarchar(1024) null, BPPhone nvarchar(128) null, BPStreet nvarchar(1024) null, BPCity nvarchar(1024) null, BPStateProvince nvarchar(256) null, BPPostal nvarchar(128) null, BPCountry nvarchar(128) null, BPStockExchange nvarchar(128) null, BPStockTicker nvarchar(128) null, BPWebsite nvarchar(2048) null, BPPrivacyPolicyUrl nvarchar(2048) null, BPTermsAndConditionsUrl nvarchar(2048) null, MovTargetDbName nvarchar(255) null, BackupIntervalMinutes int not null default 4320, BackupStart datetime null, BackupComplete datetime null, BackupFolder nvarchar(255) null)")
            ' The business name stored here is what the profile, survey and installation uploads
            ' are later checked for.
            db.Execute_NonQuery("insert into dbo.tblSetup2 (Id, BPBusinessName, BPPhone) values (1, 'Acme Plumbing', '(555) 123-4567')")
            db.Execute_NonQuery("create table dbo.tblSetup (SCompany nvarchar(255) null, NewsUrl nvarchar(4000) null, NewsUrlGuid uniqueidentifier null)")
            db.Execute_NonQuery("insert into dbo.tblSetup (SCompany) values ('Acme Plumbing')")
            ' The message table starts empty; only the SMS test inserts a row, so any other id
            ' finds nothing.
            db.Execute_NonQuery("create table dbo.tblMessage (Id uniqueidentifier not null, CustomerId uniqueidentifier null, Body nvarchar(4000) null, SMSNumber char(14) not null)")
        End Using
        ' Created through COM by its ProgID, as the front end does, rather than with New.
        mInfo = CreateObject("ObraVan.ObraVanInfo")
        ' The cast to ObraVanInfo is needed only to attach the handler, since AddHandler cannot
        ' bind to an event of a late-bound Object.
        AddHandler CType(mInfo, ObraVanInfo).ObraVanInfoError, Sub(msg) mErrors.Add(msg)
        ' The front end hands in its ODBC connection string.
        mInfo.Initialize(String.Format("ODBC;Driver={{SQL Server}};Server={0};Database={1};Uid=sa;Pwd=test", Server, name), 0)
    End Sub

    ''' <summary>
    ''' Finds the settings class by name in the assembly of the given type, reads its shared Default
    ''' instance by reflection, and writes one value through the ApplicationSettingsBase indexer;
    ''' the value changes in memory only, and nothing is saved.
    ''' </summary>
    Private Shared Sub SetSetting(ByVal inAssemblyOf As Type, ByVal settingsClass As String, ByVal name As String, ByVal value As String)
        Dim settings = CType(inAssemblyOf.Assembly.GetType(settingsClass).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        settings(name) = value
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row; the result of Read is not checked, so the query
    ''' must return a row.
    ''' </summary>
    Private Function Scalar(ByVal sql As String) As Object
        Using db As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, mConnection)
            Using rdr = db.Execute_DataReader(sql)
                rdr.Read()
                Return rdr.GetValue(0)
            End Using
        End Using
    End Function

    <Fact>
    Public Sub SendSMS_ServiceKeepsTheMessageAndReplies()
        Dim msgId As Guid = Guid.NewGuid
        Using db As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, mConnection)
            ' The message has a body and a number but no customer: the fields the service is
            ' checked to receive.
            db.Execute_NonQuery(String.Format("insert into dbo.tblMessage (Id, Body, SMSNumber) values ('{0}', 'Your technician is on the way', '(555) 987-6543')", msgId))
        End Using

        ' The message id is passed as a string; the method loads the row itself and returns the
        ' service's reply text.
        Dim reply As String = mInfo.SendSMS(msgId.ToString())

        Assert.Empty(mErrors)
        ' The reply must begin with an OK result whose Sid is "SM" followed by 32 lowercase hex
        ' digits.
        Assert.Matches("^\{""ResultType"":""OK"",""ResultJson"":\{""Sid"":""SM[0-9a-f]{32}""", reply)
        ' The service keeps each message in a file named after the message id and tags it with the
        ' database identifier in a dbid attribute, which ties it to this test's USysInfo row.
        Dim kept As XElement = XElement.Load(Path.Combine(Stubs, "SmsService", "run", "messages", msgId.ToString() & ".xml"))
        Assert.Equal(mDbId, CType(kept.Attribute("dbid"), Guid))
        Assert.Equal("{""SMSNumber"":""(555) 987-6543"",""Body"":""Your technician is on the way""}", kept.Value)
    End Sub

    <Fact>
    Public Sub SendSMS_UnknownMessage_RaisesTheError()
        ' An id with no row gives an empty reply and exactly one raised error, not an exception.
        Assert.Equal("", mInfo.SendSMS(Guid.NewGuid().ToString()))
        Assert.Contains("was not found", mErrors.Single())
    End Sub

    <Fact>
    Public Sub BusinessProfile_AuthorizesSms_AndTheChecksAreKept()
        ' The flags come back as the strings "True" and "False", not as Boolean values.
        Assert.Equal("False", mInfo.IsSMSAuthorized())

        ' The argument goes out as the profile's registration identifier, as the saved profile
        ' file shows.
        Assert.Equal("OK", mInfo.SendBusinessProfile("12-3456789"))

        Assert.Equal("True", mInfo.IsSMSAuthorized())
        Assert.Equal("True", mInfo.IsCampaignValid())
        Assert.Equal("True", mInfo.IsSMSEnabled())
        Assert.Equal("False", mInfo.IsSMSPaid())
        ' A stored flag reads -1, the Visual Basic value of True, held in a smallint column.
        Assert.Equal(-1, Convert.ToInt32(Scalar("select IsSMSAuthorized from dbo.USysInfo")))
        Assert.Equal(-1, Convert.ToInt32(Scalar("select IsCampaignValid from dbo.USysInfo")))
        ' The profile file is named after the database identifier, so the databases of different
        ' tests do not share it.
        Dim profile As String = File.ReadAllText(Path.Combine(Stubs, "SmsService", "run", "messages", "profile-" & mDbId.ToString() & ".json"))
        Assert.Contains("""BusinessName"":""Acme Plumbing""", profile)
        Assert.Contains("""RegistrationIdentifier"":""12-3456789""", profile)
    End Sub

    <Fact>
    Public Sub Survey_IsOnUntilResultsAreSent()
        Assert.Equal("{""IsSurveyOn"":true}", mInfo.IsSurveyOn())

        ' The arguments are a version, a user name and a rating; the saved result shows the name
        ' and the rating 9 sent along with the company name from tblSetup.
        Assert.Equal("{""ResultType"":""OK""}", mInfo.SendSurveyResults("19.2", "ann", 9))

        Assert.Equal("{""IsSurveyOn"":false}", mInfo.IsSurveyOn())
        Dim kept As String = File.ReadAllText(Path.Combine(Stubs, "SurveyService", "run", "results", mDbId.ToString() & ".json"))
        Assert.Contains("""SSCompanyName"":""Acme Plumbing"",""AppUserName"":""ann""", kept)
        Assert.Contains("""SurveyRating"":9", kept)
    End Sub

    <Fact>
    Public Sub CheckDbName_ThenUploadTable_MoverHoldsTheRows()
        ' Six hex digits from the test Guid keep the requested name unique between runs; the name
        ' holds spaces on purpose.
        Dim target As String = "Acme Plumbing " & mDbId.ToString("N").Substring(0, 6)
        Dim approved As String = Nothing
        ' With the last argument False the name is only checked: the reply reports it unavailable,
        ' the approved name comes back through the ByRef argument with its spaces removed, and
        ' nothing is written.
        Assert.StartsWith("The name " & target & " is not available", mInfo.CheckDbName(target, approved, False))
        Assert.Equal(target.Replace(" ", ""), approved)
        Assert.True(IsDBNull(Scalar("select MovTargetDbName from dbo.tblSetup2")))

        ' With True the same request is accepted and the approved name is stored in
        ' tblSetup2.MovTargetDbName.
        Assert.Equal("OK", mInfo.CheckDbName(target, approved, True))
        Assert.Equal(approved, Scalar("select MovTargetDbName from dbo.tblSetup2"))

        ' True replaces what the mover holds for the table, so the one local row leaves one held;
        ' False appends, so the same row sent again leaves two held.
        Assert.Equal("tblSetup: 1 rows received, 1 rows held", mInfo.UploadTable("tblSetup", True))
        Assert.Equal("tblSetup: 1 rows received, 2 rows held", mInfo.UploadTable("tblSetup", False))
        Assert.Empty(mErrors)
        ' The mover keeps each table as XML in a folder named after the approved database name.
        Assert.Contains("<SCompany>Acme Plumbing</SCompany>", File.ReadAllText(Path.Combine(Stubs, "SSMover", "run", "databases", approved, "tblSetup.xml")))
    End Sub

    <Fact>
    Public Sub BackupDatabase_IsNoLongerDue_UntilTheIntervalPasses()
        ' With no backup recorded yet, BackupStart and BackupComplete are null and a backup is
        ' due.
        Assert.True(mInfo.BackupIsDue())

        ' The backup records its times in tblSetup2, so right after it the interval, 4320 minutes
        ' by the column default, has not yet passed.
        Assert.True(mInfo.BackupDatabase())

        Assert.False(mInfo.BackupIsDue())
        ' After a backup completes, none is in progress, which the method reports as
        ' Date.MinValue.
        Assert.Equal(Date.MinValue, mInfo.BackupInProgressDate())
        Using db As New MiroRia.Data.Database(MiroRia.Data.DataObject.DATABASE_TYPE.SQL, mConnection)
            ' A start later than the last completion, both long past, makes a backup both due
            ' again and in progress, and BackupInProgressDate then returns that start.
            db.Execute_NonQuery("update dbo.tblSetup2 set BackupStart = '2026-01-02 03:00:00', BackupComplete = '2026-01-01 00:00:00'")
        End Using
        Assert.True(mInfo.BackupIsDue())
        Assert.Equal(New Date(2026, 1, 2, 3, 0, 0), mInfo.BackupInProgressDate())
        Assert.Empty(mErrors)
    End Sub

    <Fact>
    Public Sub BasicWebServicesExchange_KeepsTheNewsAddress_AndTheLicenceIsRefused()
        ' The argument is the application version; the exchange goes on after the licence is
        ' refused, so the news address is still stored.
        mInfo.BasicWebServicesExchange("19.2")

        Assert.Equal("This installation is not licensed.", mErrors.Single())
        Assert.Equal("http://127.0.0.1:18475/news", Scalar("select NewsUrl from dbo.tblSetup"))
        ' A refused licence leaves VersionValidationDate null.
        Assert.True(IsDBNull(Scalar("select VersionValidationDate from dbo.USysInfo")))
        ' The installation upload is kept in a file named after the database identifier and
        ' carries the version passed in and the company name.
        Dim sent As String = File.ReadAllText(Path.Combine(Stubs, "PhoneHome", "run", "uploads", mDbId.ToString() & ".json"))
        Assert.Contains("""CYLEREXVersion"":""19.2"",""DbCreateDate""", sent)
        Assert.Contains("""CompanyName"":""Acme Plumbing""", sent)
    End Sub

    <Fact>
    Public Sub GetInfoFromServer_Refused_GivesNothingAndTheReason()
        ' A refused request returns an empty string and raises the refusal as one error.
        Assert.Equal("", mInfo.GetInfoFromServer("NewsUrl"))
        Assert.Equal("This installation is not licensed.", mErrors.Single())
    End Sub

End Class
