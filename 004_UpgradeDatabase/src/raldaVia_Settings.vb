' Creates the raldaVia_Settings table, which holds sync intervals, email options, report files and
' message templates, and then seeds it with one row. The constructor adds one view and one
' procedure to the base class's dependent lists alongside the table. Create_Table_Sql calls
' Drop_Object and returns the CREATE script. The Indexes_And_Foreign_Keys override then runs the
' seeding INSERT directly against the target database and returns an empty string, so it adds no
' further SQL. That insert can only succeed once the table exists.
Imports SSSQL.Tables

Public Class raldaVia_Settings
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("raldaVia_Settings", pSource, pTarget)
    DependentViews.Add("vwiFleetSettings")
    DependentProcs.Add("uspiFleetJobsNew")
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    ' Here Drop_Object is called before the StringBuilder is created; in both orders it runs
    ' before any SQL is built.
    Drop_Object()
    Dim sb As New System.Text.StringBuilder
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[raldaVia_Settings](")
    ' The identity starts at 1, so on a freshly created table the seeded row receives Id 1.
    sb.AppendLine("[Id] [int] IDENTITY(1,1) NOT NULL,")
    ' New rows get 10 minutes between syncs and 3 days; tinyint limits NumberOfDays to 0–255.
    sb.AppendLine("[SyncIntervalMinutes] [smallint] NOT NULL CONSTRAINT [DF_raldaVia_Settings_SyncIntervalMinutes] DEFAULT ((10)),")
    sb.AppendLine("[NumberOfDays] [tinyint] NOT NULL CONSTRAINT [DF_raldaVia_Settings_NumberOfDays] DEFAULT ((3)),")
    sb.AppendLine("[EmailHost] [nvarchar](50) NULL,")
    sb.AppendLine("[EmailPort] [int] NULL,")
    sb.AppendLine("[EmailUserID] [nvarchar](50) NULL,")
    sb.AppendLine("[EmailPassword] [nvarchar](255) NULL,")
    sb.AppendLine("[EmailFromAddress] [nvarchar](50) NULL,")
    sb.AppendLine("[EmailEnableSSL] [bit] NULL,")
    sb.AppendLine("[WOBody] [nvarchar](max) NULL,")
    sb.AppendLine("[EstBody] [nvarchar](max) NULL,")
    sb.AppendLine("[EstSubject] [nvarchar](50) NULL,")
    sb.AppendLine("[WOSubject] [nvarchar](50) NULL,")
    sb.AppendLine("[WOReportFile] [varchar](250) NULL,")
    sb.AppendLine("[WOReportName] [varchar](50) NULL,")
    sb.AppendLine("[EstReportFile] [varchar](250) NULL,")
    sb.AppendLine("[EstReportName] [varchar](50) NULL,")
    sb.AppendLine("[ProcessEmail] [bit] NULL,")
    sb.AppendLine("[ProcessPDF] [bit] NULL,")
    sb.AppendLine("[Max_history] [int] NULL,")
    sb.AppendLine("[LayoutDbVersion] [nvarchar](50) NULL,")
    sb.AppendLine("[SetupListVersion] [nvarchar](50) NULL,")
    'Is 1.0.0.0
    sb.AppendLine("MinSendDate datetime NULL,")
    'Is 1.0.0.1
    sb.AppendLine("TruncEquipTime bit not null CONSTRAINT DF_raldaVia_Settings_TruncEquipTime DEFAULT ((0)),")
    sb.AppendLine("NTTime datetime NULL,")
    sb.AppendLine("NTInfo nvarchar(4000) NULL,")
    sb.AppendLine("SalvageJobName nvarchar(4000) NULL,")
    'Is 1.0.0.6
    sb.AppendLine("ProcessFlag int NULL,")
    'Is 1.0.0.32
    sb.AppendLine("LimitJobResends bit not null constraint DF_raldaVia_Settings_LimitJobResends default (1),")
    sb.AppendLine("CustomerListUploadStartTime datetime NULL,")
    ' 1440 minutes is 24 hours (1440 / 60), the default gap between customer list uploads.
    sb.AppendLine("CustomerListUploadIntervalMinutes int not null CONSTRAINT DF_raldaVia_Settings_CustomerListUploadIntervalMinutes DEFAULT ((1440)),")
    sb.AppendLine("CustomerListUploadLastTime datetime NULL,")
    ' Both new flags and this interval have defaults, so older inserts that omit them still work.
    sb.AppendLine("GCCollectIntervalMinutes int not null constraint DF_raldaVia_Settings_GCCollectIntervalMinutes default (30),")
    sb.AppendLine("UseSyncWorkerThreads bit not null constraint DF_raldaVia_Settings_UseSyncWorkerThreads default (1),")
    sb.AppendLine("NtDbInstanceId uniqueidentifier null,")
    ' timestamp values are generated by the server on every insert and update, so the seed INSERT
    ' does not list RowVer.
    sb.AppendLine("[RowVer] [timestamp] NOT NULL,")
    ' The clustered key is the identity Id, the only unique column.
    sb.AppendLine("CONSTRAINT [PK_raldaVia_Settings] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
    Return sb.ToString()
  End Function

  Protected Overrides Function Indexes_And_Foreign_Keys() As String
    Dim sb As New System.Text.StringBuilder
    ' Columns left out of this list take their defaults or NULL. Every NOT NULL column has a
    ' default, an identity or a server-generated value, so the insert needs nothing more; for
    ' example SyncIntervalMinutes becomes 10 and LimitJobResends becomes 1.
    sb.AppendLine("insert into raldaVia_Settings (EstSubject, WOSubject, EstBody, WOBody, ProcessEmail, ProcessPDF, Max_history)")
    sb.AppendLine(" values ('Estimate', 'Work Order', ")
    ' Each doubled quote is a VB escape that reaches SQL as a single " inside the single-quoted
    ' literal; the {Customer:...}, {Job:...} and {Technician:...} tokens are stored as written.
    sb.AppendLine(" '<body bgcolor=""#ffcc00""><p style=""margin-left: 40px"">Dear {Customer:CSalutation} {Customer:CLastName},</p><p style=""margin-left: 40px"">  &nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; Your Estimate for {Job:CName} will be found in the attachment.</p><p style=""margin-left: 40px""> &nbsp;</p><p style=""margin-left: 40px""> If you have any questions please call.</p><p style=""margin-left: 40px"">{Technician:SCompany} {Technician:UFullName}<br /> {Technician:UPhone}<br /> {Technician:UEMail}</p></body>',")
    sb.AppendLine(" '<body bgcolor=""#ffcc00""><p style=""margin-left: 40px"">Dear {Customer:CSalutation} {Customer:CLastName},</p><p style=""margin-left: 40px"">  &nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; Your Work Order for {Job:CName} will be found in the attachment.</p><p style=""margin-left: 40px""> &nbsp;</p><p style=""margin-left: 40px""> If you have any questions please call.</p><p style=""margin-left: 40px"">{Technician:SCompany} {Technician:UFullName}<br /> {Technician:UPhone}<br /> {Technician:UEMail}</p></body>',")
    ' ProcessEmail and ProcessPDF start at 0, and Max_history starts at 20.
    sb.AppendLine(" 0, 0, 20);")
    ' The insert runs at once on m_Target instead of being returned as script text.
    m_Target.Execute_Sql(sb.ToString)
    Return String.Empty
  End Function
End Class
