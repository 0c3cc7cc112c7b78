' Brings a SQL Server target database forward from version 1.0.168 to 1.0.171, with one public
' method per version, all acting on the shared m_Target object. Most steps build a Tables object
' for a procedure, view, trigger or table and pass it to do_Table. When do_Table returns False,
' the step throws an exception naming that object, which stops the rest of the method.
' Field_Exists guards each column addition and Table_Exists guards the table creation, so a method
' that stopped part way can be run again without repeating those steps. Steps run from top to
' bottom, and later steps rely on columns that earlier ones add. The one data migration runs as a
' single transactional T-SQL batch that is gated by the Patch168 flag.
Imports SSDB
Imports SSDB.Fields
Imports SSDB.Fields.Field

Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' Upgrade everything to version 1.0.168
    ''' </summary>
    Public Sub do_Update_1_0_168()
        ' One variable is reused for every object. Each assignment replaces the previous object
        ' before it is passed to do_Table.
        Dim Table As ITable

        ' Every block of this shape throws when do_Table returns False. This method does not undo
        ' the steps it has already finished, so a rerun depends on the existence guards further
        ' down.
        Table = New Tables.uspGenerateInvoiceNumberForContract(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGenerateInvoiceNumberForContract.")
        Table = New Tables.usptmpStatementsGetRecord(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpStatementsGetRecord.")
        Table = New Tables.usptmpStatementsARAgingSummary(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpStatementsARAgingSummary.")
        Table = New Tables.usptmpStatementsOpenInvoices(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpStatementsOpenInvoices.")
        Table = New Tables.usptmpStatementsCustBalSummary(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpStatementsCustBalSummary.")

        ' The table is created and seeded only when it is missing. Insert_Initial_Data sits inside
        ' the guard, so running the method again does not add the initial rows a second time.
        If (m_Target.Table_Exists("tblSetupEmailStatement") = False) Then
            Table = New Tables.tblSetupEmailStatement(Nothing, m_Target)
            If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblSetupEmailStatement.")
            Table.Insert_Initial_Data()
        End If

        ' Adding a NOT NULL column with a default makes SQL Server fill every existing row with 0.
        ' The column must exist before the migration batch below sets it.
        If (m_Target.Field_Exists("tblUser", "UDefaultEndDirections") = False) Then
            m_Target.Execute_Sql("alter table dbo.tblUser add UDefaultEndDirections smallint NOT NULL CONSTRAINT DF_tblUser_UDefaultEndDirections DEFAULT (0);")
        End If

        ' CSEmail is added as a nullable column here, in separate calls before the batch. The
        ' batch's UPDATEs name this column, and SQL Server checks the columns of existing tables
        ' when it compiles a batch.
        If (m_Target.Field_Exists("tblCustomer", "CSEmail") = False) Then
            m_Target.Execute_Sql("alter table dbo.tblCustomer add CSEmail nvarchar(255) null;")
        End If

        If (m_Target.Field_Exists("tblHistory", "CSEmail") = False) Then
            m_Target.Execute_Sql("alter table dbo.tblHistory add CSEmail nvarchar(255) null;")
        End If

        ' The flag column defaults to 0, so the existing row reads 0 until the migration batch
        ' commits and sets it to 1.
        If (m_Target.Field_Exists("USysInfo", "Patch168") = False) Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add Patch168 bit not null CONSTRAINT DF_USysInfo_Patch168 DEFAULT ((0));")
        End If
        ' A value of 0 means the migration has not committed yet. The batch sets the flag inside
        ' the same transaction as the data changes, so the flag and the data persist together or
        ' not at all. A failed run is therefore retried on the next call, and a completed run is
        ' skipped.
        If (m_Target.Execute_Scalar_Integer("select top 1 Patch168 from dbo.USysInfo;") = 0) Then
            ' The capacity of 800 is only a starting size. The builder grows as more lines are
            ' appended.
            Dim SB As New System.Text.StringBuilder(800)
            SB.AppendLine("begin try")
            ' Triggers on tblCustomer and tblUser are disabled before the transaction opens, so
            ' the bulk updates below do not fire them. Both the success path and the catch block
            ' turn them back on. The leading semicolon ends any statement that comes before.
            SB.AppendLine("    ;disable trigger all on dbo.tblCustomer;")
            SB.AppendLine("    ;disable trigger all on dbo.tblUser;")
            SB.AppendLine("    begin transaction")
            ' The value is copied only where CEmail is not null. For example, a customer with a
            ' null CEmail keeps a null CSEmail.
            SB.AppendLine("    update dbo.tblCustomer set CSEmail = CEmail where CEmail is not null;")
            SB.AppendLine("    update dbo.tblHistory set CSEmail = CEmail where CEmail is not null;")
            ' Only labels that still read exactly 'E-Mail' for the CEmail column are renamed.
            ' Labels with any other text are left alone.
            SB.AppendLine("    update dbo.tblUserSearchSetupColumns set ColumnDisplayName = 'Billing E-Mail' where ColumnName = 'CEmail' and ColumnDisplayName = 'E-Mail';")
            ' Runs dbo.fnBitFlagClear with argument 7 over Permissions02 for every user row,
            ' because the statement has no WHERE clause.
            SB.AppendLine("    update dbo.tblUser set Permissions02 = dbo.fnBitFlagClear(Permissions02, 7);")
            ' Any nonzero start setting gives an end setting of -1. For example, a user with
            ' UDefaultStartDirections = 1 gets UDefaultEndDirections = -1. A user with 0 keeps the
            ' default of 0 added above.
            SB.AppendLine("    update dbo.tblUser set UDefaultEndDirections = -1 where UDefaultStartDirections <> 0;")
            ' IsNull turns null fields into '', so a null scheduler field never counts as a match
            ' in this check.
            SB.AppendLine("    if exists(   select * from dbo.tblSetupScheduler where IsNull(SchedField1, '') = 'CEMail' or IsNull(SchedField2, '') = 'CEMail' or IsNull(SchedField3, '') = 'CEMail'")
            SB.AppendLine("        or IsNull(SchedField4, '') = 'CEMail' or IsNull(SchedField5, '') = 'CEMail' or IsNull(SchedField6, '') = 'CEMail' or IsNull(SchedField7, '') = 'CEMail'")
            SB.AppendLine("        or IsNull(SchedField8, '') = 'CEMail' or IsNull(SchedField9, '') = 'CEMail'   )")
            ' The UPDATE has no WHERE clause, so once any row matches, every row in
            ' tblSetupScheduler is rewritten. REPLACE leaves fields without the text unchanged and
            ' keeps nulls null. For example, 'CEMail' becomes 'CSEMail'.
            SB.AppendLine("    update dbo.tblSetupScheduler set SchedField1 = replace(SchedField1, 'CEMail', 'CSEMail'), SchedField2 = replace(SchedField2, 'CEMail', 'CSEMail')")
            SB.AppendLine("        , SchedField3 = replace(SchedField3, 'CEMail', 'CSEMail'), SchedField4 = replace(SchedField4, 'CEMail', 'CSEMail'), SchedField5 = replace(SchedField5, 'CEMail', 'CSEMail')")
            SB.AppendLine("        , SchedField6 = replace(SchedField6, 'CEMail', 'CSEMail'), SchedField7 = replace(SchedField7, 'CEMail', 'CSEMail'), SchedField8 = replace(SchedField8, 'CEMail', 'CSEMail')")
            SB.AppendLine("        , SchedField9 = replace(SchedField9, 'CEMail', 'CSEMail')")
            ' The flag is set before the commit, so it is part of the same transaction as the data
            ' changes.
            SB.AppendLine("    update dbo.USysInfo set Patch168 = 1;")
            SB.AppendLine("    commit transaction")
            SB.AppendLine("    ;enable trigger all on dbo.tblCustomer;")
            SB.AppendLine("    ;enable trigger all on dbo.tblUser;")
            SB.AppendLine("end try begin catch")
            ' The error may come before the transaction opens, for example from a disable trigger
            ' statement. Rollback runs only when @@TRANCOUNT shows an open transaction.
            SB.AppendLine("    if @@TRANCOUNT > 0 rollback transaction;")
            SB.AppendLine("    ;enable trigger all on dbo.tblCustomer;")
            SB.AppendLine("    ;enable trigger all on dbo.tblUser;")
            SB.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            SB.AppendLine("    select @ErrorMessage = ERROR_MESSAGE(), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            ' Raises the captured message, severity and state again, so the failure leaves the
            ' batch instead of being absorbed by the catch block.
            SB.AppendLine("    raiserror(@ErrorMessage, @ErrorSeverity, @ErrorState);")
            SB.AppendLine("end catch")
            ' The whole script is sent in one call and is built only from constant text.
            m_Target.Execute_Sql(SB.ToString())
        End If

        '
        ' SP Changes
        '
        Table = New Tables.uspGCalEventInfo(Nothing, m_Target)
        ' These procedures and the trigger are processed in the order listed, and the first
        ' failure stops the method.
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGCalEventInfo.")
        Table = New Tables.uspiFleetJobsNew(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        Table = New Tables.trgCustomerSchedule_Update(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on trgCustomerSchedule_Update.")
        Table = New Tables.uspHotlineNewJob(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspHotlineNewJob.")
        Table = New Tables.uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspAppendHistory.")

        '
        ' Report Changes
        '
        Table = New Tables.usptmpWORpt(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpWORpt.")

        ' Change all the 'E-Mail' in all reports to 'Billing E-Mail'
        Dim i As Integer
        Dim SQL As String
        ' These layout updates have no guard and run on every call. Each one matches by equality,
        ' so on a rerun no value equals 'E-Mail' any longer. For example, i = 3 sends "UPDATE
        ' tblReportLayout SET cmbField3 = 'Billing E-Mail' WHERE cmbField3 = 'E-Mail'".
        For i = 1 To 13
            SQL = "UPDATE tblReportLayout SET cmbField" & i & " = 'Billing E-Mail' WHERE cmbField" & i
            SQL &= " = 'E-Mail'"
            m_Target.Execute_Sql(SQL)
        Next i
        ' The same rewrite covers cmbGroup1 to cmbGroup4. The loop bounds fix which numbered
        ' columns are touched.
        For i = 1 To 4
            SQL = "UPDATE tblReportLayout SET cmbGroup" & i & " = 'Billing E-Mail' WHERE cmbGroup" & i
            SQL &= " = 'E-Mail'"
            m_Target.Execute_Sql(SQL)
        Next i
        ' The same rewrite covers the sort columns cmbSort1 to cmbSort4.
        For i = 1 To 4
            SQL = "UPDATE tblReportLayout SET cmbSort" & i & " = 'Billing E-Mail' WHERE cmbSort" & i
            SQL &= " = 'E-Mail'"
            m_Target.Execute_Sql(SQL)
        Next i
        ' The same rewrite covers the field columns fld1 to fld4.
        For i = 1 To 4
            SQL = "UPDATE tblReportLayout SET fld" & i & " = 'Billing E-Mail' WHERE fld" & i
            SQL &= " = 'E-Mail'"
            m_Target.Execute_Sql(SQL)
        Next i
        For i = 1 To 4
            ' Filters hold the label inside brackets, so REPLACE swaps the literal text. For
            ' example, 'x [E-Mail] y' becomes 'x [Billing E-Mail] y'. A second run does not double
            ' the change, because '[Billing E-Mail]' has '[' before 'B' and so does not contain
            ' '[E-Mail]'.
            SQL = "UPDATE tblReportLayout SET fltr" & i & " = REPLACE(fltr" & i & ", '[E-Mail]', '[Billing E-Mail]') WHERE fltr" & i
            SQL &= " like '%[E-Mail]%'"
            m_Target.Execute_Sql(SQL)
        Next i

        '
        ' Update all the report views
        '
        Table = New Tables.vwReportCustomers(Nothing, m_Target)
        ' The report views are rebuilt after the column additions and the data migration above. If
        ' one fails, the views after it in this list are not processed.
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportCustomers.")
        Table = New Tables.vwReportLocations(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportLocations.")
        Table = New Tables.vwReportJobs(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobs.")
        Table = New Tables.vwReportScheduling(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduling.")
        Table = New Tables.vwReportScheduleAdditionalDates(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
        Table = New Tables.vwReportScheduleAdditionalEmployees(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
        Table = New Tables.vwReportHistory(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportHistory.")
        Table = New Tables.vwReportHistoryAssigns(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
        Table = New Tables.vwReportHistoryAssetUsage(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportHistoryAssetUsage.")
        Table = New Tables.vwReportCorrespondence(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportCorrespondence.")
        Table = New Tables.vwReportAssetUsage(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportAssetUsage.")
        Table = New Tables.vwReportJobCommission(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobCommission.")
        Table = New Tables.vwReportJobItems(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobItems.")
        Table = New Tables.vwReportHistoryCommission(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportHistoryCommission.")
        Table = New Tables.vwReportHistoryItems(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportHistoryItems.")
        Table = New Tables.vwReportEquipment(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportEquipment.")
        Table = New Tables.vwReportServicedEquipment(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportServicedEquipment.")
        Table = New Tables.vwReportHistoryServicedEquipment(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportHistoryServicedEquipment.")
        Table = New Tables.vwReportProspects(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspects.")
        Table = New Tables.vwReportProspectLocations(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspectLocations.")
        Table = New Tables.vwReportProspectJobs(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspectJobs.")
        Table = New Tables.vwReportProspectJobItems(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspectJobItems.")
        Table = New Tables.vwReportContract(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportContract.")
        Table = New Tables.vwReportQA(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportQA.")
        Table = New Tables.vwReportJobAdditionalTime(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobAdditionalTime.")
        Table = New Tables.vwReportHistoryAdditionalTime(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportHistoryAdditionalTime.")
        Table = New Tables.vwReportTimesheets(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportTimesheets.")
        Table = New Tables.vwReportInvoice(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportInvoice.")

        '
        ' Updated SPs
        '
        Table = New Tables.uspCopyHistory(Nothing, m_Target)
        ' The procedures follow the same pattern, and each one depends on do_Table returning True
        ' before the next is attempted.
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCopyHistory.")
        Table = New Tables.uspCustomerFromProspect(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCustomerFromProspect.")
        Table = New Tables.uspJobFromProspectJob(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
        Table = New Tables.uspLocationFromProspectLocation(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")
        Table = New Tables.uspLocationOrJobAdd(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspLocationOrJobAdd.")
        Table = New Tables.uspProspectFromCustomer(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectFromCustomer.")
        Table = New Tables.uspProspectLocationFromLocation(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectLocationFromLocation.")
        Table = New Tables.uspProspectLocationOrJobAdd(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectLocationOrJobAdd.")

        '
        ' Updated Views
        '
        Table = New Tables.vwWaitingList(Nothing, m_Target)
        ' Views and one procedure follow the same fail-fast pattern.
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwWaitingList.")
        Table = New Tables.vwSearchAll(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwSearchAll.")
        Table = New Tables.vwSearchAllWithoutLastServiceDate(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwSearchAllWithoutLastServiceDate.")
        Table = New Tables.uspCustomerLocations(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCustomerLocations.")

        ' ReqCSEMail is added before uspCheckRequiredFields is processed below, and existing rows
        ' get 0.
        If (m_Target.Field_Exists("tblSetupRequired", "ReqCSEMail") = False) Then
            m_Target.Execute_Sql("alter table dbo.tblSetupRequired add ReqCSEMail smallint NOT NULL CONSTRAINT DF_tblSetupRequired_ReqCSEMail DEFAULT (0);")
        End If

        Table = New Tables.uspCheckRequiredFields(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCheckRequiredFields.")

        ' ckeckbox from settings-> Field Labels window != from setup->fielld requirements window
        Table = New Tables.uspGetScheduler(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGetScheduler.")

        '
        ' New fields to tables: tblSetup, tblUser
        '
        If (m_Target.Field_Exists("tblSetup", "SLatitude") = False) Then
            ' decimal(18, 15) leaves 18 - 15 = 3 integer digits and 15 fractional digits. The
            ' range runs from -999.999... to 999.999..., which is wide enough for both ±90 and
            ' ±180. Existing rows start at 0.
            m_Target.Execute_Sql("alter table dbo.tblSetup add SLatitude decimal(18, 15) NOT NULL CONSTRAINT DF_tblSetup_SLatitude DEFAULT (0);")
        End If

        If (m_Target.Field_Exists("tblSetup", "SLongitude") = False) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add SLongitude decimal(18, 15) NOT NULL CONSTRAINT DF_tblSetup_SLongitude DEFAULT (0);")
        End If

        If (m_Target.Field_Exists("tblUser", "ULatitude") = False) Then
            ' User coordinates use the same precision and default as the setup coordinates above.
            m_Target.Execute_Sql("alter table dbo.tblUser add ULatitude decimal(18, 15) NOT NULL CONSTRAINT DF_tblUser_ULatitude DEFAULT (0);")
        End If

        If (m_Target.Field_Exists("tblUser", "ULongitude") = False) Then
            m_Target.Execute_Sql("alter table dbo.tblUser add ULongitude decimal(18, 15) NOT NULL CONSTRAINT DF_tblUser_ULongitude DEFAULT (0);")
        End If

        ' This step comes after the four coordinate columns are added.
        Table = New Tables.vwUserMapAddressEx(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwUserMapAddressEx.")

        If (m_Target.Field_Exists("tblSetup2", "ServiceAgreementPendingRenewal") = False) Then
            ' Unlike the other added flags, this one defaults to -1, so every existing tblSetup2
            ' row gets -1.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add ServiceAgreementPendingRenewal smallint NOT NULL CONSTRAINT DF_tblSetup2_ServiceAgreementPendingRenewal DEFAULT (-1);")
        End If

        Table = New Tables.uspContractExpirationCheck(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspContractExpirationCheck.")

        ' New Audit fields as part of database schema.
        Table = New Tables.vwReportAudits(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportAudits.")
    End Sub

    ''' <summary>
    ''' Upgrade everything to version 1.0.169
    ''' </summary>
    Public Sub do_Update_1_0_169()
        Dim Table As ITable
        ' This version processes one procedure and throws if do_Table returns False.
        Table = New Tables.usptmpWORptCustom(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpWORptCustom.")
    End Sub

    ''' <summary>
    ''' Upgrade everything to version 1.0.170
    ''' </summary>
    Public Sub do_Update_1_0_170()
        Dim Table As ITable
        ' This version also processes one procedure, with the same failure rule.
        Table = New Tables.uspCheckDuplicateSMSNumber(Nothing, m_Target)
        If Not do_Table(Nothing, Table, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCheckDuplicateSMSNumber.")
    End Sub

    ''' <summary>
    ''' Upgrade everything to version 1.0.171
    ''' </summary>
    Public Sub do_Update_1_0_171()
        ' The guard makes this version safe to run twice. A new NOT NULL column fills existing
        ' tblSetup2 rows with 0.
        If (m_Target.Field_Exists("tblSetup2", "DisableSearchFromClosing") = False) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add DisableSearchFromClosing smallint NOT NULL CONSTRAINT DF_tblSetup2_DisableSearchFromClosing DEFAULT (0);")
        End If
    End Sub

End Class
