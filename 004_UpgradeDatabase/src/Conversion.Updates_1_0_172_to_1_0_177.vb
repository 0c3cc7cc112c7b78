' Applies a series of schema changes to the database behind m_Target, one public method per step
' numbered 1_0_172 through 1_0_177. Each method mixes two kinds of step: T-SQL alter or create
' statements run through m_Target.Execute_Sql, and objects built on m_Target that are handed to
' do_Table. Most alter or create statements run only when Field_Exists, Index_Exists or
' Table_Exists reports the column, index or table absent. A False result from do_Table becomes an
' exception naming the object. Within a method the steps run top to bottom, and the first throw
' skips everything after it. do_Update_1_0_175 reads and drops a default constraint that
' do_Update_1_0_173 adds, so 1_0_173 has to have run on the database first.
Imports BrateVik.Settings
Imports BrateVik.Helper
Imports BrateVik.Data

Partial Public Class Conversion
	Implements IConversion

	''' <summary>
	''' Adds three nullable datetime columns to USysInfo, then passes usptmpStatementsGetRecord to
	''' do_Table. The columns come first, so any object do_Table sets up that reads them finds them
	''' in place. Because the columns allow null, existing USysInfo rows hold null in them and no
	''' default constraint is needed.
	''' </summary>
	Public Sub do_Update_1_0_172()

		' Each add has its own existence check, so a database that already has some of the three
		' columns still gets the missing ones. The alter runs only when Field_Exists returns False
		' for that column.
		If Not m_Target.Field_Exists("USysInfo", "StatementInvoiceLastModifiedDate") Then
			m_Target.Execute_Sql("alter table dbo.USysInfo add StatementInvoiceLastModifiedDate datetime null;")
		End If

		If Not m_Target.Field_Exists("USysInfo", "StatementCreditMemoLastModifiedDate") Then
			m_Target.Execute_Sql("alter table dbo.USysInfo add StatementCreditMemoLastModifiedDate datetime null;")
		End If

		If Not m_Target.Field_Exists("USysInfo", "StatementPaymentLastModifiedDate") Then
			m_Target.Execute_Sql("alter table dbo.USysInfo add StatementPaymentLastModifiedDate datetime null;")
		End If

		Dim x_Table As ITable

		' Built with Nothing and m_Target, so do_Table works against the same database the alters
		' above changed. The single ITable variable is reused for every do_Table step in the
		' method, each New replacing the previous object.
		x_Table = New usptmpStatementsGetRecord(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpStatementsGetRecord.")
		End If

	End Sub

	''' <summary>
	''' Adds user flag columns, reminder auto-send settings and dates, upload timing settings,
	''' process-interval and time-zone settings, a RowVer column and a history note column,
	''' interleaved with many do_Table calls. Column adds sit ahead of the do_Table steps that
	''' follow them, so new steps should keep that order. A throw partway through skips every step
	''' after it.
	''' </summary>
	Public Sub do_Update_1_0_173()

		If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledAddProspects") Then
			' Adding a not null column to a table that already has rows needs a default. SQL
			' Server fills each existing tblUser row with 0, and the explicit constraint name lets
			' later code drop it by that name.
			m_Target.Execute_Sql("alter table dbo.tblUser add raldaViaEnabledAddProspects smallint not null CONSTRAINT DF_tblUser_raldaViaEnabledAddProspects DEFAULT ((0));")
		End If

		If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledAddProspectLocations") Then
			m_Target.Execute_Sql("alter table dbo.tblUser add raldaViaEnabledAddProspectLocations smallint not null CONSTRAINT DF_tblUser_raldaViaEnabledAddProspectLocations DEFAULT ((0));")
		End If

		If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledAddProspectJobs") Then
			m_Target.Execute_Sql("alter table dbo.tblUser add raldaViaEnabledAddProspectJobs smallint not null CONSTRAINT DF_tblUser_raldaViaEnabledAddProspectJobs DEFAULT ((0));")
		End If

		Dim x_Table As ITable

		x_Table = New vwProspectCenter(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwProspectCenter.")
		End If

		If Not m_Target.Field_Exists("tblSetupEmailJobReminder", "AutoSend") Then
			m_Target.Execute_Sql("alter table dbo.tblSetupEmailJobReminder add AutoSend smallint not null CONSTRAINT DF_tblSetupEmailJobReminder_AutoSend DEFAULT ((0));")
		End If

		If Not m_Target.Field_Exists("tblSetupEmailJobReminder", "DaysBeforeAutoSend") Then
			' DaysBeforeAutoSend is tinyint, so it holds 0 to 255. Existing rows start at 1, while
			' AutoSend starts at 0.
			m_Target.Execute_Sql("alter table dbo.tblSetupEmailJobReminder add DaysBeforeAutoSend tinyint not null CONSTRAINT DF_tblSetupEmailJobReminder_DaysBeforeAutoSend DEFAULT ((1));")
		End If

		' The same nullable date column goes on both tblCustomer and tblJobCustomDates. The lines
		' below repeat the pattern with SchedJobReminderMessageDate and the
		' tblSetupMessageJobReminder pair.
		If Not m_Target.Field_Exists("tblCustomer", "SchedJobReminderEmailDate") Then
			m_Target.Execute_Sql("alter table dbo.tblCustomer add SchedJobReminderEmailDate datetime null;")
		End If

		If Not m_Target.Field_Exists("tblJobCustomDates", "SchedJobReminderEmailDate") Then
			m_Target.Execute_Sql("alter table dbo.tblJobCustomDates add SchedJobReminderEmailDate datetime null;")
		End If

		If Not m_Target.Field_Exists("tblSetupMessageJobReminder", "AutoSend") Then
			m_Target.Execute_Sql("alter table dbo.tblSetupMessageJobReminder add AutoSend smallint not null CONSTRAINT DF_tblSetupMessageJobReminder_AutoSend DEFAULT ((0));")
		End If

		If Not m_Target.Field_Exists("tblSetupMessageJobReminder", "DaysBeforeAutoSend") Then
			m_Target.Execute_Sql("alter table dbo.tblSetupMessageJobReminder add DaysBeforeAutoSend tinyint not null CONSTRAINT DF_tblSetupMessageJobReminder_DaysBeforeAutoSend DEFAULT ((1));")
		End If

		If Not m_Target.Field_Exists("tblCustomer", "SchedJobReminderMessageDate") Then
			m_Target.Execute_Sql("alter table dbo.tblCustomer add SchedJobReminderMessageDate datetime null;")
		End If

		If Not m_Target.Field_Exists("tblJobCustomDates", "SchedJobReminderMessageDate") Then
			m_Target.Execute_Sql("alter table dbo.tblJobCustomDates add SchedJobReminderMessageDate datetime null;")
		End If

		' These do_Table steps come after all four SchedJobReminder date columns on tblCustomer
		' and tblJobCustomDates have been added, so the triggers and procedures that follow meet a
		' schema that already has them.
		x_Table = New trgCustomerSchedule_Update(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgCustomerSchedule_Update.")
		End If

		x_Table = New trgJobCustomDates_Update(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgJobCustomDates_Update.")
		End If

		x_Table = New uspCustomDatesAdd(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspCustomDatesAdd.")
		End If

		x_Table = New uspRescheduleRecurringService(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
		End If

		x_Table = New usptmpWORpt(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpWORpt.")
		End If

		x_Table = New usptmpWORptCustom(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpWORptCustom.")
		End If

		x_Table = New uspUpdateSchedJobReminderDate(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspUpdateSchedJobReminderDate.")
		End If

		If Not m_Target.Field_Exists("raldaVia_Settings", "ProspectListUploadStartTime") Then
			m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add ProspectListUploadStartTime datetime NULL;")
		End If

		If Not m_Target.Field_Exists("raldaVia_Settings", "ProspectListUploadIntervalMinutes") Then
			' Existing raldaVia_Settings rows get 1440, which is 24 hours expressed in minutes.
			' The start time and last time columns stay null until written.
			m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add ProspectListUploadIntervalMinutes int not null CONSTRAINT DF_raldaVia_Settings_ProspectListUploadIntervalMinutes DEFAULT ((1440));")
		End If

		If Not m_Target.Field_Exists("raldaVia_Settings", "ProspectListUploadLastTime") Then
			m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add ProspectListUploadLastTime datetime NULL;")
		End If

		x_Table = New uspHotlineNewJob(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspHotlineNewJob.")
		End If

		' The constraint is named explicitly because do_Update_1_0_175 drops
		' DF_USysInfo_GlobalProcessIntervalMinutes by this exact name. Under any other name, that
		' drop would fall into its catch block, and the re-add would fail because SQL Server
		' allows only one default per column.
		If Not m_Target.Field_Exists("USysInfo", "GlobalProcessIntervalMinutes") Then
			m_Target.Execute_Sql("alter table dbo.USysInfo add GlobalProcessIntervalMinutes smallint not null constraint DF_USysInfo_GlobalProcessIntervalMinutes default (5);")
		End If

		' ClientTimeZoneOffset has no default, so it stays null on existing rows. It is added
		' before fnTimeToUTC and the reminder procedures are passed to do_Table.
		If Not m_Target.Field_Exists("USysInfo", "ClientTimeZoneOffset") Then
			m_Target.Execute_Sql("alter table dbo.USysInfo add ClientTimeZoneOffset integer NULL;")
		End If

		x_Table = New fnTimeToUTC(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnTimeToUTC.")
		End If

		x_Table = New uspReminderEmailNeeded(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspReminderEmailNeeded.")
		End If

		x_Table = New uspReminderSMSNeeded(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspReminderSMSNeeded.")
		End If

		' timestamp is SQL Server's rowversion type: the server generates a value for each
		' existing and future row, which is why not null needs no default here. A table can hold
		' only one such column.
		If Not m_Target.Field_Exists("tblToDo", "RowVer") Then
			m_Target.Execute_Sql("alter table dbo.tblToDo add RowVer timestamp not null;")
		End If

		' nvarchar(max) null, so existing history rows get null. uspAppendHistory follows right
		' after the column exists.
		If Not m_Target.Field_Exists("tblHistory", "raldaViaNote") Then
			m_Target.Execute_Sql("alter table dbo.tblHistory add raldaViaNote nvarchar(max) null;")
		End If

		x_Table = New uspAppendHistory(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspAppendHistory.")
		End If

		x_Table = New vwProspectJobConvertedDate(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwProspectJobConvertedDate.")
		End If

		x_Table = New vwReportProspectJobs(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportProspectJobs.")
		End If

		x_Table = New vwReportProspectJobItems(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportProspectJobItems.")
		End If

		' Existing USysInfo rows get 4. The two SMS functions and the views below go to do_Table
		' once the column exists.
		If Not m_Target.Field_Exists("USysInfo", "SMSSegmentIntervalSeconds") Then
			m_Target.Execute_Sql("alter table dbo.USysInfo add SMSSegmentIntervalSeconds smallint not null constraint DF_USysInfo_SMSSegmentIntervalSeconds default (4);")
		End If

		x_Table = New fnIsGSM7(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnIsGSM7.")
		End If

		x_Table = New fnSMSNumSegments(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnSMSNumSegments.")
		End If

		x_Table = New vwCorrespondenceDue(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwCorrespondenceDue.")
		End If

		x_Table = New vwReportAssetUsage(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportAssetUsage.")
		End If

		x_Table = New vwReportJobCommission(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportJobCommission.")
		End If

		x_Table = New vwReportJobs(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportJobs.")
		End If

		x_Table = New vwReportProspectJobs(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportProspectJobs.")
		End If

		x_Table = New vwReportScheduleAdditionalDates(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
		End If

		x_Table = New vwReportScheduleAdditionalEmployees(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
		End If

		x_Table = New vwReportScheduling(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportScheduling.")
		End If

		x_Table = New vwReportServicedEquipment(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportServicedEquipment.")
		End If

		x_Table = New vwReportTimesheets(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportTimesheets.")
		End If

	End Sub

	''' <summary>
	''' Passes counting and waiting-list views to do_Table, adds an allocation setting ahead of
	''' vwItemAllocated and two raldaVia_Settings columns. It also passes usptmpStatementsGetRecord
	''' to do_Table again, the same object do_Update_1_0_172 handled.
	''' </summary>
	Public Sub do_Update_1_0_174()

		Dim x_Table As ITable

		x_Table = New vwPOsToBeReceivedCount(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwPOsToBeReceivedCount.")
		End If

		x_Table = New vwBillableItemsCount(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwBillableItemsCount.")
		End If

		x_Table = New vwWaitingList(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwWaitingList.")
		End If

		If Not m_Target.Field_Exists("tblSetup2", "InventoryAllocatedFrom") Then
			' Added before vwItemAllocated is passed to do_Table. Existing tblSetup2 rows get -1.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add InventoryAllocatedFrom smallint not null constraint DF_tblSetup2_InventoryAllocatedFrom default (-1);")
		End If

		x_Table = New vwItemAllocated(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwItemAllocated.")
		End If

		If Not m_Target.Field_Exists("raldaVia_Settings", "GCCollectIntervalMinutes") Then
			' GCCollectIntervalMinutes is an int defaulting to 30, and UseSyncWorkerThreads below
			' is a bit defaulting to 1. Both values are set on existing raldaVia_Settings rows
			' when the columns are added.
			m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add GCCollectIntervalMinutes int not null constraint DF_raldaVia_Settings_GCCollectIntervalMinutes default (30);")
		End If

		If Not m_Target.Field_Exists("raldaVia_Settings", "UseSyncWorkerThreads") Then
			m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add UseSyncWorkerThreads bit not null constraint DF_raldaVia_Settings_UseSyncWorkerThreads default (1);")
		End If

		x_Table = New usptmpStatementsGetRecord(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpStatementsGetRecord.")
		End If

	End Sub

	''' <summary>
	''' Adds invoice and estimate message columns, a SplitId column with its index, and the
	''' tblQBSubtotal table if missing. It also makes a one-off reset of
	''' GlobalProcessIntervalMinutes and passes several report, scheduler and workforce objects to
	''' do_Table.
	''' </summary>
	Public Sub do_Update_1_0_175()

		If Not m_Target.Field_Exists("tblSetup", "MsgCustomerInvoice") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup add MsgCustomerInvoice nvarchar(max) null;")
		End If

		If Not m_Target.Field_Exists("tblSetup", "MsgCustomerEstimate") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup add MsgCustomerEstimate nvarchar(max) null;")
		End If

		If Not m_Target.Field_Exists("tblTimeStamps", "SplitId") Then
			m_Target.Execute_Sql("alter table dbo.tblTimeStamps add SplitId uniqueidentifier null;")
		End If

		' The index check is separate from the column check, so a database where SplitId exists
		' but the index does not still gets the index. The filter makes it unique only over
		' non-null SplitId values: any number of rows may hold null, but two rows with the same
		' GUID make the create, and later inserts or updates, fail.
		If Not m_Target.Index_Exists("tblTimeStamps", "IX_tblTimeStamps_SplitId") Then
			m_Target.Execute_Sql("create unique nonclustered index IX_tblTimeStamps_SplitId ON dbo.tblTimeStamps (SplitId ASC) where SplitId is not null ON [PRIMARY];")
		End If

		Dim x_Table As ITable

		' tblQBSubtotal reaches do_Table only when Table_Exists reports it missing. The other
		' objects in this file, apart from raldaVia_Reminders, go to do_Table every time the
		' method runs.
		If Not m_Target.Table_Exists("tblQBSubtotal") Then
			x_Table = New tblQBSubtotal(Nothing, Me.m_Target)
			If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
				Throw New Exception("Upgrade failed on tblQBSubtotal.")
			End If
		End If

		x_Table = New usptmpWORptCustomGetRecord(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpWORptCustomGetRecord.")
		End If

		x_Table = New vwReportHistory(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportHistory.")
		End If

		x_Table = New uspiFleetJobsNew(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
		End If

		' Resets GlobalProcessIntervalMinutes from 30 to 5. The select reads one row. If it holds
		' 30, the named default constraint is dropped inside try/catch so a missing constraint
		' does not abort the batch, a default of 5 is added back, and every USysInfo row is set to
		' 5. Example: 30 becomes 5; a value of 10, or an empty table where the subquery gives
		' null, leaves everything unchanged. After one run the value is 5, so a rerun does
		' nothing. The statement needs the column from do_Update_1_0_173.
		m_Target.Execute_Sql("if (select top 1 GlobalProcessIntervalMinutes from dbo.USysInfo) = 30 begin " &
			 "   begin try alter table dbo.USysInfo drop constraint DF_USysInfo_GlobalProcessIntervalMinutes; end try begin catch end catch " &
			 "   alter table dbo.USysInfo add constraint DF_USysInfo_GlobalProcessIntervalMinutes default (5) for GlobalProcessIntervalMinutes; " &
			 "   update dbo.USysInfo set GlobalProcessIntervalMinutes = 5; " &
			 "end")

		x_Table = New vwReportHistoryServicedEquipment(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportHistoryServicedEquipment.")
		End If

		x_Table = New vwReportHistoryAssigns(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
		End If

		x_Table = New vwReportInvoice(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportInvoice.")
		End If

		If Not m_Target.Field_Exists("tblSetup2", "ServiceAgreementSendMemo") Then
			' Existing tblSetup2 rows get -1 for ServiceAgreementSendMemo.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add ServiceAgreementSendMemo smallint not null constraint DF_tblSetup2_ServiceAgreementSendMemo default (-1);")
		End If

		x_Table = New uspGetScheduler(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetScheduler.")
		End If

		x_Table = New vwiFleetWorforce(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwiFleetWorforce.")
		End If

	End Sub

	''' <summary>
	''' A single step: uspGetBatchInvoices is passed to do_Table, and a False result throws.
	''' </summary>
	Public Sub do_Update_1_0_176()

		Dim x_Table As ITable

		x_Table = New uspGetBatchInvoices(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetBatchInvoices.")
		End If

	End Sub

	''' <summary>
	''' Adds setting and flag columns first, then creates raldaVia_Reminders if missing and passes
	''' the function, trigger and procedures that follow to do_Table. It ends by passing
	''' vwCorrespondenceDue and vwProspectCenter to do_Table again, as do_Update_1_0_173 also did.
	''' </summary>
	Public Sub do_Update_1_0_177()

		If Not m_Target.Field_Exists("tblSetup2", "DisplaySiteQtyOnHand") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add DisplaySiteQtyOnHand smallint not null constraint DF_tblSetup2_DisplaySiteQtyOnHand DEFAULT (-1);")
		End If

		If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledPhoneCallsReminders") Then
			m_Target.Execute_Sql("alter table dbo.tblUser add raldaViaEnabledPhoneCallsReminders smallint not null CONSTRAINT DF_tblUser_raldaViaEnabledPhoneCallsReminders DEFAULT ((0));")
		End If

		' bit not null with default 0, so each existing tbliFleetDeviceSetup row starts with
		' ReminderListUploaded at 0.
		If Not m_Target.Field_Exists("tbliFleetDeviceSetup", "ReminderListUploaded") Then
			m_Target.Execute_Sql("alter table dbo.tbliFleetDeviceSetup add ReminderListUploaded bit not null constraint DF_tbliFleetDeviceSetup_ReminderListUploaded default (0);")
		End If

		' NTEditSeqUserId is added to tblCorrespondence, with 0 on existing rows, before
		' trgCorrespondenceReminders is passed to do_Table further down.
		If Not m_Target.Field_Exists("tblCorrespondence", "NTEditSeqUserId") Then
			m_Target.Execute_Sql("alter table dbo.tblCorrespondence add NTEditSeqUserId int not null constraint DF_tblCorrespondence_NTEditSeqUserId default (0);")
		End If

		Dim x_Table As ITable

		' Guarded like tblQBSubtotal, so an existing raldaVia_Reminders table is left as it is.
		' Later steps in this method handle the reminder function, trigger and procedures
		' separately.
		If Not m_Target.Table_Exists("raldaVia_Reminders") Then
			x_Table = New raldaVia_Reminders(Nothing, Me.m_Target)
			If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
				Throw New Exception("Upgrade failed on raldaVia_Reminders.")
			End If
		End If

		' Runs after the raldaVia_Reminders step, so if that table had to be created and do_Table
		' failed, the exception above keeps this and every later reminder step from running.
		x_Table = New fnActiveReminderDevicesExist(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnActiveReminderDevicesExist.")
		End If

		x_Table = New trgCorrespondenceReminders(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgCorrespondenceReminders.")
		End If

		x_Table = New uspiFleetRemindersForDevice(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspiFleetRemindersForDevice.")
		End If

		x_Table = New uspiFleetRemindersRefresh(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspiFleetRemindersRefresh.")
		End If

		x_Table = New uspPricingUpdateItemList(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspPricingUpdateItemList.")
		End If

		x_Table = New uspGetPopupNotifications(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetPopupNotifications.")
		End If

		If Not m_Target.Field_Exists("tblUser", "DisplayPopupNotifications") Then
			' Existing tblUser rows get 0 for DisplayPopupNotifications.
			m_Target.Execute_Sql("alter table dbo.tblUser add DisplayPopupNotifications smallint not null CONSTRAINT DF_tblUser_DisplayPopupNotifications DEFAULT (0);")
		End If

		' Runs after the tblCorrespondence column and the reminder objects above are in place.
		x_Table = New vwCorrespondenceDue(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwCorrespondenceDue.")
		End If

		x_Table = New usptblBulkUpdateItemList(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptblBulkUpdateItemList.")
		End If

		x_Table = New vwProspectCenter(Nothing, Me.m_Target)
		If Not do_Table(Nothing, x_Table, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwProspectCenter.")
		End If

	End Sub

End Class
