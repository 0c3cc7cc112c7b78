' Upgrades the target database step by step, with one public method for each schema release from
' 1.0.51 to 1.0.58. Every method works through the shared m_Target connection helper. It checks
' for functions, procedures, views and columns, runs raw SQL, and passes new definition objects to
' do_Table. Each object is built the same way, with Nothing and m_Target, so all writes go to one
' target. When do_Table returns False, the method throws an exception naming the object, so no
' later step in that method runs. Steps guarded by an existence check run only on the first pass,
' while unguarded do_Table calls run every time the method runs.
Imports System.Text
Imports System.Data.SqlClient
Imports SmartSuiteTools
Imports SmartSuiteSettings

Partial Public Class Conversion
  Implements UpgradeDatabase.IConversion


#Region "--- Version 1.0.51 ---"
  ''' <summary>
  ''' Adds date/time and text-parsing functions, the workforce tables, procedures and views, and
  ''' then fills the workforce data, in that order.
  ''' </summary>
  Public Sub do_Update_1_0_51()
    'See if we need to add any new functions and/or initialize any tables.
    If Not m_Target.Function_Exists("fnDateOnly") Then
      ' Each guarded block follows the same pattern: the object is built and handed to do_Table
      ' only when the named object is absent, and a False result aborts the whole update with a
      ' message naming it.
      If Not do_Table(Nothing, New fnDateOnly(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on fnDateOnly.")
      End If
    End If
    If Not m_Target.Function_Exists("fnTimeMath") Then
      If Not do_Table(Nothing, New fnTimeMath(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on fnTimeMath.")
      End If
    End If
    If Not m_Target.Function_Exists("fnTimeOnly") Then
      If Not do_Table(Nothing, New fnTimeOnly(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on fnTimeOnly.")
      End If
    End If
    If Not m_Target.Function_Exists("fnParseText2Table") Then
      If Not do_Table(Nothing, New fnParseText2Table(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on fnParseText2Table.")
      End If
    End If

    ' These table checks come before the workforce procedures and views below, so those objects
    ' can refer to the three tables.
    check_Missing_Table("raldaVia_WorkForce")
    check_Missing_Table("raldaVia_WorkForceGPS")
    check_Missing_Table("raldaVia_WorkForceLocation")
    ' Procedure existence is tested by the exact name, so a procedure already present under this
    ' name is left untouched even if its definition differs.
    If Not m_Target.Stored_Procedure_Exists("uspInitizeWorkForce") Then
      If Not do_Table(Nothing, New uspInitizeWorkForce(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on uspInitizeWorkForce.")
      End If
    End If
    If Not m_Target.Stored_Procedure_Exists("uspUpdateWorkForce") Then
      If Not do_Table(Nothing, New uspUpdateWorkForce(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on uspUpdateWorkForce.")
      End If
    End If

    'Alway run these.
    If Not do_Table(Nothing, New uspGetFleetQueue(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspGetFleetQueue.")
    End If

    ' Unlike the unconditional uspGetFleetQueue call just above, which rebuilds that procedure on
    ' every run, each workforce view is only created when missing.
    If Not m_Target.View_Exists("vwiFleet_WorkForceDetail") Then
      If Not do_Table(Nothing, New vwiFleet_WorkForceDetail(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
      End If
    End If

    If Not m_Target.View_Exists("vwiFleetWorforce") Then
      If Not do_Table(Nothing, New vwiFleetWorforce(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on vwiFleetWorforce.")
      End If
    End If

    If Not m_Target.View_Exists("vwWorkForceGPSTrack") Then
      If Not do_Table(Nothing, New vwWorkForceGPSTrack(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on vwWorkForceGPSTrack.")
      End If
    End If

    If Not m_Target.View_Exists("vwWorkForceLocation") Then
      If Not do_Table(Nothing, New vwWorkForceLocation(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on vwWorkForceLocation.")
      End If
    End If

    'Force an update to data.
    Try
      ' Runs only after uspInitizeWorkForce and the workforce tables have been handled above, so
      ' the procedure is available here.
      m_Target.Execute_Sql("execute uspInitizeWorkForce")
    Catch ex As Exception
      ' Any failure is rethrown as an ApplicationException that keeps the original as its inner
      ' exception, so the caller sees both messages.
      Throw New ApplicationException("Failed workforce update", ex)
    End Try
  End Sub

#End Region

#Region "--- Version 1.0.52 ---"
  ''' <summary>
  ''' Adds a default-direction column to users, a country lookup function, a user map view, and four
  ''' procedures that turn prospects into customers, jobs and locations.
  ''' </summary>
  Public Sub do_Update_1_0_52()
    'Add new table field for default direction setting
    Dim strSql As String
    ' The add and the reset sit in the same guard, so existing user settings are set to 0 only on
    ' the run that adds the column. Later runs skip both statements.
    If Not m_Target.Field_Exists("tblUser", "UDefaultStartDirections") Then
      strSql = "alter table dbo.tblUser add UDefaultStartDirections [smallint] NULL;"
      m_Target.Execute_Sql(strSql)
      ' The column is added as nullable, and this update then gives every existing row 0 instead
      ' of NULL.
      strSql = "update dbo.tblUser set UDefaultStartDirections = 0"
      m_Target.Execute_Sql(strSql)
    End If
    If Not m_Target.Function_Exists("fnCountryFromZip") Then
      'Add the one view and 4 stored procs for prospect conversions.
      If Not do_Table(Nothing, New fnCountryFromZip(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on fnCountryFromZip.")
      End If
    End If
    If Not m_Target.View_Exists("vwUserMapAddress") Then
      If Not do_Table(Nothing, New vwUserMapAddress(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on vwUserMapAddress.")
      End If
    End If
    ' These four procedures have no existence check, so each run of this method sends their
    ' definitions again.
    If Not do_Table(Nothing, New uspCopyCorrespondence(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspCopyCorrespondence.")
    End If
    If Not do_Table(Nothing, New uspCustomerFromProspect(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspCustomerFromProspect.")
    End If
    If Not do_Table(Nothing, New uspJobFromProspectJob(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
    End If
    If Not do_Table(Nothing, New uspLocationFromProspectLocation(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")
    End If
  End Sub

#End Region

#Region "--- Version 1.0.53 ---"
  ''' <summary>
  ''' Inserts two report layouts and adds a sales-order setting column to tblSetup2.
  ''' </summary>
  Public Sub do_Update_1_0_53()
    'This release has new Report Layouts.
    Dim strSql As StringBuilder = New StringBuilder
    ' Both inserts share one Try with an empty Catch. Any error is swallowed, and if the first
    ' insert fails the second is never tried. The method then carries on to the column step either
    ' way.
    Try
      ' The two rows differ only in name, description, first grouping field, first sort field and
      ' which total slot holds 'First'. Neither insert checks for an existing row, so running this
      ' method again adds both rows again.
      strSql.AppendLine("insert into tblReportLayout (rptType,  rptName, rptDescription, rptCriteria, rptPaperSize, rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, cmbSort1, cmbSort2, cmbSort3, cmbSort4, cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, fltr1, fltr2, fltr3, fltr4)")
      strSql.AppendLine("values ('Quality Assurance Survey', 'QA survey in detail by customer name', 'A detailed listing of customer QA survey grouped by customer name.', NULL, 1, 1, 'Arial', 8, 'Customer Name', 'Correspondence Assigned To', 'Correspondence Due Date', 'Correspondence Complete', 'QA Question', 'QA Score', NULL, NULL, NULL, NULL, NULL, NULL, 'Correspondence Notes', 0, 'Customer Name', NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, 0, 0, 0, 'First', NULL, NULL, NULL, NULL, 'Avg', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);")
      m_Target.Execute_Sql(strSql.ToString)

      ' A fresh StringBuilder is needed because AppendLine adds to the end. Reusing the old one
      ' would send the first insert again together with the second.
      strSql = New StringBuilder
      strSql.AppendLine("insert into tblReportLayout (rptType,  rptName, rptDescription, rptCriteria, rptPaperSize, rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, cmbSort1, cmbSort2, cmbSort3, cmbSort4, cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, fltr1, fltr2, fltr3, fltr4)")
      strSql.AppendLine("values ('Quality Assurance Survey', 'QA survey in detail by employee assigned', 'A detailed listing of customer QA survey grouped by the assigned employee.', NULL, 1, 1, 'Arial', 8, 'Customer Name', 'Correspondence Assigned To', 'Correspondence Due Date', 'Correspondence Complete', 'QA Question', 'QA Score', NULL, NULL, NULL, NULL, NULL, NULL, 'Correspondence Notes', 0, 'Correspondence Assigned To', NULL, NULL, NULL, 'Correspondence Due Date', NULL, NULL, NULL, 0, 0, 0, 0, NULL, 'First', NULL, NULL, NULL, 'Avg', NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);")
      m_Target.Execute_Sql(strSql.ToString)
    Catch ex As Exception

    End Try

    If Not m_Target.Field_Exists("tblSetup2", "SalesOrderCheck") Then
      ' The column is NOT NULL with a named default constraint, so SQL Server fills existing
      ' tblSetup2 rows with 'Ask' when the column is added.
      Dim strAlter As String = "alter table dbo.tblSetup2 add SalesOrderCheck nvarchar(3) not null CONSTRAINT [DF_tblSetup2_SalesOrderCheck] default ('Ask');"
      m_Target.Execute_Sql(strAlter)
    End If
  End Sub


#End Region

#Region "--- Version 1.0.54 ---"
  ''' <summary>
  ''' Rebuilds the equipment search and contacts views on every run, and creates the two
  ''' report-schedule views only when they are missing.
  ''' </summary>
  Public Sub do_Update_1_0_54()
    If Not do_Table(Nothing, New vwSearchEquipment(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwSearchEquipment.")
    End If
    If Not do_Table(Nothing, New vwOutlookContacts(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwOutlookContacts.")
    End If
    ' These two views are created here only if missing, but 1.0.57 passes them to do_Table again
    ' without a check.
    If Not m_Target.View_Exists("vwReportScheduleAdditionalDates") Then
      If Not do_Table(Nothing, New vwReportScheduleAdditionalDates(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
      End If
    End If
    If Not m_Target.View_Exists("vwReportScheduleAdditionalEmployees") Then
      If Not do_Table(Nothing, New vwReportScheduleAdditionalEmployees(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
      End If
    End If
  End Sub

#End Region

#Region "--- Version 1.0.55 ---"
  ''' <summary>
  ''' Sends scheduler, bulk-update, trigger, search and required-field objects every run. It then
  ''' widens user-defined columns in four history tables and sends the prospect/location/job
  ''' procedures.
  ''' </summary>
  Public Sub do_Update_1_0_55()
    If Not do_Table(Nothing, New vwSchedBody(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwSchedBody.")
    End If
    If Not do_Table(Nothing, New uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspGetScheduler.")
    End If
    If Not do_Table(Nothing, New uspUpdateScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspUpdateScheduler.")
    End If
    If Not do_Table(Nothing, New uspSchedAssets(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspSchedAssets.")
    End If
    If Not do_Table(Nothing, New uspSchedEmployee(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspSchedEmployee.")
    End If
    ' The table check comes right before the procedure with the same table name, so the procedure
    ' is sent after the table has been handled.
    check_Missing_Table("tblBulkUpdateItemList")
    If Not do_Table(Nothing, New usptblBulkUpdateItemList(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on usptblBulkUpdateItemList.")
    End If
    If Not do_Table(Nothing, New trgtblSetupScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trgtblSetupScheduler.")
    End If
    If Not do_Table(Nothing, New vwSchedulerSearch(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwSchedulerSearch.")
    End If
    If Not do_Table(Nothing, New uspCheckRequiredFields(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspCheckRequiredFields.")
    End If

    'TFS Bug #877 restore the CUDF
    For iNumber As Integer = 1 To 12
      ' Column names are built from the loop counter, so iNumber 1 to 12 tests CUDF1 through
      ' CUDF12 one at a time. Columns that do not exist are skipped, not created.
      If m_Target.Field_Exists("tblHistory", "CUDF" & iNumber) Then
        ' For example, iNumber = 7 produces "ALTER TABLE tblHistory ALTER COLUMN CUDF7
        ' NVARCHAR(255) NULL". Running it again on a column that already has this type sets the
        ' same type and nullability again.
        Dim strSql As String = "ALTER TABLE tblHistory ALTER COLUMN CUDF" & iNumber & " NVARCHAR(255) NULL"
        m_Target.Execute_Sql(strSql)
      End If
    Next
    'TFS Bug #877 restore the JUDF
    For iNumber As Integer = 1 To 12
      If m_Target.Field_Exists("tblHistory", "JUDF" & iNumber) Then
        Dim strSql As String = "ALTER TABLE tblHistory ALTER COLUMN JUDF" & iNumber & " NVARCHAR(255) NULL"
        m_Target.Execute_Sql(strSql)
      End If
    Next
    'TFS Bug #877 restore the AUUDF
    For iNumber As Integer = 1 To 12
      ' Same loop, but for tblHistoryAssetUsage and columns AUUDF1 to AUUDF12.
      If m_Target.Field_Exists("tblHistoryAssetUsage", "AUUDF" & iNumber) Then
        Dim strSql As String = "ALTER TABLE tblHistoryAssetUsage ALTER COLUMN AUUDF" & iNumber & " NVARCHAR(255) NULL"
        m_Target.Execute_Sql(strSql)
      End If
    Next
    'TFS Bug #877 restore the JItemUDF
    For iNumber As Integer = 1 To 12
      ' Same loop, but for tblHistoryItem and columns JItemUDF1 to JItemUDF12.
      If m_Target.Field_Exists("tblHistoryItem", "JItemUDF" & iNumber) Then
        Dim strSql As String = "ALTER TABLE tblHistoryItem ALTER COLUMN JItemUDF" & iNumber & " NVARCHAR(255) NULL"
        m_Target.Execute_Sql(strSql)
      End If
    Next

    'TFS Bug #1163
    If Not do_Table(Nothing, New uspLocationOrJobAdd(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspLocationOrJobAdd.")
    End If
    If Not do_Table(Nothing, New uspProspectLocationOrJobAdd(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspProspectLocationOrJobAdd.")
    End If
    ' Both prospect-conversion procedures were first sent in 1.0.52 and are sent again here, after
    ' the two add procedures above.
    If Not do_Table(Nothing, New uspJobFromProspectJob(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
    End If
    If Not do_Table(Nothing, New uspLocationFromProspectLocation(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")
    End If
    If Not do_Table(Nothing, New uspProspectFromCustomer(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspProspectFromCustomer.")
    End If
    If Not do_Table(Nothing, New uspProspectLocationFromLocation(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspProspectLocationFromLocation.")
    End If
  End Sub

#End Region

#Region "--- Version 1.0.56 ---"
  ''' <summary>
  ''' Sends the waiting-list and scheduler procedures and the scheduler setup trigger again, with no
  ''' existence checks, so every run replaces them.
  ''' </summary>
  Public Sub do_Update_1_0_56()
    'usp in script replaced by view
    If Not do_Table(Nothing, New uspGetWaitinglist(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspGetWaitinglist.")
    End If
    ' uspGetScheduler and trgtblSetupScheduler were already sent in 1.0.55, and uspGetScheduler is
    ' sent once more in 1.0.58.
    If Not do_Table(Nothing, New uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspGetScheduler.")
    End If
    If Not do_Table(Nothing, New trgtblSetupScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trgtblSetupScheduler.")
    End If
  End Sub

#End Region

#Region "--- Version 1.0.57 ---"
  ''' <summary>
  ''' Creates the history-assignment report view if missing, then sends the contacts view, two
  ''' user/audit functions, the audit views and both report-schedule views on every run.
  ''' </summary>
  Public Sub do_Update_1_0_57()
    If Not m_Target.View_Exists("vwReportHistoryAssigns") Then
      If Not do_Table(Nothing, New vwReportHistoryAssigns(Nothing, m_Target), Nothing, Nothing) Then
        Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
      End If
    End If
    If Not do_Table(Nothing, New vwOutlookContacts(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwOutlookContacts.")
    End If
    ' The two functions come before vwAuditLog and vwReportAudits, so they are handled before the
    ' views that follow them in this method.
    If Not do_Table(Nothing, New fnGetUser(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on fnGetUser.")
    End If
    If Not do_Table(Nothing, New fnAduitLogString(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on fnAduitLogString.")
    End If
    If Not do_Table(Nothing, New vwAuditLog(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwAuditLog.")
    End If
    If Not do_Table(Nothing, New vwReportAudits(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwReportAudits.")
    End If
    ' Both views were created only when missing in 1.0.54. Here they are passed to do_Table
    ' unconditionally, so existing copies are sent again.
    If Not do_Table(Nothing, New vwReportScheduleAdditionalDates(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
    End If
    If Not do_Table(Nothing, New vwReportScheduleAdditionalEmployees(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
    End If

  End Sub

#End Region

#Region "--- Version 1.0.58 ---"
  ''' <summary>
  ''' Sends the scheduler procedure and three checklist triggers, adds a login-screen announcement
  ''' column to tblSetup, then sends the last-service-date and search views.
  ''' </summary>
  Public Sub do_Update_1_0_58()
    If Not do_Table(Nothing, New uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on uspGetScheduler.")
    End If
    ' The three checklist triggers are sent one after another. The first failure throws, and any
    ' trigger not yet reached is skipped.
    If Not do_Table(Nothing, New trg_tblChecklistTaskResults_raldaVia(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trg_tblChecklistTaskResults_raldaVia.")
    End If
    If Not do_Table(Nothing, New trg_tblChecklistTask_raldaVia(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trg_tblChecklistTask_raldaVia.")
    End If
    If Not do_Table(Nothing, New trg_tblChecklist_raldaVia(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on trg_tblChecklist_raldaVia.")
    End If
    'Add new table field display on login screen
    Dim strSql As String
    If Not m_Target.Field_Exists("tblSetup", "SysAnnouncement") Then
      ' The column is nullable with no default, so existing tblSetup rows get NULL. The existence
      ' check means this runs only once.
      strSql = "alter table dbo.tblSetup add SysAnnouncement [nvarchar](max) NULL;"
      m_Target.Execute_Sql(strSql)
    End If
    ' Both views are sent after the column step, on every run, with no existence check.
    If Not do_Table(Nothing, New vwLastServiceDate(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwLastServiceDate.")
    End If
    If Not do_Table(Nothing, New vwSearchAll(Nothing, m_Target), Nothing, Nothing) Then
      Throw New Exception("Upgrade failed on vwSearchAll.")
    End If
  End Sub


#End Region
End Class
