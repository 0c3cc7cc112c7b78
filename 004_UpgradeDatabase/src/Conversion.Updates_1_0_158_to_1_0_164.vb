' Brings a target SQL Server database's schema forward through a series of numbered upgrade steps,
' each a Sub on the partial Conversion class that works only through the shared m_Target object.
' Column and foreign key additions each sit behind an existence or size check on m_Target, so
' running a step again leaves them alone. The remaining database objects are handed
' unconditionally to do_Table as freshly constructed UpgradeDatabase objects bound to m_Target.
' Any False from do_Table becomes an exception naming the object, which ends the step at that
' point. Within a step the statements run strictly top to bottom, and a newly created table can
' also get its indexes and keys through the same ITable instance once do_Table succeeds.
Imports SSDB

Partial Public Class Conversion
	Implements IConversion


  ''' <summary>
  ''' Runs in a fixed order. First comes the payment foreign key, then the setup, customer and job
  ''' column additions, then rebuilds of the job procedures and an execution of one of them, and
  ''' then the triggers. JobException is added to tblHistory just before uspAppendHistory and the
  ''' history report views are rebuilt, and three more procedures come last. If any do_Table call
  ''' fails, the objects listed after it in this method are not rebuilt on that run.
  ''' </summary>
  Sub do_Update_1_0_158()
    Dim sql As String

    ' WITH CHECK makes SQL Server validate every existing tblPayment row while adding the key. A
    ' single ContractId with no matching tblContractHistory.Id makes the ALTER fail, and because
    ' ForeignKey_Exists still finds no key afterwards, the next run tries again. The second
    ' statement in the same batch enables the constraint.
    If Not m_Target.ForeignKey_Exists("FK_tblPayment_ContractId") Then
      sql = "ALTER TABLE [dbo].[tblPayment] WITH CHECK ADD CONSTRAINT [FK_tblPayment_ContractId] " & _
            "FOREIGN KEY([ContractId]) REFERENCES [dbo].[tblContractHistory]([Id]); " & _
            "ALTER TABLE [dbo].[tblPayment] CHECK CONSTRAINT [FK_tblPayment_ContractId];"
      m_Target.Execute_Sql(sql)
    End If

    ' Adding a NOT NULL column to a table that already holds rows needs the named DEFAULT, because
    ' SQL Server fills the existing rows with it. After this runs, every current tblSetup row
    ' reads 0. Without a default, the ALTER would fail on a non-empty table.
    If Not m_Target.Field_Exists("tblSetup", "SAutomatedTaxItemGet") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup add SAutomatedTaxItemGet smallint NOT NULL CONSTRAINT DF_tblSetup_SAutomatedTaxItemGet DEFAULT (0);")
    End If

    If Not m_Target.Field_Exists("tblCustomer", "ASTItemStatus") Then
      m_Target.Execute_Sql("alter table dbo.tblCustomer add ASTItemStatus tinyint NOT NULL CONSTRAINT DF_tblCustomer_ASTItemStatus DEFAULT (0);")
    End If

    ' do_Table receives Nothing for three of its four arguments and only the new object in the
    ' second. Its Boolean result is the only failure signal checked here, and False throws before
    ' any later statement of this step runs.
    If Not do_Table(Nothing, New UpgradeDatabase.uspASTInvoice(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspASTInvoice.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspLocationOrJobAdd(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspLocationOrJobAdd.")
    End If

    ' Same NOT NULL plus named default pattern as above, so every existing settings row starts
    ' with LimitJobResends = 0 (false).
    If Not m_Target.Field_Exists("raldaVia_Settings", "LimitJobResends") Then
      m_Target.Execute_Sql("alter table raldaVia_Settings add LimitJobResends bit not null constraint DF_raldaVia_Settings_LimitJobResends default (0);")
    End If

    ' ForceResend and CustomDateId are nullable with no default, so existing job rows simply get
    ' NULL and no constraint name is involved.
    If Not m_Target.Field_Exists("raldaVia_Jobs", "ForceResend") Then
      m_Target.Execute_Sql("alter table raldaVia_Jobs add ForceResend bit NULL;")
    End If

    If Not m_Target.Field_Exists("raldaVia_Jobs", "CustomDateId") Then
      m_Target.Execute_Sql("alter table raldaVia_Jobs add CustomDateId uniqueidentifier NULL;")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspiFleetJobsCheckResend(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspiFleetJobsCheckResend.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspiFleetJobsNew(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspiFleetJobsToRemove(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspiFleetJobsToRemove.")
    End If

    ' Runs the procedure created above, so it must stay after both the column additions on
    ' raldaVia_Jobs and the recreation of uspiFleetJobsCheckResend.
    m_Target.Execute_Sql("exec dbo.uspiFleetJobsCheckResend 1;")

    ' The exec just above has no guard, so every run of this step executes the procedure again
    ' with argument 1. The triggers below are rebuilt only after that call has returned.
    If Not do_Table(Nothing, New UpgradeDatabase.trgCustomerSchedule_Update(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgCustomerSchedule_Update.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgJobCustomDates_Update(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgJobCustomDates_Update.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgDeviceSchedule_Update(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgDeviceSchedule_Update.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgJobAssigns_Delete(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgJobAssigns_Delete.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgJobAssigns_Insert(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgJobAssigns_Insert.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgJobAssigns_Update(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgJobAssigns_Update.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgJobCustomDates_Delete(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgJobCustomDates_Delete.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgUserSchedule_Update(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgUserSchedule_Update.")
    End If

    ' This is the only column addition in this step that follows object rebuilds. It stays ahead
    ' of uspAppendHistory and the vwReportHistory views below, so the column exists by the time
    ' those objects are recreated.
    If Not m_Target.Field_Exists("tblHistory", "JobException") Then
      m_Target.Execute_Sql("alter table dbo.tblHistory add JobException nvarchar(40) NULL;")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspAppendHistory(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspAppendHistory.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwReportHistory.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwReportHistoryAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwReportHistoryAdditionalTime.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwReportHistoryAssetUsage(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwReportHistoryAssetUsage.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwReportHistoryAssigns(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwReportHistoryAssigns.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwReportHistoryCommission(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwReportHistoryCommission.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwReportHistoryItems(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwReportHistoryItems.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwReportHistoryServicedEquipment(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwReportHistoryServicedEquipment.")
    End If

    ' vwTimestampColorValue is rebuilt here and again in do_Update_1_0_161. Both calls construct
    ' the same UpgradeDatabase class, so the second rebuild reproduces the same definition rather
    ' than an older one. The same holds for uspiFleetJobsNew, uspASTInvoice, uspLocationOrJobAdd
    ' and other objects repeated across steps.
    If Not do_Table(Nothing, New UpgradeDatabase.vwTimestampColorValue(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwTimestampColorValue.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspGetScheduler.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspGetBatchInvoices(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspGetBatchInvoices.")
    End If

    ' uspRescheduleRecurringService is rebuilt once more in do_Update_1_0_164, from the same
    ' class.
    If Not do_Table(Nothing, New UpgradeDatabase.uspRescheduleRecurringService(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspRescheduleRecurringService.")
    End If

  End Sub

  ''' <summary>
  ''' Rebuilds a single object with no guard in front of it, so repeating the step just rebuilds it
  ''' again.
  ''' </summary>
  Sub do_Update_1_0_159()

    If Not do_Table(Nothing, New UpgradeDatabase.vwWaitingList(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwWaitingList.")
    End If

  End Sub

  Sub do_Update_1_0_160()

    ' Resizes whenever Field_Size reports anything other than 16, in either direction. A reported
    ' 12 widens the column, while a reported 50 narrows it. When narrowing, SQL Server refuses the
    ' ALTER if any stored value is longer than 16 characters, rather than silently cutting it.
    If m_Target.Field_Size("tblHistory", "CResaleNumber") <> 16 Then
      m_Target.Execute_Sql("alter table dbo.tblHistory alter column CResaleNumber nvarchar(16) null")
    End If

  End Sub

  ''' <summary>
  ''' Mostly adds customer, settings, user and system-info columns, creates three tables if they are
  ''' absent, and rebuilds a long list of objects. Column additions are interleaved with the
  ''' rebuilds rather than grouped first. Table creation is the only place in this step where a
  ''' rebuild is itself skipped when the object already exists.
  ''' </summary>
  Sub do_Update_1_0_161()

    If Not m_Target.Field_Exists("tblCustomer", "raldaViaAlertColor") Then
      ' Existing customer rows receive the default 16777215 in this NOT NULL int column. New rows
      ' inserted without a value get the same number.
      m_Target.Execute_Sql("alter table dbo.tblCustomer add raldaViaAlertColor int not null constraint DF_tblCustomer_raldaViaAlertColor default ((16777215));")
    End If

    If Not m_Target.Field_Exists("tblCustomer", "raldaViaAlertMessage") Then
      m_Target.Execute_Sql("alter table dbo.tblCustomer add raldaViaAlertMessage nvarchar(255) null;")
    End If

    If Not m_Target.Field_Exists("tblCustomer", "raldaViaNote") Then
      m_Target.Execute_Sql("alter table dbo.tblCustomer add raldaViaNote nvarchar(max) null;")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspiFleetJobsNew(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgCustomerSchedule_Update(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgCustomerSchedule_Update.")
    End If

    If Not m_Target.Field_Exists("raldaVia_Settings", "CustomerListUploadStartTime") Then
      m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add CustomerListUploadStartTime datetime NULL;")
    End If

    If Not m_Target.Field_Exists("raldaVia_Settings", "CustomerListUploadIntervalMinutes") Then
      ' Existing settings rows get 1440, which in minutes is 24 hours. The start and last-time
      ' columns beside it are nullable, so they stay NULL until something writes them.
      m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add CustomerListUploadIntervalMinutes int not null CONSTRAINT DF_raldaVia_Settings_CustomerListUploadIntervalMinutes DEFAULT ((1440));")
    End If

    If Not m_Target.Field_Exists("raldaVia_Settings", "CustomerListUploadLastTime") Then
      m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add CustomerListUploadLastTime datetime NULL;")
    End If

    If Not m_Target.Field_Exists("tblCustomer", "PendingForQB") Then
      ' PendingForQB follows the smallint NOT NULL default 0 pattern, so every current customer
      ' row starts at 0.
      m_Target.Execute_Sql("alter table dbo.tblCustomer add PendingForQB smallint NOT NULL CONSTRAINT DF_tblCustomer_PendingForQB DEFAULT ((0));")
    End If

    If Not m_Target.Field_Exists("USysInfo", "db_AblyAppId") Then
      m_Target.Execute_Sql("alter table dbo.USysInfo add db_AblyAppId nvarchar(255) null;")
    End If

    If Not m_Target.Field_Exists("USysInfo", "db_AblyAPIKey") Then
      m_Target.Execute_Sql("alter table dbo.USysInfo add db_AblyAPIKey nvarchar(255) null;")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspHotlineNewJob(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspHotlineNewJob.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwSchedulerSearch(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwSchedulerSearch.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspGetTimeSheets(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspGetTimeSheets.")
    End If

    If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledAddJobs") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add raldaViaEnabledAddJobs smallint not null CONSTRAINT DF_tblUser_raldaViaEnabledAddJobs DEFAULT ((0));")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspUpdateCFullName(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspUpdateCFullName.")
    End If

    ' The table is created only when Table_Exists reports it missing. Once it exists, later runs
    ' skip both do_Table and the key creation, so nothing here alters the shape of an existing
    ' tblQBTransaction.
    If Not m_Target.Table_Exists("tblQBTransaction") Then
      Dim t As ITable = New UpgradeDatabase.tblQBTransaction(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then
        Throw New System.Exception("Upgrade failed on tblQBTransaction.")
      End If
      ' Keys and indexes are created on the same ITable instance, and only after do_Table has
      ' returned True. If do_Table fails, the throw above means no keys are attempted on a table
      ' that may not exist.
      t.Create_Indexes_And_Keys()
    End If
    ' The two dependent transaction tables are created after tblQBTransaction within the same
    ' step. Each uses the same guard, create, then keys sequence, and each is checked
    ' independently, so a run can create one of them while skipping another that already exists.
    If Not m_Target.Table_Exists("tblQBTransactionItem") Then
      Dim t As ITable = New UpgradeDatabase.tblQBTransactionItem(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then
        Throw New System.Exception("Upgrade failed on tblQBTransactionItem.")
      End If
      t.Create_Indexes_And_Keys()
    End If
    If Not m_Target.Table_Exists("tblQBTransactionLinkedTxn") Then
      Dim t As ITable = New UpgradeDatabase.tblQBTransactionLinkedTxn(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then
        Throw New System.Exception("Upgrade failed on tblQBTransactionLinkedTxn.")
      End If
      t.Create_Indexes_And_Keys()
    End If

    ' From here to the end of the step everything is rebuilt unconditionally, apart from the two
    ' licensing columns, which keep their existence guards.
    If Not do_Table(Nothing, New UpgradeDatabase.ttStatement(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on ttStatement.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.usptmpStatementsCustomers(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on usptmpStatementsCustomers.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.usptmpStatementsCustomersGetRecord(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on usptmpStatementsCustomersGetRecord.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.usptmpStatements(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on usptmpStatements.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.usptmpStatementsGetRecord(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on usptmpStatementsGetRecord.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.usptmpStatementsGetRecordInsert(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on usptmpStatementsGetRecordInsert.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.usptmpItemSearch(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on usptmpItemSearch.")
    End If

    If Not m_Target.Field_Exists("USysInfo", "LicensingSemaphoreGuid") Then
      ' Both licensing semaphore columns are nullable without defaults, so existing USysInfo rows
      ' hold NULL until written. They are added before uspMsgSemaphore is rebuilt below.
      m_Target.Execute_Sql("alter table dbo.USysInfo add LicensingSemaphoreGuid uniqueidentifier null;")
    End If

    If Not m_Target.Field_Exists("USysInfo", "LicensingSemaphoreDate") Then
      m_Target.Execute_Sql("alter table dbo.USysInfo add LicensingSemaphoreDate datetime null;")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspMsgSemaphore(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspMsgSemaphore.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwTimestampColorValue(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwTimestampColorValue.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgtblSetupScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgtblSetupScheduler.")
    End If

  End Sub

  ''' <summary>
  ''' Adds one nullable setup column, then rebuilds the setup trigger, the scheduler procedure and
  ''' the currency-format function. The trigger and procedure were already rebuilt in earlier steps
  ''' from the same classes.
  ''' </summary>
  Sub do_Update_1_0_162()

    If Not m_Target.Field_Exists("tblSetup2", "BeldaraSalvageProspectName") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add BeldaraSalvageProspectName nvarchar(255) null;")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.trgtblSetupScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgtblSetupScheduler.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspGetScheduler.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.fnFormatCurrency4(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on fnFormatCurrency4.")
    End If

  End Sub

  ''' <summary>
  ''' The longest stretch of column work here is spread between object rebuilds. It includes a
  ''' row-version column, several purchase-order columns, flag columns in USysInfo and tblSalesTax,
  ''' and two tables created only when missing. Unlike the tables in do_Update_1_0_161, these two
  ''' are not followed by a Create_Indexes_And_Keys call in this method.
  ''' </summary>
  Sub do_Update_1_0_163()

    If Not m_Target.Field_Exists("tblSetup2", "QBDoNotSendJob") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add QBDoNotSendJob smallint not null constraint DF_tblSetup2_QBDoNotSendJob default (0);")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.uspLocationOrJobAdd(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspLocationOrJobAdd.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.uspJobFromProspectJob(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspJobFromProspectJob.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.trgDeviceSchedule_Update(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgDeviceSchedule_Update.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.trgiFleetDeviceSetup_Delete(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on trgiFleetDeviceSetup_Delete.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.uspCustomerLocations(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspCustomerLocations.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspCheckDuplicateSMSNumber(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspCheckDuplicateSMSNumber.")
    End If

    If Not m_Target.Field_Exists("tbliFleetDeviceSetup", "RowVer") Then
      ' A timestamp (rowversion) column can be added as NOT NULL without a default, because SQL
      ' Server generates its values for existing rows itself. A table may hold only one such
      ' column, so the Field_Exists guard also keeps a rerun from attempting a second.
      m_Target.Execute_Sql("alter table dbo.tbliFleetDeviceSetup add RowVer timestamp not null;")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.vwReportTimesheets(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on vwReportTimesheets.")
    End If

    If Not m_Target.Field_Exists("tblSalesTax", "QboDupPref") Then
      ' QboDupPref is a nullable bit without default, so existing tax rows read NULL, not 0.
      m_Target.Execute_Sql("alter table dbo.tblSalesTax add QboDupPref bit null;")
    End If

    If Not m_Target.Field_Exists("USysInfo", "Patch163") Then
      ' Patch163 starts at 0 on the existing USysInfo rows through its named default constraint.
      m_Target.Execute_Sql("alter table dbo.USysInfo add Patch163 bit not null CONSTRAINT DF_USysInfo_Patch163 DEFAULT ((0));")
    End If

    If Not m_Target.Field_Exists("tblPurchaseOrder", "raldaViaRecieveType") Then
      ' The column name keeps its spelling as written, and Field_Exists checks that exact
      ' spelling. Changing the spelling in one place but not the other would make every run try to
      ' add the column again.
      m_Target.Execute_Sql("alter table dbo.tblPurchaseOrder add raldaViaRecieveType smallint not null constraint DF_tblPurchaseOrder_raldaViaRecieveType DEFAULT (0);")
    End If
    ' raldaViaReceiveRefNum is nullable with no default, so existing rows get NULL.
    If Not m_Target.Field_Exists("tblPurchaseOrder", "raldaViaReceiveRefNum") Then
      m_Target.Execute_Sql("alter table dbo.tblPurchaseOrder add raldaViaReceiveRefNum nvarchar(21) null;")
    End If
    If Not m_Target.Field_Exists("tblPurchaseOrder", "raldaViaReceiveMemo") Then
      m_Target.Execute_Sql("alter table dbo.tblPurchaseOrder add raldaViaReceiveMemo nvarchar(max) null;")
    End If

    If Not m_Target.Field_Exists("USysInfo", "db_flags04") Then
      ' The bracketed identifiers are equivalent to the unbracketed style used elsewhere, and
      ' existing rows get 0 from the named default.
      m_Target.Execute_Sql("alter table dbo.USysInfo add db_flags04 [int] NOT NULL CONSTRAINT [DF_USysInfo_db_flags04] DEFAULT ((0));")
    End If

    ' tblItemReceipt is checked before tblItemReceiptItem, and each is created only if
    ' Table_Exists reports it missing.
    If Not m_Target.Table_Exists("tblItemReceipt") Then
      Dim t As ITable = New UpgradeDatabase.tblItemReceipt(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then
        Throw New System.Exception("Upgrade failed on tblItemReceipt.")
      End If
    End If
    If Not m_Target.Table_Exists("tblItemReceiptItem") Then
      Dim t As ITable = New UpgradeDatabase.tblItemReceiptItem(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then
        Throw New System.Exception("Upgrade failed on tblItemReceiptItem.")
      End If
    End If

    ' The remaining rebuilds in this step reuse classes already run in earlier steps, so they
    ' produce the same definitions again.
    If Not do_Table(Nothing, New UpgradeDatabase.uspHotlineNewJob(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspHotlineNewJob.")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspGetFleetQueue(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspGetFleetQueue.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.uspASTInvoice(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspASTInvoice.")
    End If
    If Not do_Table(Nothing, New UpgradeDatabase.uspiFleetJobsNew(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
    End If

  End Sub

  ''' <summary>
  ''' Adds one flag column to tblSalesTax and rebuilds the recurring-service procedure, in that
  ''' order.
  ''' </summary>
  Sub do_Update_1_0_164()

    If Not m_Target.Field_Exists("tblSalesTax", "IsUserDefined") Then
      ' IsUserDefined is NOT NULL with default 0, so every existing sales tax row is marked 0 when
      ' the column appears.
      m_Target.Execute_Sql("alter table dbo.tblSalesTax add IsUserDefined smallint not null constraint DF_tblSalesTax_IsUserDefined default (0);")
    End If

    If Not do_Table(Nothing, New UpgradeDatabase.uspRescheduleRecurringService(Nothing, m_Target), Nothing, Nothing) Then
      Throw New System.Exception("Upgrade failed on uspRescheduleRecurringService.")
    End If

  End Sub

End Class
