' Upgrades the target database schema in four release steps, each a public method that applies its
' changes against m_Target in a fixed order. Column additions are guarded by Field_Exists and new
' tables by Table_Exists, so a rerun skips them once they exist. Every object passed to do_Table
' outside a Table_Exists check is handed over again on every run. Each such object is built with
' m_Target, and a False result from do_Table throws an exception naming it, which stops the method
' so later steps never run. Steps that may depend on a new column are placed after the statement
' that adds it.
Imports BrateVik.Settings
Imports BrateVik.Data
Imports BrateVik.Helper

Partial Public Class Conversion
  Implements IConversion

  ''' <summary>
  ''' Adds Class columns to tblItemList and tblBulkUpdateItemList and several tblSetup2 flags, then
  ''' refreshes four objects through do_Table. This method opens no transaction of its own, so
  ''' unless the caller rolls back, columns added before a failure stay in place. A rerun then skips
  ''' them through the Field_Exists checks and retries the failed object.
  ''' </summary>
  Public Sub do_Update_1_0_178()
    If Not m_Target.Field_Exists("tblSetup2", "AssignClassesTo") Then
      ' Adding a NOT NULL column with a named default makes SQL Server fill every existing row
      ' with that default, so current tblSetup2 rows get 0 here. The same holds for each NOT NULL
      ' column with a default below.
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add AssignClassesTo smallint not null constraint DF_tblSetup2_AssignClassesTo DEFAULT (0);")
    End If
    
    If Not m_Target.Field_Exists("tblItemList", "Class") Then
      m_Target.Execute_Sql("alter table dbo.tblItemList add Class nvarchar(255) null;")
    End If
    
    If Not m_Target.Field_Exists("tblBulkUpdateItemList", "Class") Then
      m_Target.Execute_Sql("alter table dbo.tblBulkUpdateItemList add Class nvarchar(255) null;")
    End If
    
    ' Placed after both Class columns exist, so the object rebuilt here can refer to the new
    ' column. Moving it above those ALTER statements would hand it to do_Table before
    ' tblBulkUpdateItemList has Class.
    Dim lo_Table As ITable = New usptblBulkUpdateItemList(Nothing, m_Target)
    ' do_Table reports failure by returning False rather than by throwing. This check turns that
    ' into an exception naming the object and ends the method, and every later refresh follows the
    ' same pattern.
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on usptblBulkUpdateItemList.")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "QboClassTrackingPerTxn") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add QboClassTrackingPerTxn smallint not null constraint DF_tblSetup2_QboClassTrackingPerTxn default (0);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "QboClassTrackingPerTxnLine") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add QboClassTrackingPerTxnLine smallint not null constraint DF_tblSetup2_QboClassTrackingPerTxnLine default (0);")
    End If
    
    ' trgSetup2 is rebuilt after the two QboClassTracking columns exist but before SyncClassToQB
    ' is added. do_Update_1_0_179 rebuilds it again after its own tblSetup2 additions.
    lo_Table = New trgSetup2(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trgSetup2.")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "SyncClassToQB") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add SyncClassToQB smallint not null constraint DF_tblSetup2_SyncClassToQB DEFAULT (0);")
    End If
    
    ' Runs after tblItemList gained Class, so a definition over tblItemList columns can include
    ' it.
    lo_Table = New trigger2_tblItemList_raldaVia(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trigger2_tblItemList_raldaVia.")
    End If
    
    If Not m_Target.Field_Exists("raldaVia_Queue", "ActivityId") Then
      ' Nullable with no default, so queue rows that already exist hold NULL in ActivityId.
      m_Target.Execute_Sql("alter table dbo.raldaVia_Queue add ActivityId uniqueidentifier null;")
    End If
    
    ' This procedure is refreshed only after the ActivityId column is on raldaVia_Queue.
    lo_Table = New uspGetFleetQueue(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspGetFleetQueue.")
    End If
    
  End Sub
  
  ''' <summary>
  ''' Adds a single tblSetup2 flag whose default is -1, so existing rows take -1 rather than 0. No
  ''' object is refreshed in this step.
  ''' </summary>
  Public Sub do_Update_1_0_179()
    If Not m_Target.Field_Exists("tblSetup2", "QboGetProjects") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add QboGetProjects smallint not null constraint DF_tblSetup2_QboGetProjects DEFAULT (-1);")
    End If
    
  End Sub
  
  ''' <summary>
  ''' Adds customer billing and invoice layout columns, due-date columns on three tables, Mov
  ''' settings and three new tables, refreshing objects in between. Refreshes run one at a time. A
  ''' failure partway leaves earlier columns and objects in place, and everything after it waits for
  ''' the next run.
  ''' </summary>
  Public Sub do_Update_1_0_180()
    If Not m_Target.Field_Exists("tblSetup2", "QboBillParentCustomer") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add QboBillParentCustomer smallint not null constraint DF_tblSetup2_QboBillParentCustomer default (-1);")
    End If
    
    ' The per-customer column defaults to 0 while the tblSetup2 column of the same name defaults
    ' to -1. Existing customers and the setup row therefore start with different values.
    If Not m_Target.Field_Exists("tblCustomer", "QboBillParentCustomer") Then
      m_Target.Execute_Sql("alter table dbo.tblCustomer add QboBillParentCustomer smallint not null constraint DF_tblCustomer_QboBillParentCustomer default (0);")
    End If
    
    ' The eight objects refreshed next come after both QboBillParentCustomer columns exist and
    ' before any INV column is added. None of them can therefore rely on an INV column.
    Dim lo_Table As ITable = New uspGetPaymentProfiles(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspGetPaymentProfiles.")
    End If
    
    lo_Table = New uspJobFromProspectJob(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
    End If
    
    lo_Table = New uspUpdateScheduler(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspUpdateScheduler.")
    End If
    
    lo_Table = New uspiFleetJobsNew(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
    End If
    
    lo_Table = New uspGetTopCustomerId(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspGetTopCustomerId.")
    End If
    
    lo_Table = New vwSearchAll(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwSearchAll.")
    End If
    
    lo_Table = New vwSearchAllWithoutLastServiceDate(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwSearchAllWithoutLastServiceDate.")
    End If
    
    lo_Table = New vwWaitingList(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwWaitingList.")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVEnableTemplate") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVEnableTemplate smallint not null constraint DF_tblSetup2_INVEnableTemplate default (0);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVHeader") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVHeader nvarchar(50) null constraint DF_tblSetup2_INVHeader default 'Invoice';")
      ' SQL Server does not apply a default to existing rows when a nullable column is added, so
      ' current tblSetup2 rows would hold NULL. This update fills them with 'Invoice'. It sits
      ' inside the guard, so it runs only on the pass that creates the column and never overwrites
      ' a header set later.
      m_Target.Execute_Sql("update dbo.tblSetup2 set INVHeader = 'Invoice' where INVHeader is null;")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVType") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVType smallint not null constraint DF_tblSetup2_INVType default (1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVIncludeCompanyName") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVIncludeCompanyName smallint not null constraint DF_tblSetup2_INVIncludeCompanyName default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVIncludeServiceAddress") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVIncludeServiceAddress smallint not null constraint DF_tblSetup2_INVIncludeServiceAddress default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVIncludeJobInstructions") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVIncludeJobInstructions smallint not null constraint DF_tblSetup2_INVIncludeJobInstructions default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVNote1") Then
      ' INVNote1 and INVNote2 are nullable without a default, so existing rows start with NULL
      ' notes while their include flags below default to -1.
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVNote1 nvarchar(max) null;")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVNote2") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVNote2 nvarchar(max) null;")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVIncludeNote1") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVIncludeNote1 smallint not null constraint DF_tblSetup2_INVIncludeNote1 default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVIncludeNote2") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVIncludeNote2 smallint not null constraint DF_tblSetup2_INVIncludeNote2 default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVIncludeCustPO") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVIncludeCustPO smallint not null constraint DF_tblSetup2_INVIncludeCustPO default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVIncludeTerms") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVIncludeTerms smallint not null constraint DF_tblSetup2_INVIncludeTerms default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVIncludeJobName") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVIncludeJobName smallint not null constraint DF_tblSetup2_INVIncludeJobName default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVCustPricing") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVCustPricing smallint not null constraint DF_tblSetup2_INVCustPricing default (2);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVCustQty") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVCustQty smallint not null constraint DF_tblSetup2_INVCustQty default (-1);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVColor1") Then
      ' Both colour columns are int rather than smallint because their defaults, 11260901 and
      ' 15921906, are far above the smallint maximum of 32767. Existing rows receive these exact
      ' values.
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVColor1 int not null constraint DF_tblSetup2_INVColor1 default (11260901);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "INVColor2") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVColor2 int not null constraint DF_tblSetup2_INVColor2 default (15921906);")
    End If
    
    ' TxnDueDate is added to tblHistory before fnGetDueDate and uspAppendHistory are refreshed.
    ' The same add-then-refresh order repeats for tblBatchInvoice with usptmpWORpt, and for
    ' tblContractHistory with uspAppendContractHistory and the objects after it. Keep each column
    ' ahead of the refreshes that follow it.
    If Not m_Target.Field_Exists("tblHistory", "TxnDueDate") Then
      m_Target.Execute_Sql("alter table dbo.tblHistory add TxnDueDate datetime null;")
    End If
    
    lo_Table = New fnGetDueDate(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on fnGetDueDate.")
    End If
    
    lo_Table = New uspAppendHistory(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspAppendHistory.")
    End If
    
    If Not m_Target.Field_Exists("tblBatchInvoice", "TxnDueDate") Then
      m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add TxnDueDate datetime null;")
    End If
    
    lo_Table = New usptmpWORpt(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on usptmpWORpt.")
    End If
    
    If Not m_Target.Field_Exists("tblContractHistory", "TxnDueDate") Then
      m_Target.Execute_Sql("alter table dbo.tblContractHistory add TxnDueDate datetime null;")
    End If
    
    lo_Table = New uspAppendContractHistory(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspAppendContractHistory.")
    End If
    
    lo_Table = New vwContractHistoryInvoice(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwContractHistoryInvoice.")
    End If
    
    lo_Table = New usptmpWORptCustom(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on usptmpWORptCustom.")
    End If
    
    lo_Table = New usptmpWORptCustomGetRecord(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on usptmpWORptCustomGetRecord.")
    End If
    
    lo_Table = New uspUpdateWorkForce(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspUpdateWorkForce.")
    End If
    
    ' Unlike the refreshes above, this table is passed to do_Table only when missing, so an
    ' existing tblQBTerms is never handed over again on a rerun.
    If Not m_Target.Table_Exists("tblQBTerms") Then
      lo_Table = New tblQBTerms(Nothing, m_Target)
      If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on tblQBTerms.")
      End If
      
    End If
    
    lo_Table = New trigger2_tblQBLists_raldaVia(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trigger2_tblQBLists_raldaVia.")
    End If
    
    ' Runs after the tblQBTerms step, so the table is present here whether it already existed or
    ' was just created.
    lo_Table = New trgQBTerms(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trgQBTerms.")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "UseOfficeAddressOnInvoice") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add UseOfficeAddressOnInvoice smallint not null constraint DF_tblSetup2_UseOfficeAddressOnInvoice default (0);")
    End If
    
    ' The three tblUser class columns are nullable with no default, so existing users start with
    ' NULL in each.
    If Not m_Target.Field_Exists("tblUser", "LunchClass") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add LunchClass nvarchar(255) null;")
    End If
    
    If Not m_Target.Field_Exists("tblUser", "BreakClass") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add BreakClass nvarchar(255) null;")
    End If
    
    If Not m_Target.Field_Exists("tblUser", "UnaccountedClass") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add UnaccountedClass nvarchar(255) null;")
    End If
    
    lo_Table = New uspLocationFromProspectLocation(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")
    End If
    
    lo_Table = New uspLocationOrJobAdd(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspLocationOrJobAdd.")
    End If
    
    lo_Table = New uspHotlineNewJob(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspHotlineNewJob.")
    End If
    
    lo_Table = New uspRescheduleRecurringService(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
    End If
    
    ' Added before trgCustomerSchedule_Update and trgJobCustomDates_Update are rebuilt, so both
    ' refreshes come after the column exists.
    If Not m_Target.Field_Exists("tblSetup2", "JobReminderTriggerOnDateOnly") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add JobReminderTriggerOnDateOnly smallint not null constraint DF_tblSetup2_JobReminderTriggerOnDateOnly default (0);")
    End If
    
    lo_Table = New trgCustomerSchedule_Update(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trgCustomerSchedule_Update.")
    End If
    
    lo_Table = New trgJobCustomDates_Update(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trgJobCustomDates_Update.")
    End If
    
    ' The four Mov columns and tblMovUploadedIds are put in place before trgSetup2 is rebuilt a
    ' second time. Its new definition can then see every tblSetup2 column added by this method and
    ' by do_Update_1_0_178. tblMovTables is only ensured after that rebuild.
    If Not m_Target.Field_Exists("tblSetup2", "MovUpload") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovUpload smallint not null constraint DF_tblSetup2_MovUpload default (0);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "MovInterrupt") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovInterrupt smallint not null constraint DF_tblSetup2_MovInterrupt default (0);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "MovResetAll") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovResetAll smallint not null constraint DF_tblSetup2_MovResetAll default (0);")
    End If
    
    If Not m_Target.Field_Exists("tblSetup2", "MovTargetDbName") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovTargetDbName nvarchar(255) null;")
    End If
    
    ' Created only when absent, like tblQBTerms, so rows already in tblMovUploadedIds are not
    ' touched by a rerun.
    If Not m_Target.Table_Exists("tblMovUploadedIds") Then
      lo_Table = New tblMovUploadedIds(Nothing, m_Target)
      If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on tblMovUploadedIds.")
      End If
      
    End If
    
    lo_Table = New trgSetup2(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trgSetup2.")
    End If
    
    If Not m_Target.Table_Exists("tblMovTables") Then
      lo_Table = New tblMovTables(Nothing, m_Target)
      If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on tblMovTables.")
      End If
      
    End If
    
  End Sub
  
  ''' <summary>
  ''' Refreshes uspUpdateScheduler once more. do_Update_1_0_180 also refreshes it, so a database
  ''' passing through both steps has this object handed to do_Table twice.
  ''' </summary>
  Public Sub do_Update_1_0_181()
    Dim lo_Table As ITable = New uspUpdateScheduler(Nothing, m_Target)
    If Not do_Table(Nothing, lo_Table, Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspUpdateScheduler.")
    End If
    
  End Sub
  
End Class
