' Upgrades a SQL Server database schema one version at a time, from 1.0.198 through 1.0.207, with
' each Public Sub on the partial Conversion class handling one version. Every step works against
' m_Target, the only state the methods share. Columns are added only after Field_Exists reports
' them missing, and any backfill sits inside that same check, so running a step again leaves
' existing columns and their data alone. Database objects are rebuilt by passing a new instance,
' built around m_Target, to do_Table; a False result throws an Exception naming the object. That
' throw stops the remaining statements of that step, and no transaction is opened here, so earlier
' statements in the step stay applied.
Option Strict Off
Option Explicit On

Imports SSSettings
Imports MiroRia
Imports ObraVan

Partial Public Class Conversion
	Implements IConversion

    Public Sub do_Update_1_0_198()
        ' Each do_Table line follows the same contract: a False return becomes an Exception whose
        ' message carries the object name, so a failed upgrade can be traced to the object that
        ' caused it. The lines run top to bottom, so uspGetCorrespondences is only attempted once
        ' fnCorrespondenceTypeIconText has succeeded.
        If Not do_Table(Nothing, New fnCorrespondenceTypeIconText(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on fnCorrespondenceTypeIconText."))
        If Not do_Table(Nothing, New uspGetCorrespondences(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on uspGetCorrespondences."))
        ' The whole block, including the backfill below, sits behind the existence check. A second
        ' run therefore skips it and keeps whatever value the column has by then instead of
        ' recomputing it.
        If Not m_Target.Field_Exists("tblSetup", "IFLEETWOTemplate") Then
            ' Because the column is NOT NULL with a default, SQL Server fills existing tblSetup
            ' rows with 2 when it is added. The update that follows then replaces that value with
            ' one derived from the older settings.
            m_Target.Execute_Sql("alter table dbo.tblSetup add IFLEETWOTemplate smallint not null CONSTRAINT DF_tblSetup_IFLEETWOTemplate DEFAULT ((2));")
            ' Precedence: RALDAVIAEnableCustomWO = -1 gives 0 even if INVEnableTemplate is also -1.
            ' Failing that, INVEnableTemplate = -1 gives 2, and any other case gives 1.
            If m_Target.Execute_Scalar_Integer($"Select RALDAVIAEnableCustomWO from dbo.tblSetup") = -1 Then
                ' Execute_Scalar_Integer reads one value without a where clause, while the updates
                ' have no where clause either and so set every tblSetup row. For example,
                ' RALDAVIAEnableCustomWO = 0 and INVEnableTemplate = -1 lead to the ElseIf branch,
                ' which sets 2.
                m_Target.Execute_Sql("update dbo.tblSetup set IFLEETWOTemplate = 0;")
            ElseIf m_Target.Execute_Scalar_Integer($"Select INVEnableTemplate from dbo.tblSetup2") = -1 Then
                m_Target.Execute_Sql("update dbo.tblSetup set IFLEETWOTemplate = 2;")
            Else
                m_Target.Execute_Sql("update dbo.tblSetup set IFLEETWOTemplate = 1;")
            End If
        End If

        If Not m_Target.Field_Exists("tblSetup", "IFLEETESTTemplate") Then
            ' The pattern matches the work order column above, but the second test reads
            ' NewEstEnableTemplate from tblSetup2. For example, RALDAVIAEnableCustomWO = 0 and
            ' NewEstEnableTemplate = 0 fall through to the Else branch, which sets 1.
            m_Target.Execute_Sql("alter table dbo.tblSetup add IFLEETESTTemplate smallint not null CONSTRAINT DF_tblSetup_IFLEETESTTemplate DEFAULT ((2));")
            ' RALDAVIAEnableCustomWO = -1 still wins, so a database with custom work orders gets 0
            ' for both template columns.
            If m_Target.Execute_Scalar_Integer($"Select RALDAVIAEnableCustomWO from dbo.tblSetup") = -1 Then
                m_Target.Execute_Sql("update dbo.tblSetup set IFLEETESTTemplate = 0;")
            ElseIf m_Target.Execute_Scalar_Integer($"Select NewEstEnableTemplate from dbo.tblSetup2") = -1 Then
                m_Target.Execute_Sql("update dbo.tblSetup set IFLEETESTTemplate = 2;")
            Else
                m_Target.Execute_Sql("update dbo.tblSetup set IFLEETESTTemplate = 1;")
            End If
        End If

        ' These two columns are nullable and have no default, so existing tblSetupEmail rows hold
        ' NULL in them until something writes a value.
        If Not m_Target.Field_Exists("tblSetupEmail", "RefreshToken") Then
            m_Target.Execute_Sql("alter table dbo.tblSetupEmail add RefreshToken nvarchar(4000) NULL;")
        End If
        If Not m_Target.Field_Exists("tblSetupEmail", "AuthenticationType") Then
            m_Target.Execute_Sql("alter table dbo.tblSetupEmail add AuthenticationType nvarchar(15) NULL;")
        End If
        If Not m_Target.Field_Exists("tblUser", "PromptToClockInOut") Then
            ' The default of 0 fills every existing tblUser row as the column is added, which the
            ' NOT NULL rule requires.
            m_Target.Execute_Sql("alter table dbo.tblUser add PromptToClockInOut smallint NOT NULL CONSTRAINT DF_tblUser_PromptToClockInOut DEFAULT (0);")
        End If

        ' The report views are rebuilt in the order listed, and a failure on any one of them
        ' throws before the views after it are attempted.
        If Not do_Table(Nothing, New vwReportCustomers(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportCustomers."))
        If Not do_Table(Nothing, New vwReportJobs(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportJobs."))
        If Not do_Table(Nothing, New vwReportServicedEquipment(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportServicedEquipment."))
        If Not do_Table(Nothing, New vwReportScheduling(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportScheduling."))
        If Not do_Table(Nothing, New vwReportScheduleAdditionalDates(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportScheduleAdditionalDates."))
        If Not do_Table(Nothing, New vwReportScheduleAdditionalEmployees(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees."))
        If Not do_Table(Nothing, New vwReportCorrespondence(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportCorrespondence."))
        If Not do_Table(Nothing, New vwReportQA(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportQA."))
        If Not do_Table(Nothing, New vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportHistory."))
        If Not do_Table(Nothing, New vwReportHistoryServicedEquipment(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportHistoryServicedEquipment."))
        If Not do_Table(Nothing, New vwReportHistoryAssigns(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportHistoryAssigns."))
        If Not do_Table(Nothing, New vwReportHistoryCommission(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportHistoryCommission."))
        If Not do_Table(Nothing, New vwReportJobCommission(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportJobCommission."))
        If Not do_Table(Nothing, New vwReportJobItems(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportJobItems."))
        If Not do_Table(Nothing, New vwReportJobAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportJobAdditionalTime."))
        If Not do_Table(Nothing, New vwReportHistoryItems(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportHistoryItems."))
        If Not do_Table(Nothing, New vwReportHistoryAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportHistoryAdditionalTime."))
        If Not do_Table(Nothing, New vwReportEquipment(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportEquipment."))
        If Not do_Table(Nothing, New vwReportContract(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportContract."))
        If Not do_Table(Nothing, New vwReportAssetUsage(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportAssetUsage."))
        If Not do_Table(Nothing, New vwReportHistoryAssetUsage(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportHistoryAssetUsage."))
        If Not do_Table(Nothing, New vwReportProspects(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportProspects."))
        If Not do_Table(Nothing, New vwReportProspectJobs(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportProspectJobs."))
        If Not do_Table(Nothing, New vwReportProspectJobItems(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportProspectJobItems."))
        If Not do_Table(Nothing, New vwReportLocations(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportLocations."))
        If Not do_Table(Nothing, New vwReportProspectLocations(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportProspectLocations."))
        If Not do_Table(Nothing, New vwReportTimesheets(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportTimesheets."))
        If Not do_Table(Nothing, New vwReportInvoice(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportInvoice."))
    End Sub

    Public Sub do_Update_1_0_199()
        ' All five columns added in this step are nullable with no default, so existing rows in
        ' tblSetupEmail and USysInfo get NULL.
        If Not m_Target.Field_Exists("tblSetupEmail", "TokenCache") Then
            m_Target.Execute_Sql("alter table dbo.tblSetupEmail add TokenCache varbinary(max) null;")
        End If
        If Not m_Target.Field_Exists("tblSetupEmail", "TokenCacheDate") Then
            m_Target.Execute_Sql("alter table dbo.tblSetupEmail add TokenCacheDate datetime null;")
        End If
        If Not m_Target.Field_Exists("tblSetupEmail", "TokenCacheId") Then
            m_Target.Execute_Sql("alter table dbo.tblSetupEmail add TokenCacheId nvarchar(4000) null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "db_MSId") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add db_MSId nvarchar(4000) null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "db_MSKey") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add db_MSKey nvarchar(4000) null;")
        End If
        ' This procedure is rebuilt last, after the columns above exist.
        If Not do_Table(Nothing, New uspUpdateCFullNameForAllProspects(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on uspUpdateCFullNameForAllProspects."))
    End Sub

    Public Sub do_Update_1_0_200()
        ' Several of these views were already rebuilt in do_Update_1_0_198 and are rebuilt again
        ' here. vwReportAssetUsage is rebuilt a third time in do_Update_1_0_202. On a database
        ' that passes through every step, the definition applied by the last of these calls is the
        ' one that remains.
        If Not do_Table(Nothing, New vwReportAssetUsage(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportAssetUsage."))
        If Not do_Table(Nothing, New vwReportJobs(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportJobs."))
        If Not do_Table(Nothing, New vwReportProspectJobs(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportProspectJobs."))
        If Not do_Table(Nothing, New vwReportQA(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportQA."))
        If Not do_Table(Nothing, New vwReportScheduling(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportScheduling."))
        If Not do_Table(Nothing, New vwReportServicedEquipment(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportServicedEquipment."))
        If Not do_Table(Nothing, New vwReportTimesheets(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportTimesheets."))
        If Not do_Table(Nothing, New vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportHistory."))
        If Not do_Table(Nothing, New vwWaitingList(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwWaitingList."))
        If Not do_Table(Nothing, New vwMarketingData(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwMarketingData."))

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("if exists(select * from dbo.tblSetup where CCUrl like N'%:8443%')")
        sb.AppendLine("begin")
        sb.AppendLine(vbTab & "update dbo.tblSetup set CCUrl = REPLACE(CCUrl, ':8443', '');")
        sb.AppendLine("end")
        m_Target.Execute_Sql(sb.ToString())

        ' A fresh StringBuilder is needed here. Appending to the old one would resend the ':8443'
        ' batch together with the ':6443' one. The second batch strips ':6443' in the same way, so
        ' a URL that carried either port ends up with neither.
        sb = New System.Text.StringBuilder
        sb.AppendLine("if exists(select * from dbo.tblSetup where CCUrl like N'%:6443%')")
        sb.AppendLine("begin")
        sb.AppendLine(vbTab & "update dbo.tblSetup set CCUrl = REPLACE(CCUrl, ':6443', '');")
        sb.AppendLine("end")
        m_Target.Execute_Sql(sb.ToString())
    End Sub

    Public Sub do_Update_1_0_201()
        ' The function is rebuilt before the audit report view and the rest of the objects. If it
        ' fails, the Exception stops the step before any of the later objects are touched.
        If Not do_Table(Nothing, New fnAduitLogString(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on fnAduitLogString."))
        If Not do_Table(Nothing, New vwReportAudits(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportAudits."))
        If Not do_Table(Nothing, New vwItemAllocated(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwItemAllocated."))
        If Not do_Table(Nothing, New uspGetSMSUnreadCount(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on uspGetSMSUnreadCount."))
        If Not do_Table(Nothing, New uspCheckRequiredFields(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on uspCheckRequiredFields."))
        If Not do_Table(Nothing, New uspiFleetRemindersForDevice(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on uspiFleetRemindersForDevice."))
    End Sub

    Public Sub do_Update_1_0_202()
        ' This step rebuilds only these two views. Both were also rebuilt in do_Update_1_0_198.
        If Not do_Table(Nothing, New vwReportJobItems(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportJobItems."))
        If Not do_Table(Nothing, New vwReportAssetUsage(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on vwReportAssetUsage."))
    End Sub

    Public Sub do_Update_1_0_203()
        ' Each smallint flag is NOT NULL with a named default constraint, so existing tblSetup2
        ' rows take the default when the column is added. Every flag defaults to 0 except
        ' MovShowAutoConvert.
        If Not m_Target.Field_Exists("tblSetup2", "MovAutoConvert") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovAutoConvert smallint not null constraint DF_tblSetup2_MovAutoConvert default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovShowAutoConvert") Then
            ' This column defaults to -1 rather than 0. -1 is the value that do_Update_1_0_198
            ' tests the older setup columns against.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovShowAutoConvert smallint not null constraint DF_tblSetup2_MovShowAutoConvert default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovDbCreated") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovDbCreated smallint not null constraint DF_tblSetup2_MovDbCreated default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovDataUploaded") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovDataUploaded smallint not null constraint DF_tblSetup2_MovDataUploaded default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovDataConverted") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovDataConverted smallint not null constraint DF_tblSetup2_MovDataConverted default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovDbCopiedTo365") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovDbCopiedTo365 smallint not null constraint DF_tblSetup2_MovDbCopiedTo365 default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovAutoError") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovAutoError smallint not null constraint DF_tblSetup2_MovAutoError default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovAutoStatus") Then
            ' The two text columns are nullable with no default, so they stay NULL until written.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovAutoStatus nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovAutoMessage") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovAutoMessage nvarchar(4000) null;")
        End If

        ' The second group of flags follows the same rule as the first: smallint, NOT NULL and
        ' default 0. Each column is checked on its own, so a database that already has some of
        ' them gets only the missing ones.
        If Not m_Target.Field_Exists("tblSetup2", "MovSecondRunStage") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovSecondRunStage smallint not null constraint DF_tblSetup2_MovSecondRunStage default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovSecondRunDbCopiedToSpb") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovSecondRunDbCopiedToSpb smallint not null constraint DF_tblSetup2_MovSecondRunDbCopiedToSpb default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovSecondRunProcsUpdated") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovSecondRunProcsUpdated smallint not null constraint DF_tblSetup2_MovSecondRunProcsUpdated default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovSecondRunFinish") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovSecondRunFinish smallint not null constraint DF_tblSetup2_MovSecondRunFinish default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovSecondRunRestartProcCompleted") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovSecondRunRestartProcCompleted smallint not null constraint DF_tblSetup2_MovSecondRunRestartProcCompleted default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "MovSecondRunActionsComplete") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovSecondRunActionsComplete smallint not null constraint DF_tblSetup2_MovSecondRunActionsComplete default (0);")
        End If
    End Sub

    Public Sub do_Update_1_0_204()
        ' The column is nullable, so no default is needed and existing rows keep NULL.
        If Not m_Target.Field_Exists("tblSetup2", "MovDropboxUrl") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovDropboxUrl nvarchar(4000) null;")
        End If
    End Sub

    Public Sub do_Update_1_0_205()
        ' Both URL columns are nvarchar(2048) and nullable.
        If Not m_Target.Field_Exists("tblSetup2", "BPPrivacyPolicyUrl") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPPrivacyPolicyUrl nvarchar(2048) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "BPTermsAndConditionsUrl") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPTermsAndConditionsUrl nvarchar(2048) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "BPPolicyUrlId") Then
            ' Because the default is newid(), each existing tblSetup2 row gets a generated
            ' uniqueidentifier as the column is added, which satisfies NOT NULL at once. Later
            ' inserts that omit the column also get a new value.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPPolicyUrlId uniqueidentifier not null CONSTRAINT [DF_tblSetup2_BPPolicyUrlId] default (newid());")
        End If
    End Sub

    Public Sub do_Update_1_0_206()
        ' This is the only object this step rebuilds. A False result from do_Table throws, just as
        ' in the other steps.
        If Not do_Table(Nothing, New uspASTInvoice(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on uspASTInvoice."))
    End Sub

    Public Sub do_Update_1_0_207()
        If Not m_Target.Field_Exists("USysInfo", "QboTraceDate") Then
            ' The NOT NULL column is added with a fixed date literal as its default, which
            ' existing USysInfo rows take at once.
            m_Target.Execute_Sql("alter table dbo.USysInfo add QboTraceDate datetime not null constraint DF_USysInfo_QboTraceDate default ('2001-01-01');")
        End If
        ' The trigger is created or rebuilt first because the disable statement below needs it to
        ' exist. A failure here throws before the disable is reached.
        If Not do_Table(Nothing, New trgQboKeysEx(Nothing, m_Target), Nothing, Nothing) Then Throw (New Exception("Upgrade failed on trgQboKeysEx."))
        ' This statement runs on every pass through the step, not only when the trigger is first
        ' created. The trigger therefore ends up present in the database but disabled, and it will
        ' not fire on tblQboKeysEx until something enables it.
        m_Target.Execute_Sql(";disable trigger trgQboKeysEx on dbo.tblQboKeysEx;")
    End Sub

End Class
