' Brings a SQL Server database schema forward through three upgrade steps, one method per step,
' with each step's SQL sent through the shared m_Target connection. Changes to columns, indexes,
' tables and foreign keys sit behind existence checks, so running a step again skips work that is
' already in place. The ITable objects built with no check are passed to do_Table on every run. A
' False result from do_Table throws, which stops the current step; these methods do not undo
' statements that already ran. Inside do_Update_1_0_155, tables are created before the columns and
' foreign keys that reference them.
Partial Public Class Conversion
  Implements IConversion

  ''' <summary>
  ''' Runs as one long sequence. Each guarded block checks the live schema first, so if a run stops
  ''' partway, the next run picks up at the first change that is still missing.
  ''' </summary>
  Public Sub do_Update_1_0_155()

    If Not m_Target.Field_Exists("tblAssets", "AMaintReq") Then
      ' The column is NOT NULL with a named default, so SQL Server fills every existing asset row
      ' with 0 and the ALTER succeeds on a table that already has rows.
      m_Target.Execute_Sql("alter table dbo.tblAssets add AMaintReq smallint NOT NULL CONSTRAINT DF_tblAssets_AMaintReq DEFAULT (0);")
    End If

    If Not m_Target.Field_Exists("tblSetup", "SAutomatedTaxEnabled") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup add SAutomatedTaxEnabled smallint NOT NULL CONSTRAINT DF_tblSetup_SAutomatedTaxEnabled DEFAULT (0);")
    End If

    ' Holds the foreign-key SQL batch built further down. It stays empty when no change is needed.
    Dim s As String
    ' o is reused for each object that has no existence check. do_Table gets the same argument
    ' pattern every time, with only the ITable changing.
    Dim o As ITable = New uspCustomerFromProspect(Nothing, m_Target)
    ' A False result aborts the whole update at this point, and the object name in the message
    ' shows where it stopped.
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCustomerFromProspect.")
    o = New fnGroupTaxCalc(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on fnGroupTaxCalc.")
    o = New vwJobTotals(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwJobTotals.")
    o = New uspUpdateWorkForce(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspUpdateWorkForce.")
    o = New uspCustomDatesAdd(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCustomDatesAdd.")


    ' Tables are created only when missing, so an existing table keeps its data.
    If Not m_Target.Table_Exists("tblSetupUDFFormatType") Then
      Dim t As ITable = New tblSetupUDFFormatType(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblSetupUDFFormatType.")
      ' Seed rows go in only on the run that creates the table, so a second run cannot insert them
      ' twice.
      t.Insert_Initial_Data()
    End If

    If Not m_Target.Table_Exists("tblSetupUDFByType") Then
      Dim t As ITable = New tblSetupUDFByType(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblSetupUDFByType.")
    End If

    If Not m_Target.Table_Exists("tblSetupUDFDropDown") Then
      Dim t As ITable = New tblSetupUDFDropDown(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblSetupUDFDropDown.")
    End If

    ' tblSetupEquipmentType and tblEquipmentGroup must exist before the tblEquipment foreign keys
    ' below, because a foreign key cannot reference a missing table.
    If Not m_Target.Table_Exists("tblSetupEquipmentType") Then
      Dim t As ITable = New tblSetupEquipmentType(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblSetupEquipmentType.")
      ' Indexes and keys are added after do_Table has created the table, because they need the
      ' table to exist.
      t.Create_Indexes_And_Keys()
    End If

    If Not m_Target.Table_Exists("tblEquipmentGroup") Then
      Dim t As ITable = New tblEquipmentGroup(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblEquipmentGroup.")
      t.Create_Indexes_And_Keys()
    End If

    If Not m_Target.Table_Exists("tblEquipmentServiced") Then
      Dim t As ITable = New tblEquipmentServiced(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblEquipmentServiced.")
      t.Create_Indexes_And_Keys()
    End If

    If Not m_Target.Table_Exists("tblHistoryEquipmentServiced") Then
      Dim t As ITable = New tblHistoryEquipmentServiced(Nothing, m_Target)
      If Not do_Table(Nothing, t, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblHistoryEquipmentServiced.")
      t.Create_Indexes_And_Keys()
    End If

    If Not m_Target.Field_Exists("tblEquipment", "ETypeId") Then
      ' The column is nullable, so existing equipment rows get null and the foreign key does not
      ' require them to point at a type row.
      m_Target.Execute_Sql("alter table dbo.tblEquipment add ETypeId uniqueidentifier null constraint FK_tblEquipment_tblSetupEquipmentType foreign key (ETypeId) references tblSetupEquipmentType (Id);")
    End If

    ' The index has its own check, separate from the column check, so it is still created when a
    ' previous run added the column but stopped before the index.
    If Not m_Target.Index_Exists("tblEquipment", "IX_tblEquipment_ETypeId") Then
      m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblEquipment_ETypeId ON dbo.tblEquipment (ETypeId ASC) ON [PRIMARY];")
    End If

    If Not m_Target.Field_Exists("tblEquipment", "EGroupId") Then
      m_Target.Execute_Sql("alter table dbo.tblEquipment add EGroupId uniqueidentifier null constraint FK_tblEquipment_tblEquipmentGroup foreign key (EGroupId) references tblEquipmentGroup (Id);")
    End If

    If Not m_Target.Index_Exists("tblEquipment", "IX_tblEquipment_EGroupId") Then
      m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblEquipment_EGroupId ON dbo.tblEquipment (EGroupId ASC) ON [PRIMARY];")
    End If

    ' Built after the equipment tables and the tblEquipment ETypeId and EGroupId columns exist.
    o = New vwEquipmentGroup(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwEquipmentGroup.")

    If Not m_Target.Field_Exists("tblSetup2", "WOServicedEquipment") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add WOServicedEquipment smallint not null constraint DF_tblSetup2_WOServicedEquipment default ((0));")
    End If

    If Not m_Target.Field_Exists("tblSetup2", "WOSEUDF") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add WOSEUDF smallint not null constraint DF_tblSetup2_WOSEUDF default ((0));")
    End If

    o = New usptmpWORptCustom(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpWORptCustom.")
    o = New vwReportServicedEquipment(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportServicedEquipment.")
    o = New vwReportHistoryServicedEquipment(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportHistoryServicedEquipment.")

    ' The foreign-key blocks below use three cases. If the key is missing, it is added with ON
    ' DELETE CASCADE. If the key exists without cascade, it is dropped and re-added with cascade.
    ' If the key already cascades, s stays empty and nothing runs.
    s = ""

    If Not m_Target.ForeignKey_Exists("FK_tblEquipmentAttachment_EquipmentId") Then
      ' WITH CHECK validates existing rows, so the ADD fails if any attachment's EquipmentId has
      ' no matching tblEquipment Id. The trailing CHECK CONSTRAINT leaves the key enabled.
      s = "ALTER TABLE [dbo].[tblEquipmentAttachment] WITH CHECK ADD CONSTRAINT [FK_tblEquipmentAttachment_EquipmentId] FOREIGN KEY([EquipmentId]) REFERENCES [dbo].[tblEquipment] ([Id]) ON DELETE CASCADE; ALTER TABLE [dbo].[tblEquipmentAttachment] CHECK CONSTRAINT [FK_tblEquipmentAttachment_EquipmentId];"
    ElseIf Not m_Target.ForeignKeyWithCascadeDelete_Exists("FK_tblEquipmentAttachment_EquipmentId") Then
      ' The drop and re-add go in one batch because a constraint's delete rule cannot be changed
      ' in place.
      s = "ALTER TABLE [dbo].[tblEquipmentAttachment] DROP CONSTRAINT [FK_tblEquipmentAttachment_EquipmentId]; ALTER TABLE [dbo].[tblEquipmentAttachment] WITH CHECK ADD CONSTRAINT [FK_tblEquipmentAttachment_EquipmentId] FOREIGN KEY([EquipmentId]) REFERENCES [dbo].[tblEquipment] ([Id]) ON DELETE CASCADE; ALTER TABLE [dbo].[tblEquipmentAttachment] CHECK CONSTRAINT [FK_tblEquipmentAttachment_EquipmentId];"
    End If

    If s <> "" Then
      m_Target.Execute_Sql(s)
      ' Clearing s here is required. If the next block finds its key already cascading, it leaves
      ' s untouched, and without this reset the same batch would run a second time.
      s = ""
    End If

    If Not m_Target.ForeignKey_Exists("FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence") Then
      s = "ALTER TABLE [dbo].[tblCorrespondenceQASurveyQuestions] WITH CHECK ADD CONSTRAINT [FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence] FOREIGN KEY([CorrespondenceId]) REFERENCES [dbo].[tblCorrespondence] ([Id]) ON DELETE CASCADE; ALTER TABLE [dbo].[tblCorrespondenceQASurveyQuestions] CHECK CONSTRAINT [FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence];"
    ElseIf Not m_Target.ForeignKeyWithCascadeDelete_Exists("FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence") Then
      s = "ALTER TABLE [dbo].[tblCorrespondenceQASurveyQuestions] DROP CONSTRAINT [FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence]; ALTER TABLE [dbo].[tblCorrespondenceQASurveyQuestions] WITH CHECK ADD CONSTRAINT [FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence] FOREIGN KEY([CorrespondenceId]) REFERENCES [dbo].[tblCorrespondence] ([Id]) ON DELETE CASCADE; ALTER TABLE [dbo].[tblCorrespondenceQASurveyQuestions] CHECK CONSTRAINT [FK_tblCorrespondenceQASurveyQuestions_tblCorrespondence];"
    End If

    If s <> "" Then
      m_Target.Execute_Sql(s)
      s = ""
    End If

    ' tblEquipmentServiced was created earlier in this method, so this key can be added on the
    ' same run.
    If Not m_Target.ForeignKey_Exists("FK_tblEquipmentServiced_tblEquipment") Then
      s = "ALTER TABLE [dbo].[tblEquipmentServiced] WITH CHECK ADD CONSTRAINT [FK_tblEquipmentServiced_tblEquipment] FOREIGN KEY([EquipmentId]) REFERENCES [dbo].[tblEquipment] ([Id]) ON DELETE CASCADE; ALTER TABLE [dbo].[tblEquipmentServiced] CHECK CONSTRAINT [FK_tblEquipmentServiced_tblEquipment];"
    ElseIf Not m_Target.ForeignKeyWithCascadeDelete_Exists("FK_tblEquipmentServiced_tblEquipment") Then
      s = "ALTER TABLE [dbo].[tblEquipmentServiced] DROP CONSTRAINT [FK_tblEquipmentServiced_tblEquipment]; ALTER TABLE [dbo].[tblEquipmentServiced] WITH CHECK ADD CONSTRAINT [FK_tblEquipmentServiced_tblEquipment] FOREIGN KEY([EquipmentId]) REFERENCES [dbo].[tblEquipment] ([Id]) ON DELETE CASCADE; ALTER TABLE [dbo].[tblEquipmentServiced] CHECK CONSTRAINT [FK_tblEquipmentServiced_tblEquipment];"
    End If

    If s <> "" Then
      m_Target.Execute_Sql(s)
      s = ""
    End If


    'procedures
    o = New uspiFleetJobsNew(Nothing, m_Target)
    ' Procedures and triggers are rebuilt through do_Table without an existence check, so each run
    ' applies the definition that ITable carries.
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspiFleetJobsNew.")

    'triggers
    o = New trgSetupUDFFormatType(Nothing, m_Target)
    ' These triggers come after the tblSetupUDF tables and tblSetupEquipmentType that were created
    ' above.
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on trgSetupUDFFormatType.")
    o = New trgSetupUDFByType(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on trgSetupUDFByType.")
    o = New trgSetupUDFDropDown(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on trgSetupUDFDropDown.")
    o = New trgSetupEquipmentType(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on trgSetupEquipmentType.")

    If Not m_Target.Field_Exists("tblSetup2", "EnableQBOCustomerType") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add EnableQBOCustomerType smallint not null constraint DF_tblSetup2_EnableQBOCustomerType default (0);")
    End If

    If Not m_Target.Field_Exists("tblSetup2", "BillableHrsMin") Then
      ' decimal(18, 4) allows four decimal places. For example, 0.25 is stored as 0.2500, and
      ' existing rows get 0.
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add BillableHrsMin decimal(18, 4) not null constraint DF_tblSetup2_BillableHrsMin default (0);")
    End If

    If Not m_Target.Field_Exists("tblSetup2", "BillableHrsRound") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add BillableHrsRound decimal(18, 4) not null constraint DF_tblSetup2_BillableHrsRound default (0);")
    End If

    o = New vwReportAssets(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportAssets.")
    o = New vwReportAssetUsage(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportAssetUsage.")
    o = New vwReportJobs(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobs.")
    o = New vwReportScheduling(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduling.")
    o = New vwReportProspectJobs(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspectJobs.")


    If Not m_Target.Field_Exists("tblSetup", "RALDAVIAJobCompleteEmailTemplate") Then
      ' Nullable and with no default, so existing tblSetup rows hold null in these template
      ' columns until they are set.
      m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIAJobCompleteEmailTemplate nvarchar(max) null;")
    End If

    If Not m_Target.Field_Exists("tblSetup", "RALDAVIAJobCompleteEmailMsgFrom") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIAJobCompleteEmailMsgFrom nvarchar(255) null;")
    End If

    If Not m_Target.Field_Exists("tblSetup", "RALDAVIAJobCompleteEmailMsgSubject") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIAJobCompleteEmailMsgSubject nvarchar(max) null;")
    End If

    If Not m_Target.Field_Exists("tblSetup", "RALDAVIAEstimateCompleteEmailTemplate") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIAEstimateCompleteEmailTemplate nvarchar(max) null;")
    End If

    If Not m_Target.Field_Exists("tblSetup", "RALDAVIAEstimateCompleteEmailMsgFrom") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIAEstimateCompleteEmailMsgFrom nvarchar(255) null;")
    End If

    If Not m_Target.Field_Exists("tblSetup", "RALDAVIAEstimateCompleteEmailMsgSubject") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIAEstimateCompleteEmailMsgSubject nvarchar(max) null;")
    End If

    o = New uspGetBatchInvoices(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGetBatchInvoices.")
    o = New usptmpPostBatchWorkOrdersGetRecord(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpPostBatchWorkOrdersGetRecord.")
    o = New uspAppendHistory(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspAppendHistory.")

    If Not m_Target.Field_Exists("tblSetup2", "gCalSummary") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add gCalSummary nvarchar(max) null;")
      ' The template text is written only on the run that adds the column, so a later run never
      ' overwrites a value changed since then. Rows inserted afterwards get null, because the
      ' column has no default.
      m_Target.Execute_Sql("update dbo.tblSetup2 set gCalSummary = '{{Job Name}}';")
    End If

    If Not m_Target.Field_Exists("tblSetup2", "gCalLocation") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add gCalLocation nvarchar(max) null;")
      m_Target.Execute_Sql("update dbo.tblSetup2 set gCalLocation = '{{Map Address}}';")
    End If

    If Not m_Target.Field_Exists("tblSetup2", "gCalColorsRefreshed") Then
      m_Target.Execute_Sql("alter table dbo.tblSetup2 add gCalColorsRefreshed smallint not null constraint DF_tblSetup2_gCalColorsRefreshed DEFAULT (0);")
    End If

    ' Unlike the UDF and equipment tables above, these two get neither seed data nor a
    ' Create_Indexes_And_Keys call. They reuse o instead of a local t.
    If Not m_Target.Table_Exists("tblGCalClassColor") Then
      o = New tblGCalClassColor(Nothing, m_Target)
      If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblGCalClassColor.")
    End If

    If Not m_Target.Table_Exists("tblGCalColor") Then
      o = New tblGCalColor(Nothing, m_Target)
      If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblGCalColor.")
    End If

    ' Comes after the gCal columns on tblSetup2 and the two color tables have been added.
    o = New uspGCalEventInfo(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGCalEventInfo.")

    o = New trgSetup2(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on trgSetup2.")
    o = New trgSetupCCMerchId_Update(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on trgSetupCCMerchId_Update.")

  End Sub

  ''' <summary>
  ''' Adds four tblUser columns in two pairs: a smallint flag with default 0 and a nullable
  ''' nvarchar(255) item name. It then rebuilds four ITable objects through do_Table. Each column is
  ''' checked separately, so a partial earlier run only adds the columns that are missing.
  ''' </summary>
  Public Sub do_Update_1_0_156()

    If Not m_Target.Field_Exists("tblUser", "PostLunch") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add PostLunch smallint not null constraint DF_tblUser_PostLunch default ((0));")
    End If

    If Not m_Target.Field_Exists("tblUser", "LunchPayrollItem") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add LunchPayrollItem nvarchar(255) null;")
    End If

    If Not m_Target.Field_Exists("tblUser", "PostBreak") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add PostBreak smallint not null constraint DF_tblUser_PostBreak default ((0));")
    End If

    If Not m_Target.Field_Exists("tblUser", "BreakPayrollItem") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add BreakPayrollItem nvarchar(255) null;")
    End If

    ' Same pattern as in do_Update_1_0_155: build each ITable, pass it to do_Table, and throw on
    ' False.
    Dim o As ITable
    o = New uspGetTimeSheets(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGetTimeSheets.")
    o = New fnQbItemTypeText(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on fnQbItemTypeText.")

    o = New uspiFleetEstimateAdd(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspiFleetEstimateAdd.")

    ' usptmpWORptCustom was also passed to do_Table in do_Update_1_0_155. Running both steps in
    ' order leaves the database with whatever definition this call applies.
    o = New usptmpWORptCustom(Nothing, m_Target)
    If Not do_Table(Nothing, o, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpWORptCustom.")

  End Sub

  ''' <summary>
  ''' Reduces the precision of tblPayment.PmtAmount when it still has scale 4. If the scale is
  ''' anything else, the step does nothing, so rerunning it is harmless.
  ''' </summary>
  Public Sub do_Update_1_0_157()

    ' Reads the scale from the catalog views by table and column name. For example, decimal(18,4)
    ' returns 4 and triggers the ALTER, while decimal(18,2) returns 2 and skips it.
    If m_Target.Execute_Scalar_Integer("select scale from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblPayment' and c.name = 'PmtAmount'") = 4 Then
      ' Going from scale 4 to 2 drops the third and fourth decimal digits of stored amounts. For
      ' example, 10.1250 ends up with only two decimal places.
      m_Target.Execute_Sql("alter table tblPayment alter column PmtAmount decimal(18,2);")
    End If

  End Sub

End Class
