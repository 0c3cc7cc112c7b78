' Sets up the USysInfo table during an upgrade and then seeds one row in it. The constructor marks
' the object as a new table through TableBase. Create_Table_Sql calls Drop_Object and returns the
' CREATE TABLE script. Finally_Do_This counts licence rows and, if there are any, inserts a single
' row on m_Target that supplies only id. Every other column of that row comes from the defaults
' declared in the script, so the insert needs the table to exist first.
Imports ObraVan.ObraVan

Public Class USysInfo
   Inherits TableBase

   ''' <summary>
   ''' Hands the fixed object name and both database handles to TableBase, then sets IsNewTable on
   ''' the constructed object.
   ''' </summary>
   Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
      MyBase.New("USysInfo", pSource, pTarget)
      Me.IsNewTable = True
   End Sub

   ''' <summary>
   ''' pCheckVerision is never read, so every version gets the same script. Drop_Object runs before
   ''' any text is built, so the drop happens even if the returned script is never executed.
   ''' </summary>
   Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
      Drop_Object()
      Dim sb As New Text.StringBuilder
      sb.AppendLine("SET ANSI_NULLS ON;")
      sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
      sb.AppendLine("CREATE TABLE [dbo].[USysInfo](")
      ' id is the clustered primary key declared at the end, so each id value can appear only
      ' once.
      sb.AppendLine("    [id] [nvarchar](255) NOT NULL,")
      ' A row inserted with only id gets '0.0.0' here and a fresh newid() in db_guid.
      sb.AppendLine("    [db_version] [nvarchar](50) NOT NULL CONSTRAINT [DF_USysInfo_db_version] DEFAULT ('0.0.0'),")
      sb.AppendLine("    [db_guid] [uniqueidentifier] NOT NULL CONSTRAINT [DF_USysInfo_db_guid] DEFAULT (newid()),")
      sb.AppendLine("    [db_inventorykey] [nvarchar](255) NULL,")
      sb.AppendLine("    [db_projmgrkey] [nvarchar](255) NULL,")
      sb.AppendLine("    [db_flags01] [int] NOT NULL CONSTRAINT [DF_USysInfo_db_flags01] DEFAULT (0),")
      sb.AppendLine("    [db_flags02] [int] NOT NULL CONSTRAINT [DF_USysInfo_db_flags02] DEFAULT (0),")
      sb.AppendLine("    [db_flags03] [int] NOT NULL CONSTRAINT [DF_USysInfo_db_flags03] DEFAULT (0),")
      sb.AppendLine("    [db_flags04] [int] NOT NULL CONSTRAINT [DF_USysInfo_db_flags04] DEFAULT (0),")
      sb.AppendLine("    [db_ifleetkey] [nvarchar](255) NULL,")
      sb.AppendLine("    [db_get_leads_guid] [uniqueidentifier] NULL,")
      sb.AppendLine("    [db_serviceagreementkey] [nvarchar](255) NULL,")
      sb.AppendLine("    [db_gcalkey] [nvarchar](255) NULL,")
      sb.AppendLine("    [db_rtzkey] [nvarchar](255) NULL,")
      sb.AppendLine("    [db_routesavvykey] [nvarchar](255) NULL,")
      sb.AppendLine("db_savvyservicekey nvarchar(255) NULL,")
      sb.AppendLine("db_bingservicekey nvarchar(255) NULL,")
      sb.AppendLine("db_savvyserviceurl nvarchar(255) NULL,")
      sb.AppendLine("db_savvyrealroadurl nvarchar(255) NULL,")
      sb.AppendLine("db_GCIId nvarchar(255) NULL,")
      sb.AppendLine("db_GCIKey nvarchar(255) NULL,")
      sb.AppendLine("    [qb_mode] [smallint] NOT NULL CONSTRAINT [DF_USysInfo_qb_mode] DEFAULT (0),")
      sb.AppendLine("    [UpdatesUrl] [nvarchar](max) NULL,")
      sb.AppendLine("    LicenseValidationUrl nvarchar(4000) NULL,")
      sb.AppendLine("    VersionValidationDate datetime NULL,")
      sb.AppendLine("    MinSS nvarchar(50) NULL,")
      sb.AppendLine("    MinNT nvarchar(50) NULL,")
      ' The patch and rebuild bit flags all default to 1, so a row inserted without them starts
      ' with every one of them set.
      sb.AppendLine("    Converted132 bit not null constraint DF_USysInfo_Converted132 default ((1)),")
      sb.AppendLine("    Patch135 bit not null constraint DF_USysInfo_Patch135 default ((1)),")
      sb.AppendLine("    Patch136 bit not null constraint DF_USysInfo_Patch136 default ((1)),")
      sb.AppendLine("    Patch140 bit not null constraint DF_USysInfo_Patch140 default ((1)),")
      sb.AppendLine("    Patch148 bit not null CONSTRAINT DF_USysInfo_Patch148 DEFAULT ((1)),")
      sb.AppendLine("    IndexesRebuilt bit not null constraint DF_USysInfo_IndexesRebuilt default ((1)),")
      sb.AppendLine("    TmpViewsDropped datetime null,")
      sb.AppendLine("    IsSMSAuthorized smallint not null constraint DF_USysInfo_IsSMSAuthorized default ((0)),")
      sb.AppendLine("    LastMsgReceivedBackbone datetime null,")
      sb.AppendLine("    MsgSemaphoreGuid uniqueidentifier null,")
      sb.AppendLine("    MsgSemaphoreDate datetime null,")
      sb.AppendLine("    QboSemaphoreGuid uniqueidentifier null,")
      sb.AppendLine("    QboSemaphoreDate datetime null,")
      sb.AppendLine("    LastGetLicensing datetime null,")
      sb.AppendLine("    GetLicensingActive datetime null,")
      sb.AppendLine("    EcrmCid int null,")
      sb.AppendLine("    EcrmEid nvarchar(255) null,")
      sb.AppendLine("    EcrmCompanyName nvarchar(255) null,")
      sb.AppendLine("    EcrmStatus  nvarchar(255) null,")
      sb.AppendLine("    LastHppReceived datetime null,")
      sb.AppendLine("    HppSemaphoreGuid uniqueidentifier null,")
      sb.AppendLine("    HppSemaphoreDate datetime null,")
      sb.AppendLine("    HppPaused smallint not null constraint DF_USysInfo_HppPaused default ((0)),")
      sb.AppendLine("    db_AblyAppId nvarchar(255) null,")
      sb.AppendLine("    db_AblyAPIKey nvarchar(255) null,")
      sb.AppendLine("    LicensingSemaphoreGuid uniqueidentifier null,")
      sb.AppendLine("    LicensingSemaphoreDate datetime null,")
      sb.AppendLine("    Patch163 bit not null CONSTRAINT DF_USysInfo_Patch163 DEFAULT ((1)),")
      sb.AppendLine("    Patch168 bit not null CONSTRAINT DF_USysInfo_Patch168 DEFAULT ((1)),")
      sb.AppendLine("    Patch182 bit not null CONSTRAINT DF_USysInfo_Patch182 DEFAULT ((1)),")
      sb.AppendLine("    Patch188 bit not null CONSTRAINT DF_USysInfo_Patch188 DEFAULT ((1)),")
      sb.AppendLine("    StatementInvoiceLastModifiedDate datetime null,")
      sb.AppendLine("    StatementCreditMemoLastModifiedDate datetime null,")
      sb.AppendLine("    StatementPaymentLastModifiedDate datetime null,")
      sb.AppendLine("    InvoiceLastModifiedDate datetime null,")
      ' A bare insert gets 5 here and 4 for SMSSegmentIntervalSeconds; QboTraceDate below is NOT
      ' NULL and falls back to its fixed date.
      sb.AppendLine("    GlobalProcessIntervalMinutes smallint not null constraint DF_USysInfo_GlobalProcessIntervalMinutes default (5),")
      sb.AppendLine("    ClientTimeZoneOffset integer null,")
      sb.AppendLine("    SMSSegmentIntervalSeconds smallint not null constraint DF_USysInfo_SMSSegmentIntervalSeconds default (4),")
      sb.AppendLine("    RegisterSMS smallint not null constraint DF_USysInfo_RegisterSMS DEFAULT (0),")
      sb.AppendLine("    AutoBillSemaphoreGuid uniqueidentifier null,")
      sb.AppendLine("    AutoBillSemaphoreDate datetime null,")
      sb.AppendLine("    IsCampaignValid smallint not null constraint DF_USysInfo_IsCampaignValid default (0),")
      sb.AppendLine("    QBListsLastSynced datetime null,")
      sb.AppendLine("db_MSId nvarchar(4000) NULL,")
      sb.AppendLine("db_MSKey nvarchar(4000) NULL,")
      sb.AppendLine("QboTraceDate datetime not null constraint DF_USysInfo_QboTraceDate default ('2001-01-01'),")
      sb.AppendLine("    CONSTRAINT [PK_USysInfo] PRIMARY KEY CLUSTERED ([id] ASC)) ON [PRIMARY];")
      Return sb.ToString
   End Function

   ''' <summary>
   ''' With no source database the count is forced to 1. Otherwise it is the row count of
   ''' tblLicense, read from m_Target. Returns an empty string, so it contributes no further SQL
   ''' text.
   ''' </summary>
   Public Overrides Function Finally_Do_This() As String
      Dim itemcount As Integer = 0
      If m_Source Is Nothing Then
         itemcount = 1
      Else
         ' count(*) yields a single row; the row-count and DBNull checks leave itemcount at 0 if
         ' the result is not shaped as expected.
         Using dt As DataTable = m_Target.Execute_DataTable("select count(*) as countof from tblLicense;")
            If dt.Rows.Count = 1 AndAlso IsDBNull(dt.Rows(0)(0)) = False Then
               itemcount = CInt(dt.Rows(0)(0))
            End If
         End Using
      End If
      ' A count of zero skips seeding, e.g. an empty tblLicense leaves USysInfo empty. Three
      ' licence rows insert one row whose id is whatever ss.Encrypt returns for "3".
      If itemcount > 0 Then
         Dim ss As New SSEncryption
         ' The parameter name is built from m_ParmPrefix both in the SQL text and in the parameter
         ' list, so both must use the same prefix for the value to bind.
         Dim sql As String = "insert into USysInfo (id) values (" & m_ParmPrefix & "parm)"
         Dim parameters As New List(Of KeyValuePair(Of String, Object))
         parameters.Add(New KeyValuePair(Of String, Object)(m_ParmPrefix & "parm", ss.Encrypt(CStr(itemcount))))
         ss = Nothing
         ' Because id is the primary key, inserting the same id value a second time fails.
         m_Target.Execute_Sql(sql, parameters)
      End If

      Return String.Empty
   End Function

End Class
