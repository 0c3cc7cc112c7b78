' Rebuilds the tblSetup2 settings table in the target database and carries its rows over from the
' source. The class does this by overriding TableBase members that each return one piece of SQL or
' metadata: the CREATE TABLE script, the identity-insert toggles, a source-to-target column map,
' the source SELECT and a seed insert. Select_Data_Sql adds a computed UserId column by matching
' each row's QACallAssign initials against tblUser. Get_Field_List then routes that UserId into
' the target QACallAssign and gives the source QACallAssign, plus several other source columns, an
' empty target name. The map is built from a zero-row query that adds its own UserId column, so
' the map and the source SELECT must keep producing the same extra column name.
Imports System.Text
Imports MiroRia
Imports ObraVan

''' <summary>
''' Only overrides and constructor settings live here; the source and target databases, TableName
''' and DependentProcs all belong to TableBase.
''' </summary>
Public Class tblSetup2
	Inherits TableBase

#Region "Constructor"
	''' <summary>
	''' Takes the source and target databases and registers this table with the base, along with the
	''' names of procedures listed as dependent on it.
	''' </summary>
	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		' The first argument is the table name as a string, and it must match the name used in the
		' literal SQL further down, because Select_Data_Sql and Insert_Initial_Data_SQL hard-code
		' tblSetup2 rather than reading TableName.
		MyBase.New("tblSetup2", pSource, pTarget)

		' These are plain strings added to the base's DependentProcs collection, so nothing checks
		' them when the code is built; a misspelt name only shows up wherever the base uses the
		' list.
		Me.DependentProcs.Add("uspCustomerAdd")
		Me.DependentProcs.Add("uspContractExpirationCheck")
		Me.DependentProcs.Add("uspGCalEventsNew")
		Me.DependentProcs.Add("uspGetUserDatabase")
		Me.DependentProcs.Add("uspProspectAdd")

		' The subquery in Select_Data_Sql returns a null UserId when no user matches, while the
		' target QACallAssign is NOT NULL with a default of 0. This flag is set on the base for
		' that null.
		UseDefaultIfNull = True
	End Sub
#End Region

#Region "Table Setup"
	''' <summary>Override this. Build your table creation sql here</summary>
	''' <param name="pCheckVerision"></param>
	''' <returns>table creation sql</returns>
	Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
		' Drop_Object is called on the base before any SQL is built, so it runs each time this
		' function is called, not only when the returned script is executed.
		Drop_Object()

		Dim vSB As New System.Text.StringBuilder
		' These batch settings are on when the CREATE TABLE runs, and SQL Server records them with
		' the table at creation time.
		vSB.AppendLine("SET ANSI_NULLS ON;")
		vSB.AppendLine("SET QUOTED_IDENTIFIER ON;")
		vSB.AppendLine("CREATE TABLE [dbo].[tblSetup2](")
		' SCounter is the identity key starting at 1 with step 1; the clustered primary key at the
		' end of the script is built on it.
		vSB.AppendLine("    [SCounter] [int] IDENTITY(1,1) NOT NULL,")
		' Produces SchedField1 through SchedField9. For Index = 3, for example, the appended line
		' is "[SchedField3] [nvarchar](50) NULL,".
		For Index As Integer = 1 To 9
			vSB.AppendLine("    [SchedField" & Index.ToString & "] [nvarchar](50) NULL,")
		Next
		' Flag-style smallint columns use 0 and -1 as their values. Through VB's Boolean
		' conversion, 0 reads as False and -1 reads as True, so a default of -1 makes the flag
		' start switched on.
		vSB.AppendLine("    [TrackComm] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_TrackComm] DEFAULT ((0)),")
		vSB.AppendLine("    [Networkcar] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_Networkcar] DEFAULT ((0)),")
		vSB.AppendLine("    [NCUsername] [nvarchar](50) NULL,")
		vSB.AppendLine("    [NCPassword] [nvarchar](50) NULL,")
		vSB.AppendLine("    [DCARAccount] [nvarchar](255) NULL,")
		vSB.AppendLine("    [NCFleetGpsInfoTime] [datetime] NULL,")
		vSB.AppendLine("    [WOEUDF] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_WOEUDF] DEFAULT ((0)),")
		vSB.AppendLine("    [QAEnable] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_QAEnable] DEFAULT ((0)),")
		vSB.AppendLine("    [QACallSchedule] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_QACallSchedule] DEFAULT ((0)),")
		vSB.AppendLine("    [QACallDays] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_QACallDays] DEFAULT ((0)),")
		' This target column is an int user key, while the source QACallAssign holds initials that
		' are compared with tblUser.UInitial. The int value comes from the UserId column mapped in
		' Get_Field_List, not from the source column of the same name.
		vSB.AppendLine("    [QACallAssign] [int] NOT NULL CONSTRAINT [DF_tblSetup2_QACallAssign] DEFAULT ((0)),")
		vSB.AppendLine("    [PostAsPending] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_PostAsPending] DEFAULT ((0)),")
		vSB.AppendLine("    [PostAsPendingBatch] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_PostAsPendingBatch] DEFAULT ((0)),")
		vSB.AppendLine("    [PostTimeSheetToQB] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_PostTimeSheetToQB] DEFAULT ((0)),")
		vSB.AppendLine("    [CalculateWeeklyOT] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_CalculateWeeklyOT] DEFAULT ((0)),")
		' These three hour thresholds default to 40, 8 and 12. Changing a default here affects
		' only rows inserted without a value, not rows copied with one.
		vSB.AppendLine("    [WeeklyOTHours] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_WeeklyOTHours] DEFAULT ((40)),")
		vSB.AppendLine("    [CalculateDailyOT] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_CalculateDailyOT] DEFAULT ((0)),")
		vSB.AppendLine("    [DailyOTHours] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_DailyOTHours] DEFAULT ((8)),")
		vSB.AppendLine("    [CalculateDoubleTimeOT] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_CalculateDoubleTimeOT] DEFAULT ((0)),")
		vSB.AppendLine("    [DoubleTimeOTHours] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_DoubleTimeOTHours] DEFAULT ((12)),")
		vSB.AppendLine("    [UseCaliforniaOTRule] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_UseCaliforniaOTRule] DEFAULT ((0)),")
		vSB.AppendLine("    [FirstDayOfWorkWeek] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_FirstDayOfWorkWeek] DEFAULT ((7)),")
		vSB.AppendLine("    [ProductionPayrollItem] [nvarchar](255) NULL,")
		vSB.AppendLine("    [TravelPayrollItem] [nvarchar](255) NULL,")
		vSB.AppendLine("    [OtherPayrollItem] [nvarchar](255) NULL,")
		vSB.AppendLine("    [ProductionServiceItem] [nvarchar](255) NULL,")
		vSB.AppendLine("    [TravelServiceItem] [nvarchar](255) NULL,")
		vSB.AppendLine("    [OtherServiceItem] [nvarchar](255) NULL,")
		vSB.AppendLine("    [Gearworks] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_Gearworks] DEFAULT ((0)),")
		vSB.AppendLine("    [PriceBreak] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_PriceBreak] DEFAULT ((0)),")
		vSB.AppendLine("    [UniqueAssetUsage] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_UniqueAssetUsage] DEFAULT ((0)),")
		vSB.AppendLine("    [IsUsingAccountNumbers] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_IsUsingAccountNumbers] DEFAULT ((0)),")
		vSB.AppendLine("    [DSchedShowHistory] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_DSchedShowHistory] DEFAULT ((0)),")
		vSB.AppendLine("    [QBNotesUpdate] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_QBNotesUpdate] DEFAULT ((0)),")
		vSB.AppendLine("    [ServiceAgreement] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreement] DEFAULT ((0)),")
		vSB.AppendLine("    [ServiceAgreementLabel] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementLabel] DEFAULT (('Service Agreement')),")
		vSB.AppendLine("    [ServiceAgreementType] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementType] DEFAULT ((4)),")
		vSB.AppendLine("    [ServiceAgreementNote1] [nvarchar](max) NULL,")
		vSB.AppendLine("    [ServiceAgreementNote2] [nvarchar](max) NULL,")
		vSB.AppendLine("    [ServiceAgreementJobs] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementJobs] DEFAULT ((0)),")
		vSB.AppendLine("    [ServiceAgreementEquipment] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementEquipment] DEFAULT ((0)),")
		vSB.AppendLine("    [ServiceAgreementExpirationLastChecked] [datetime] NULL,")
		' Like the other -1 defaults, these two start switched on for any row inserted without an
		' explicit value.
		vSB.AppendLine("    [ServiceAgreementPendingRenewal] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementPendingRenewal] DEFAULT ((-1)),")
		vSB.AppendLine("    [ServiceAgreementSendMemo] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementSendMemo] DEFAULT ((-1)),")
		vSB.AppendLine("    [ProspectJobNaming] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetup2_ProspectJobNaming] DEFAULT 'Prospect Name - Date',")
		vSB.AppendLine("    [QBListsCheck] [nvarchar](3) NOT NULL CONSTRAINT [DF_tblSetup2_QBListsCheck] DEFAULT (('Yes')),")
		vSB.AppendLine("    [ToBeEmailed] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ToBeEmailed] DEFAULT ((0)),")
		vSB.AppendLine("    [ToBeEmailedBatch] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ToBeEmailedBatch] DEFAULT ((0)),")
		vSB.AppendLine("    [SalesOrderCheck] [nvarchar](3) NOT NULL CONSTRAINT [DF_tblSetup2_SalesOrderCheck] DEFAULT (('No')),")
		vSB.AppendLine("    [EstimateCheck] [nvarchar](3) NOT NULL CONSTRAINT [DF_tblSetup2_EstimateCheck] DEFAULT (('No')),")
		vSB.AppendLine("    [LeadIntervalGuid] [uniqueidentifier] NULL,")
		vSB.AppendLine("    [LastLeadDownload] [datetime] NULL,")
		vSB.AppendLine("    [LeadDownloadIntervalMinutes] [smallint] NULL,")
		vSB.AppendLine("    [ClearJobInstructionsAfterPosting] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ClearJobInstructionsAfterPosting] DEFAULT ((0)),")
		vSB.AppendLine("    [QBDisableServiceAddr] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_QBDisableServiceAddr] DEFAULT ((0)),")
		vSB.AppendLine("    [QBDisableServiceAddrByCustomer] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_QBDisableServiceAddrByCustomer] DEFAULT ((0)),")
		vSB.AppendLine("    [gCalNumOfDays] [tinyint] NOT NULL CONSTRAINT [DF_tblSetup2_gCalNumOfDays] DEFAULT ((3)),")
		vSB.AppendLine("    [gCalDescription] [nvarchar](max) NULL,")
		vSB.AppendLine("    [gCalSummary] [nvarchar](max) NULL,")
		vSB.AppendLine("    [gCalLocation] [nvarchar](max) NULL,")
		vSB.AppendLine("    [gCalColorsRefreshed] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_gCalColorsRefreshed] DEFAULT ((0)),")
		vSB.AppendLine("    [gCalPurge] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_gCalPurge] DEFAULT ((0)),")
		vSB.AppendLine("    [gCalSyncNow] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_gCalSyncNow] DEFAULT ((0)),")
		vSB.AppendLine("    [TimesheetPostType] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_TimesheetPostType] DEFAULT ((0)),")
		vSB.AppendLine("    [BatchInvoiceItemDescType] [int] NOT NULL CONSTRAINT [DF_tblSetup2_BatchInvoiceItemDescType] DEFAULT ((0)),")
		vSB.AppendLine("    BeldaraSyncNow smallint NOT NULL CONSTRAINT DF_tblSetup2_BeldaraSyncNow DEFAULT ((0)),")
		vSB.AppendLine("    [POAndBillLastSynced] [datetime] NULL,")
		vSB.AppendLine("    [POAndBillSyncTime] [datetime] NULL,")
		vSB.AppendLine("    BeldaraSkipBinaryError smallint NOT NULL CONSTRAINT DF_tblSetup2_BeldaraSkipBinaryError DEFAULT ((0)),")
		vSB.AppendLine("    BeldaraSalvageProspectName nvarchar(255) null,")
		vSB.AppendLine("    [QBCompanyName] [nvarchar](255) NULL,")
		vSB.AppendLine("    [QBIsUsingPriceLevels] [int] NOT NULL CONSTRAINT [DF_tblSetup2_QBIsUsingPriceLevels] DEFAULT ((0)),")
		vSB.AppendLine("    [PostDateRange] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetup2_PostDateRange] DEFAULT 'This week',")
		vSB.AppendLine("    [PostFilterDatesBy] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_PostFilterDatesBy] DEFAULT ((1)),")
		vSB.AppendLine("    [PostQBInvoiceDateOverride] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetup2_PostQBInvoiceDateOverride] DEFAULT 'Completed Date',")
		vSB.AppendLine("    [PostIncludeIncomplete] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_PostIncludeIncomplete] DEFAULT ((0)),")
		vSB.AppendLine("    [EnableNewCustomWOProcess] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_EnableNewCustomWOProcess] DEFAULT ((-1)),")
		vSB.AppendLine("    [EnableNewGetPostWOProcess] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_EnableNewGetPostWOProcess] DEFAULT ((-1)),")
		vSB.AppendLine("    EnableBackupPrompts smallint not null constraint DF_tblSetup2_EnableBackupPrompts default (-1),")
		vSB.AppendLine("    BackupsToKeep smallint not null constraint DF_tblSetup2_BackupsToKeep default (0),")
		' The default of 4320 minutes works out to 4320 / 60 = 72 hours, which is three days.
		vSB.AppendLine("    BackupIntervalMinutes int not null constraint DF_tblSetup2_BackupIntervalMinutes default (4320),")
		vSB.AppendLine("    BackupStart datetime null,")
		vSB.AppendLine("    BackupComplete datetime null,")
		vSB.AppendLine("    BackupFolder nvarchar(255) null,")
		vSB.AppendLine("    YearsToKeepiFleetActivity smallint not null constraint DF_tblSetup2_YearsToKeepiFleetActivity default (0),")
		vSB.AppendLine("    YearsToKeepAuditLog smallint not null constraint DF_tblSetup2_YearsToKeepAuditLog default (0),")
		vSB.AppendLine("    FormsWarning smallint not null constraint DF_tblSetup2_FormsWarning DEFAULT (11),")
		vSB.AppendLine("    EnableEmailInvoiceAfterPosting smallint not null constraint DF_tblSetup2_EnableEmailInvoiceAfterPosting default (0),")
		vSB.AppendLine("    EnableEmailBatchInvoiceAfterPosting smallint not null constraint DF_tblSetup2_EnableEmailBatchInvoiceAfterPosting default (0),")
		vSB.AppendLine("    EnableEmailContractInvoiceAfterPosting smallint not null constraint DF_tblSetup2_EnableEmailContractInvoiceAfterPosting default (0),")
		vSB.AppendLine("    SaveSendMethodToQB smallint not null constraint DF_tblSetup2_SaveSendMethodToQB default (0),")
		vSB.AppendLine("    WOServicedEquipment smallint NOT NULL CONSTRAINT DF_tblSetup2_WOServicedEquipment DEFAULT (0),")
		vSB.AppendLine("    WOSEUDF smallint NOT NULL CONSTRAINT DF_tblSetup2_WOSEUDF DEFAULT (0),")
		vSB.AppendLine("    EnableQBOCustomerType smallint not null constraint DF_tblSetup2_EnableQBOCustomerType default (-1),")
		vSB.AppendLine("    BillableHrsMin decimal(18, 4) not null constraint DF_tblSetup2_BillableHrsMin default (0),")
		vSB.AppendLine("    BillableHrsRound decimal(18, 4) not null constraint DF_tblSetup2_BillableHrsRound default (0),")
		vSB.AppendLine("    QBDoNotSendJob smallint not null constraint DF_tblSetup2_QBDoNotSendJob default (0),")
		vSB.AppendLine("    DisableSearchFromClosing smallint not null constraint DF_tblSetup2_DisableSearchFromClosing default (0),")
		vSB.AppendLine("    InventoryAllocatedFrom smallint not null constraint DF_tblSetup2_InventoryAllocatedFrom default (-1),")
		vSB.AppendLine("    DisplaySiteQtyOnHand smallint not null constraint DF_tblSetup2_DisplaySiteQtyOnHand default (-1),")
		vSB.AppendLine("    AssignClassesTo smallint not null constraint DF_tblSetup2_AssignClassesTo default (0),")
		vSB.AppendLine("    SyncClassToQB smallint not null constraint DF_tblSetup2_SyncClassToQB default (0),")
		vSB.AppendLine("    QboClassTrackingPerTxn smallint not null constraint DF_tblSetup2_QboClassTrackingPerTxn default (0),")
		vSB.AppendLine("    QboClassTrackingPerTxnLine smallint not null constraint DF_tblSetup2_QboClassTrackingPerTxnLine default (0),")
		vSB.AppendLine("    QboBillParentCustomer smallint not null constraint DF_tblSetup2_QboBillParentCustomer default (-1),")
		vSB.AppendLine("    INVEnableTemplate smallint NOT NULL CONSTRAINT DF_tblSetup2_INVEnableTemplate DEFAULT (-1),")
		' This column is nullable but has a default. The default 'Invoice' applies only when an
		' insert omits the column; an explicit NULL copied from the source stays NULL. The same
		' holds for the other nullable header columns with defaults below.
		vSB.AppendLine("    INVHeader nvarchar(50) NULL CONSTRAINT DF_tblSetup2_INVHeader DEFAULT 'Invoice',")
		vSB.AppendLine("    INVType smallint NOT NULL CONSTRAINT DF_tblSetup2_INVType DEFAULT (1),")
		vSB.AppendLine("    INVIncludeCompanyName smallint NOT NULL CONSTRAINT DF_tblSetup2_INVIncludeCompanyName DEFAULT (-1),")
		vSB.AppendLine("    INVIncludeServiceAddress smallint NOT NULL CONSTRAINT DF_tblSetup2_INVIncludeServiceAddress DEFAULT (-1),")
		vSB.AppendLine("    INVIncludeJobInstructions smallint NOT NULL CONSTRAINT DF_tblSetup2_INVIncludeJobInstructions  DEFAULT (-1),")
		vSB.AppendLine("    INVNote1 nvarchar(max) NULL,")
		vSB.AppendLine("    INVNote2 nvarchar(max) NULL,")
		vSB.AppendLine("    INVIncludeNote1 smallint NOT NULL CONSTRAINT DF_tblSetup2_INVIncludeNote1 DEFAULT (-1),")
		vSB.AppendLine("    INVIncludeNote2 smallint NOT NULL CONSTRAINT DF_tblSetup2_INVIncludeNote2 DEFAULT (-1),")
		vSB.AppendLine("    INVIncludeCustPO smallint NOT NULL CONSTRAINT DF_tblSetup2_INVIncludeCustPO DEFAULT (-1),")
		vSB.AppendLine("    INVIncludeTerms smallint NOT NULL CONSTRAINT DF_tblSetup2_INVIncludeTerms DEFAULT (-1),")
		vSB.AppendLine("    INVIncludeJobName smallint NOT NULL CONSTRAINT DF_tblSetup2_INVIncludeJobName DEFAULT (-1),")
		vSB.AppendLine("    INVCustPricing smallint NOT NULL CONSTRAINT DF_tblSetup2_INVCustPricing DEFAULT (2),")
		vSB.AppendLine("    INVCustQty smallint NOT NULL CONSTRAINT DF_tblSetup2_INVCustQty DEFAULT (-1),")
		' The two color defaults are stored as plain int values and repeat unchanged for the
		' estimate, quote and receipt column groups.
		vSB.AppendLine("    INVColor1 int NOT NULL CONSTRAINT DF_tblSetup2_INVColor1 DEFAULT (11260901),")
		vSB.AppendLine("    INVColor2 int NOT NULL CONSTRAINT DF_tblSetup2_INVColor2 DEFAULT (15921906),")
		vSB.AppendLine("    INVHideInventoryItem smallint NOT NULL CONSTRAINT DF_tblSetup2_INVHideInventoryItem DEFAULT (0),")
		vSB.AppendLine("    NewEstEnableTemplate smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstEnableTemplate DEFAULT (-1),")
		' Like INVHeader, this default fills in only when the column is left out of an insert.
		vSB.AppendLine("    NewEstHeader nvarchar(50) NULL CONSTRAINT DF_tblSetup2_NewEstHeader DEFAULT 'Estimate',")
		vSB.AppendLine("    NewEstType smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstType DEFAULT (1),")
		vSB.AppendLine("    NewEstIncludeCompanyName smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstIncludeCompanyName DEFAULT (-1),")
		vSB.AppendLine("    NewEstIncludeServiceAddress smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstIncludeServiceAddress DEFAULT (-1),")
		vSB.AppendLine("    NewEstIncludeJobInstructions smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstIncludeJobInstructions  DEFAULT (-1),")
		vSB.AppendLine("    NewEstNote1 nvarchar(max) NULL,")
		vSB.AppendLine("    NewEstNote2 nvarchar(max) NULL,")
		vSB.AppendLine("    NewEstIncludeNote1 smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstIncludeNote1 DEFAULT (-1),")
		vSB.AppendLine("    NewEstIncludeNote2 smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstIncludeNote2 DEFAULT (-1),")
		vSB.AppendLine("    NewEstIncludeCustPO smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstIncludeCustPO DEFAULT (-1),")
		vSB.AppendLine("    NewEstIncludeTerms smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstIncludeTerms DEFAULT (-1),")
		vSB.AppendLine("    NewEstIncludeJobName smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstIncludeJobName DEFAULT (-1),")
		vSB.AppendLine("    NewEstCustPricing smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstCustPricing DEFAULT (2),")
		vSB.AppendLine("    NewEstCustQty smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstCustQty DEFAULT (-1),")
		vSB.AppendLine("    NewEstColor1 int NOT NULL CONSTRAINT DF_tblSetup2_NewEstColor1 DEFAULT (11260901),")
		vSB.AppendLine("    NewEstColor2 int NOT NULL CONSTRAINT DF_tblSetup2_NewEstColor2 DEFAULT (15921906),")
		vSB.AppendLine("    NewEstHideInventoryItem smallint NOT NULL CONSTRAINT DF_tblSetup2_NewEstHideInventoryItem DEFAULT (0),")
		vSB.AppendLine("    SAAutoBill smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBill DEFAULT (0),")
		' This header and SAAutoBillReceiptHeader follow the same nullable-with-default rule as
		' INVHeader.
		vSB.AppendLine("    SAAutoBillQuoteHeader nvarchar(50) NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteHeader DEFAULT 'Service Agreement Quote',")
		vSB.AppendLine("    SAAutoBillQuoteType smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteType DEFAULT (1),")
		vSB.AppendLine("    SAAutoBillQuoteIncludeCompanyName smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeCompanyName DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteIncludeServiceAddress smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeServiceAddress DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteIncludeSANotes smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeSANotes DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteNote1 nvarchar(max) NULL,")
		vSB.AppendLine("    SAAutoBillQuoteNote2 nvarchar(max) NULL,")
		vSB.AppendLine("    SAAutoBillQuoteIncludeNote1 smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeNote1 DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteIncludeNote2 smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeNote2 DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteIncludeSAName smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeSAName DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteIncludeSAType smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeSAType DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteCustPricing smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteCustPricing DEFAULT (2),")
		vSB.AppendLine("    SAAutoBillQuoteCustQty smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteCustQty DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteColor1 int NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteColor1 DEFAULT (11260901),")
		vSB.AppendLine("    SAAutoBillQuoteColor2 int NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteColor2 DEFAULT (15921906),")
		vSB.AppendLine("    SAAutoBillQuoteIncludeContractLength smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeContractLength DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteIncludeContractExpiry smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteIncludeContractExpiry DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillQuoteHideInventoryItem smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillQuoteHideInventoryItem DEFAULT (0),")
		vSB.AppendLine("    SAAutoBillReceiptHeader nvarchar(50) NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptHeader DEFAULT 'Service Agreement Receipt',")
		vSB.AppendLine("    SAAutoBillReceiptType smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptType DEFAULT (1),")
		vSB.AppendLine("    SAAutoBillReceiptIncludeCompanyName smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeCompanyName DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptIncludeServiceAddress smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeServiceAddress DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptIncludeSANotes smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeSANotes DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptNote1 nvarchar(max) NULL,")
		vSB.AppendLine("    SAAutoBillReceiptNote2 nvarchar(max) NULL,")
		vSB.AppendLine("    SAAutoBillReceiptIncludeNote1 smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeNote1 DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptIncludeNote2 smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeNote2 DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptIncludeSAName smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeSAName DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptIncludeSAType smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeSAType DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptCustPricing smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptCustPricing DEFAULT (2),")
		vSB.AppendLine("    SAAutoBillReceiptCustQty smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptCustQty DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptColor1 int NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptColor1 DEFAULT (11260901),")
		vSB.AppendLine("    SAAutoBillReceiptColor2 int NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptColor2 DEFAULT (15921906),")
		vSB.AppendLine("    SAAutoBillReceiptIncludeContractLength smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeContractLength DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptIncludeContractExpiry smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptIncludeContractExpiry DEFAULT (-1),")
		vSB.AppendLine("    SAAutoBillReceiptHideInventoryItem smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillReceiptHideInventoryItem DEFAULT (0),")
		vSB.AppendLine("    SAAutoBillSetPendingWhenDeclined smallint NOT NULL CONSTRAINT DF_tblSetup2_SAAutoBillSetPendingWhenDeclined DEFAULT (0),")
		vSB.AppendLine("    UseOfficeAddressOnInvoice smallint not null constraint DF_tblSetup2_UseOfficeAddressOnInvoice default (0),")
		vSB.AppendLine("    JobReminderTriggerOnDateOnly smallint not null constraint DF_tblSetup2_JobReminderTriggerOnDateOnly default (0),")
		vSB.AppendLine("    MovUpload smallint not null constraint DF_tblSetup2_MovUpload default (0),")
		vSB.AppendLine("    MovInterrupt smallint not null constraint DF_tblSetup2_MovInterrupt default (0),")
		vSB.AppendLine("    MovResetAll smallint not null constraint DF_tblSetup2_MovResetAll default (0),")
		vSB.AppendLine("    MovTargetDbName nvarchar(255) null,")
		vSB.AppendLine("    MovConvert smallint not null constraint DF_tblSetup2_MovConvert default (0),")
		vSB.AppendLine("    QboGetProjects smallint not null constraint DF_tblSetup2_QboGetProjects DEFAULT (0),")
		vSB.AppendLine("    BPIsRegistered smallint not null constraint DF_tblSetup2_BPIsRegistered default (-1),")
		vSB.AppendLine("    BPBusinessName nvarchar(1024) null,")
		vSB.AppendLine("    BPBusinessType nvarchar(128) null,")
		vSB.AppendLine("    BPCompanyType nvarchar(128) null,")
		vSB.AppendLine("    BPIndustry nvarchar(256) null,")
		vSB.AppendLine("    BPRegistrationIdentifier nvarchar(128) null,")
		vSB.AppendLine("    BPRegionOfOperations nvarchar(128) null,")
		vSB.AppendLine("    BPEmail nvarchar(1024) null,")
		vSB.AppendLine("    BPPhone nvarchar(128) null,")
		vSB.AppendLine("    BPStreet nvarchar(1024) null,")
		vSB.AppendLine("    BPCity nvarchar(1024) null,")
		vSB.AppendLine("    BPStateProvince nvarchar(256) null,")
		vSB.AppendLine("    BPPostal nvarchar(128) null,")
		vSB.AppendLine("    BPCountry nvarchar(128) null,")
		vSB.AppendLine("    BPStockExchange nvarchar(128) null,")
		vSB.AppendLine("    BPStockTicker nvarchar(128) null,")
		vSB.AppendLine("    BPWebsite nvarchar(2048) null,")
		vSB.AppendLine("    BPPrivacyPolicyUrl nvarchar(2048) null,")
		vSB.AppendLine("    BPTermsAndConditionsUrl nvarchar(2048) null,")
		' newid() gives every inserted row its own GUID when no value is supplied, so the seed row
		' from Insert_Initial_Data_SQL gets one automatically.
		vSB.AppendLine("    BPPolicyUrlId uniqueidentifier not null CONSTRAINT [DF_tblSetup2_BPPolicyUrlId] default (newid()),")
		vSB.AppendLine("    EnableRescheduleAllJobs smallint not null constraint DF_tblSetup2_EnableRescheduleAllJobs DEFAULT (0),")
		vSB.AppendLine("    LastSyncAllCustomersFromModifiedDate datetime null,")
		vSB.AppendLine("    ClosingDate datetime null,")
		vSB.AppendLine("    UseDepositItem smallint not null constraint DF_tblSetup2_UseDepositItem default (0),")
		vSB.AppendLine("    DepositItem nvarchar(255) null,")
		vSB.AppendLine("    MovAutoConvert smallint not null constraint DF_tblSetup2_MovAutoConvert default (0),")
		vSB.AppendLine("    MovShowAutoConvert smallint not null constraint DF_tblSetup2_MovShowAutoConvert default (-1),")
		vSB.AppendLine("    MovDbCreated smallint not null constraint DF_tblSetup2_MovDbCreated default (0),")
		vSB.AppendLine("    MovDataUploaded smallint not null constraint DF_tblSetup2_MovDataUploaded default (0),")
		vSB.AppendLine("    MovDataConverted smallint not null constraint DF_tblSetup2_MovDataConverted default (0),")
		vSB.AppendLine("    MovDbCopiedTo365 smallint not null constraint DF_tblSetup2_MovDbCopiedTo365 default (0),")
		vSB.AppendLine("    MovAutoError smallint not null constraint DF_tblSetup2_MovAutoError default (0),")
		vSB.AppendLine("    MovAutoStatus nvarchar(255) null,")
		vSB.AppendLine("    MovAutoMessage nvarchar(4000) null,")
		vSB.AppendLine("    MovSecondRunStage smallint not null constraint DF_tblSetup2_MovSecondRunStage default (0),")
		vSB.AppendLine("    MovSecondRunDbCopiedToSpb smallint not null constraint DF_tblSetup2_MovSecondRunDbCopiedToSpb default (0),")
		vSB.AppendLine("    MovSecondRunProcsUpdated smallint not null constraint DF_tblSetup2_MovSecondRunProcsUpdated default (0),")
		vSB.AppendLine("    MovSecondRunFinish smallint not null constraint DF_tblSetup2_MovSecondRunFinish default (0),")
		vSB.AppendLine("    MovSecondRunRestartProcCompleted smallint not null constraint DF_tblSetup2_MovSecondRunRestartProcCompleted default (0),")
		vSB.AppendLine("    MovSecondRunActionsComplete smallint not null constraint DF_tblSetup2_MovSecondRunActionsComplete default (0),")
		vSB.AppendLine("    MovDropboxUrl nvarchar(4000) null,")
		' SQL Server generates a timestamp value on every insert and update, and an explicit value
		' cannot be written into this column.
		vSB.AppendLine("    [RowVer] [timestamp] NOT NULL,")
		' The clustered primary key on SCounter is the last item in the column list, which is why
		' every line above it ends with a comma.
		vSB.AppendLine("    CONSTRAINT [PK_tblSetup2] PRIMARY KEY CLUSTERED ([SCounter] ASC)) ON [PRIMARY];")

		' The script is a single string of statements separated by semicolons and line breaks,
		' returned for the caller to execute.
		Return vSB.ToString
	End Function

	''' <summary>
	''' With IDENTITY_INSERT on, explicit SCounter values can be inserted, so copied rows can keep
	''' their source keys. SQL Server allows only one table per session to have it on at a time, so
	''' the Off statement has to follow before another table turns it on.
	''' </summary>
	Protected Overrides Function Identity_Insert_On() As String
		Return "set IDENTITY_INSERT [" & TableName & "] on;"
	End Function
	''' <summary>
	''' Uses the same bracketed TableName as Identity_Insert_On, so the pair always targets the same
	''' table.
	''' </summary>
	Protected Overrides Function Identity_Insert_Off() As String
		Return "set IDENTITY_INSERT [" & TableName & "] off;"
	End Function
	''' <summary>
	''' Returns a Hashtable keyed by source column name. Each value is a TxField pairing that source
	''' name with a target name, where an empty string stands for no target name.
	''' </summary>
	Protected Overrides Function Get_Field_List() As System.Collections.Hashtable
		Dim vResults As New Hashtable
		'Select the field list from the table being converted
		Dim vSql As String = "select top 1 *, 0 as UserId from [" & TableName & "] where 1 = 2"
		' The columns come from m_Source, so the map reflects the source table's layout, not the
		' layout created by Create_Table_Sql.
		Using vTable As DataTable = m_Source.Execute_DataTable(vSql)
			'Add the field mapping for each field in the table
			For Each vCol As DataColumn In vTable.Columns
				' Select Case takes the first matching branch, so the exact-name cases are tested
				' before the Req and four-character prefix rules below.
				Select Case vCol.ColumnName
					Case "UserId"
						' Sends the computed UserId into the target QACallAssign. For example, a
						' source row with initials 'AB' whose lowest matching UCounter is 5 lands
						' in the target with QACallAssign = 5.
						vResults.Add(vCol.ColumnName, New TxField(vCol.ColumnName, "QACallAssign"))
					Case "QACallAssign", "ProspectJobNaming", "DSchedDept"
						' The source QACallAssign holds initials, not an int key, so it gets an
						' empty target name. Its value reaches the target only indirectly, through
						' UserId.
						vResults.Add(vCol.ColumnName, New TxField(vCol.ColumnName, String.Empty))
					Case "DSchedBarZoom", "DSchedBarView", "EUDFTab", "AUUDFTab", "JItemUDFTab", "PJItemUDFTab"
						' The last four names here would also match the four-character prefixes
						' further down. Because this branch comes first, they never reach that
						' prefix test.
						vResults.Add(vCol.ColumnName, New TxField(vCol.ColumnName, String.Empty))
					Case Else
						' Any source column whose name starts with Req gets an empty target name,
						' whatever follows the prefix.
						If vCol.ColumnName.StartsWith("Req") Then
							vResults.Add(vCol.ColumnName, New TxField(vCol.ColumnName, String.Empty))
						Else
							' Left returns the whole name when it is shorter than four characters.
							' Such a name matches none of these four-character cases, so it falls
							' through to Case Else and maps to itself.
							Select Case Left(vCol.ColumnName, 4)
									'Udf tabs
								Case "PUDF", "CUDF", "JUDF", "EUDF", "AUUD", "JIte", "PJIt"
									' Each prefix catches every source column beginning with those
									' four characters, not just one named column. A new column
									' sharing a prefix would get an empty target name too.
									vResults.Add(vCol.ColumnName, New TxField(vCol.ColumnName, String.Empty))
								' This prefix also catches TimesheetPostType, which exists in the
								' new table, so that one column keeps its target of the same name.
								Case "Time"
									' The comparison ignores case, so TimesheetPostType in any
									' capitalization keeps the source spelling as its target name.
									' Every other column starting with Time gets an empty one; a
									' column named TimeIn, for example, maps to String.Empty.
									vResults.Add(vCol.ColumnName, New TxField(vCol.ColumnName, If(String.Equals(vCol.ColumnName, "TimesheetPostType", StringComparison.OrdinalIgnoreCase), vCol.ColumnName, String.Empty)))
								Case Else
									' Every column not caught above maps to a target column with
									' the identical name; TrackComm, for example, maps to
									' TrackComm. Such a column needs a matching column in
									' Create_Table_Sql.
									vResults.Add(vCol.ColumnName, New TxField(vCol.ColumnName, vCol.ColumnName))
							End Select
						End If
				End Select
			Next
		End Using
		' The table has one entry per source column plus the UserId entry.
		Return vResults
	End Function

	''' <summary>
	''' Returns the source query whose result columns are the ones Get_Field_List has mapped,
	''' including the extra UserId.
	''' </summary>
	Protected Overrides Function Select_Data_Sql() As String
		Dim vSB As New System.Text.StringBuilder
		' Initials are matched to tblUser.UInitial. If two users share the same initials, the
		' lowest UCounter is taken, so the setup row comes back once.
		vSB.AppendLine("SELECT s.*, (SELECT MIN(u.UCounter) FROM tblUser AS u WHERE u.UInitial = s.QACallAssign) as UserId ")
		' The table name is written literally here rather than taken from TableName, unlike the
		' identity-insert statements.
		vSB.AppendLine("FROM tblSetup2 AS s")

		Return vSB.ToString
	End Function

	''' <summary>
	''' Returns a seed insert naming only TrackComm. Every other column takes its declared default
	''' or NULL, and SCounter takes the next identity value, which is 1 on a freshly created table
	''' seeded at 1.
	''' </summary>
	Protected Overrides Function Insert_Initial_Data_SQL() As String
		Dim vSB As New System.Text.StringBuilder
		' At least one column has to be named for the VALUES form. TrackComm = 0 equals that
		' column's own default, so the resulting row is the same as an all-defaults row.
		vSB.AppendLine("insert into tblSetup2 (TrackComm)")
		vSB.AppendLine("values (0)")

		' The insert does not set IDENTITY_INSERT, so SCounter is generated rather than supplied.
		Return vSB.ToString
	End Function
#End Region

End Class
