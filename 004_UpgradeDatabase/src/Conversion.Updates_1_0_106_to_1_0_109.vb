' Upgrades a target database schema through the steps for versions 1.0.106, 1.0.107, 1.0.108 and
' 1.0.109, each written as a method of the partial Conversion class. Every step works through the
' shared m_Target object for existence checks, column sizes and raw SQL. Each view, stored
' procedure, function or trigger object is built against m_Target and handed to do_Table. A False
' result is turned into an exception, so the rest of that step does not run. Most column changes
' are guarded by a size or existence check, so running a step again skips work that is already
' done.
Imports System.Text
Imports SSSettings.Globals
Imports MiroRia.DB
Imports ObraVan
Partial Public Class Conversion : Implements IConversion

    ''' <summary>
    ''' Converts legacy image and ntext columns, then rebuilds report views and customer procedures.
    ''' It adds a report layout, widens tblCustomer.CFullName, and prepares tblGCalEvents for its
    ''' update trigger.
    ''' </summary>
    Public Sub do_Update_1_0_106()
        ' convert image to varbinary(max)
        Dim bAltered As Boolean = False
        ' Or, unlike OrElse, evaluates every operand, so each conversion call runs even after an
        ' earlier one returns True. bAltered ends True when at least one call reported True.
        bAltered = bAltered Or m_Target.AlterImageFieldToVarBinary("raldaVia_Image", "ZSignature") _
            Or m_Target.AlterImageFieldToVarBinary("tblAssets", "APicture") _
            Or m_Target.AlterImageFieldToVarBinary("tblSetup", "SLogo") _
            Or m_Target.AlterImageFieldToVarBinary("tblSetupEmailContractType", "SignatureLogo") _
            Or m_Target.AlterImageFieldToVarBinary("tblSetupEmailJobReminder", "SignatureLogo") _
            Or m_Target.AlterImageFieldToVarBinary("tblSetupEmailJobType", "SignatureLogo") _
            Or m_Target.AlterImageFieldToVarBinary("tblSetupEmailPJTemplate", "SignatureLogo") _
            Or m_Target.AlterNTextFieldToNVarChar("raldaVia_Settings", "WOBody") _
            Or m_Target.AlterNTextFieldToNVarChar("raldaVia_Settings", "EstBody") _
            Or m_Target.AlterNTextFieldToNVarChar("tblAssetPM", "PMPreNotes") _
            Or m_Target.AlterNTextFieldToNVarChar("tblAssetPM", "PMPostNotes") _
            Or m_Target.AlterNTextFieldToNVarChar("tblAuditLog", "AOldValue") _
            Or m_Target.AlterNTextFieldToNVarChar("tblAuditLog", "ANewValue") _
            Or m_Target.AlterNTextFieldToNVarChar("tblBillItem", "BItemDesc") _
            Or m_Target.AlterNTextFieldToNVarChar("tblBulkUpdateItemList", "[Desc]") _
            Or m_Target.AlterNTextFieldToNVarChar("tblBulkUpdateItemList", "PurchaseDesc") _
            Or m_Target.AlterNTextFieldToNVarChar("tblChecklist", "ChecklistNotes") _
            Or m_Target.AlterNTextFieldToNVarChar("tblContract", "Notes") _
            Or m_Target.AlterNTextFieldToNVarChar("tblContractItem", "JItemDesc") _
            Or m_Target.AlterNTextFieldToNVarChar("tblCorrespondence", "XNotes") _
            Or m_Target.AlterNTextFieldToNVarChar("tblCustomer", "CNote") _
            Or m_Target.AlterNTextFieldToNVarChar("tblCustomer", "CJobInstructions") _
            Or m_Target.AlterNTextFieldToNVarChar("tblCustomer", "CMemo") _
            Or m_Target.AlterNTextFieldToNVarChar("tblCustomer", "CSignature") _
            Or m_Target.AlterNTextFieldToNVarChar("tblEquipment", "ENotes") _
            Or m_Target.AlterNTextFieldToNVarChar("tblHistory", "CNote") _
            Or m_Target.AlterNTextFieldToNVarChar("tblHistory", "CJobInstructions") _
            Or m_Target.AlterNTextFieldToNVarChar("tblHistory", "CMemo") _
            Or m_Target.AlterNTextFieldToNVarChar("tblHistory", "CSignature") _
            Or m_Target.AlterNTextFieldToNVarChar("tblHistoryItem", "JItemDesc") _
            Or m_Target.AlterNTextFieldToNVarChar("tblItemList", "[Desc]") _
            Or m_Target.AlterNTextFieldToNVarChar("tblItemList", "PurchaseDesc") _
            Or m_Target.AlterNTextFieldToNVarChar("tblJobItem", "JItemDesc") _
            Or m_Target.AlterNTextFieldToNVarChar("tblMarketing", "MDescription") _
            Or m_Target.AlterNTextFieldToNVarChar("tblMarketing", "MCostNotes") _
            Or m_Target.AlterNTextFieldToNVarChar("tblMarketing", "MFilter") _
            Or m_Target.AlterNTextFieldToNVarChar("tblMarketing", "MSort") _
            Or m_Target.AlterNTextFieldToNVarChar("tblPurchaseOrderItem", "POItemDesc") _
            Or m_Target.AlterNTextFieldToNVarChar("tblReportLayout", "rptDescription") _
            Or m_Target.AlterNTextFieldToNVarChar("tblReportLayout", "rptCriteria") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup", "WONote1") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup", "WONote2") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup", "WOSummaryNotes") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup", "ESTNote1") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup", "ESTNote2") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup", "SysAnnouncement") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup2", "ServiceAgreementNote1") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup2", "ServiceAgreementNote2") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetup2", "gCalDescription") _
            Or m_Target.AlterNTextFieldToNVarChar("tblSetupUrls", "Url") _
            Or m_Target.AlterNTextFieldToNVarChar("tblToDo", "TDescription")
        m_Target.AlterNTextFieldToNVarChar("tblUser", "UNotes")

        ' The function is created only when it is absent, while the views below are passed to
        ' do_Table on every run.
        If Not m_Target.Function_Exists("fnFormatTimeToDateTime") Then
            Dim myTable As fnFormatTimeToDateTime = New fnFormatTimeToDateTime(Nothing, m_Target)
            ' A False from do_Table becomes an exception, which stops do_Update_1_0_106 before any
            ' later object or column change.
            If Not do_Table(Nothing, myTable, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on fnFormatTimeToDateTime.")
        End If

        ' Each report view follows the same pattern: construct it with m_Target, pass it to
        ' do_Table with every other argument Nothing, and throw on the first failure.
        Dim myTable15 As ITable = New vwReportAssetUsage(Nothing, m_Target)
        If Not do_Table(Nothing, myTable15, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportAssetUsage.")

        Dim myTable16 As ITable = New vwReportCorrespondence(Nothing, m_Target)
        If Not do_Table(Nothing, myTable16, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportCorrespondence.")

        Dim myTable17 As ITable = New vwReportJobAdditionalTime(Nothing, m_Target)
        If Not do_Table(Nothing, myTable17, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportJobAdditionalTime.")

        Dim myTable18 As ITable = New vwReportJobCommission(Nothing, m_Target)
        If Not do_Table(Nothing, myTable18, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportJobCommission.")

        Dim myTable19 As ITable = New vwReportJobItems(Nothing, m_Target)
        If Not do_Table(Nothing, myTable19, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportJobItems.")

        Dim myTable20 As ITable = New vwReportJobs(Nothing, m_Target)
        If Not do_Table(Nothing, myTable20, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportJobs.")

        Dim myTable21 As ITable = New vwReportProspectJobItems(Nothing, m_Target)
        If Not do_Table(Nothing, myTable21, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportProspectJobItems.")

        Dim myTable22 As ITable = New vwReportProspectJobs(Nothing, m_Target)
        If Not do_Table(Nothing, myTable22, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportProspectJobs.")

        Dim myTable23 As ITable = New vwReportScheduleAdditionalDates(Nothing, m_Target)
        If Not do_Table(Nothing, myTable23, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalDates.")

        Dim myTable24 As ITable = New vwReportScheduleAdditionalEmployees(Nothing, m_Target)
        If Not do_Table(Nothing, myTable24, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")

        Dim myTable25 As ITable = New vwReportScheduling(Nothing, m_Target)
        If Not do_Table(Nothing, myTable25, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportScheduling.")

        Dim myTable26 As ITable = New vwReportTimesheets(Nothing, m_Target)
        If Not do_Table(Nothing, myTable26, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportTimesheets.")

        Dim myTable27 As ITable = New vwReportTimesheets(Nothing, m_Target)
        If Not do_Table(Nothing, myTable27, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportTimesheets.")

        ' The insert is one statement built from two lines: a fixed column list and a matching
        ' values row with positional NULL and 0 placeholders. Adding or removing a column means
        ' editing both lines in step.
        Try
            Dim sb As New StringBuilder
            ' The column list and the values list must keep the same count and order, because the
            ' values are matched to the columns by position only.
            sb.AppendLine("insert into tblReportLayout (rptType,  rptName, rptDescription, rptCriteria, rptPaperSize, rptOrientation, rptFont, rptSize, cmbField1, cmbField2, cmbField3, cmbField4, cmbField5, cmbField6, cmbField7, cmbField8, cmbField9, cmbField10, cmbField11, cmbField12, cmbField13, ckTotalsOnly, cmbGroup1, cmbGroup2, cmbGroup3, cmbGroup4, cmbSort1, cmbSort2, cmbSort3, cmbSort4, cmbOrder1, cmbOrder2, cmbOrder3, cmbOrder4, cmbTotal1, cmbTotal2, cmbTotal3, cmbTotal4, cmbTotal5, cmbTotal6, cmbTotal7, cmbTotal8, cmbTotal9, cmbTotal10, cmbTotal11, cmbTotal12, cmbFormat1, cmbFormat2, cmbFormat3, cmbFormat4, cmbFormat5, cmbFormat6, cmbFormat7, cmbFormat8, cmbFormat9, cmbFormat10, cmbFormat11, cmbFormat12, txtAliasField1, txtAliasField2, txtAliasField3, txtAliasField4, txtAliasField5, txtAliasField6, txtAliasField7, txtAliasField8, txtAliasField9, txtAliasField10, txtAliasField11, txtAliasField12, ck1, fld1, fld1Op, fld1Val1, fld1Val2, ck2, fld2, fld2Op, fld2Val1, fld2Val2, ck3, fld3, fld3Op, fld3Val1, fld3Val2, ck4, fld4, fld4Op, fld4Val1, fld4Val2, fltr1, fltr2, fltr3, fltr4)")
            sb.AppendLine("values ('Timesheet', 'Timesheet by employee', 'A detailed listing of timesheets by employee.', NULL, 1, 2, 'Arial', 10, 'Timesheet Type', 'Timesheet Employee', 'Timesheet Date', 'Timesheet Start', 'Timesheet End', 'Timesheet Minutes', 'Timesheet Description', 'Job Name', NULL, NULL, NULL, NULL, NULL, 0, 'Timesheet Employee', 'Timesheet Date', NULL, NULL, 'Timesheet Date', 'Timesheet Start', NULL, NULL, 0, 0, 0, 0, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, 0, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);")
            ' Any exception from Execute_Sql is swallowed, whatever its cause, so the method
            ' always goes on to the stored procedure step.
            m_Target.Execute_Sql(sb.ToString)
        Catch ex As Exception
            ' must already be installed, so skip
        End Try

        Dim myTable28 As ITable = New uspGetWorkForceGPSTrack(Nothing, m_Target)
        If Not do_Table(Nothing, myTable28, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetWorkForceGPSTrack.")

        ' bDropEquipmentView records whether vwSearchEquipment was dropped here, so the view is
        ' rebuilt only when this method removed it.
        Dim bDropEquipmentView As Boolean = False
        ' The threshold matches the byte size of the target type at two bytes per nvarchar
        ' character: 4000 × 2 = 8000. A column already at nvarchar(4000) skips the drop.
        If m_Target.Field_Size("tblCustomer", "CFullName") < 8000 Then
            bDropEquipmentView = True
            If m_Target.View_Exists("vwSearchEquipment") Then
                ' The view goes before the column is altered, and it comes back afterwards from
                ' its object definition.
                m_Target.Execute_Sql("drop view vwSearchEquipment")
            End If
        End If

        ' The size is read again rather than reusing the flag; the result is the same unless the
        ' size changed between the two reads.
        If m_Target.Field_Size("tblCustomer", "CFullName") < 8000 Then m_Target.Execute_Sql("alter table dbo.tblCustomer alter column CFullName nvarchar(4000) null")

        ' The view is rebuilt only on the path that dropped it. If the column was already wide
        ' enough, an existing view is left untouched.
        If bDropEquipmentView Then
            Dim myTable29 As ITable = New vwSearchEquipment(Nothing, m_Target)
            If Not do_Table(Nothing, myTable29, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwSearchEquipment.")
        End If

        ' The customer, prospect, location and job procedures are recreated after CFullName is
        ' widened, so each is built against the new column width.
        Dim myTable30 As ITable = New uspCustomerAdd(Nothing, m_Target)
        If Not do_Table(Nothing, myTable30, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspCustomerAdd.")

        Dim myTable31 As ITable = New uspCustomerFromProspect(Nothing, m_Target)
        If Not do_Table(Nothing, myTable31, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspCustomerFromProspect.")

        Dim myTable32 As ITable = New uspJobFromProspectJob(Nothing, m_Target)
        If Not do_Table(Nothing, myTable32, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspJobFromProspectJob.")

        Dim myTable33 As ITable = New uspLocationFromProspectLocation(Nothing, m_Target)
        If Not do_Table(Nothing, myTable33, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspLocationFromProspectLocation.")

        Dim myTable34 As ITable = New uspLocationOrJobAdd(Nothing, m_Target)
        If Not do_Table(Nothing, myTable34, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspLocationOrJobAdd.")

        Dim myTable35 As ITable = New uspProspectAdd(Nothing, m_Target)
        If Not do_Table(Nothing, myTable35, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspProspectAdd.")

        Dim myTable36 As ITable = New uspProspectLocationOrJobAdd(Nothing, m_Target)
        If Not do_Table(Nothing, myTable36, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspProspectLocationOrJobAdd.")

        Dim myTable37 As ITable = New uspGetScheduler(Nothing, m_Target)
        ' uspGetScheduler is the last procedure in this group. A failure here throws before the
        ' tblGCalEvents column step runs.
        If Not do_Table(Nothing, myTable37, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetScheduler.")

        ' may have to deal with possibility that tblGCalEvents doesn't exist - older versions of SS
        If Not m_Target.Field_Exists("tblGCalEvents", "RecordModified") Then
            ' Adding a NOT NULL column with a DEFAULT makes SQL Server fill existing rows with
            ' getdate(). The named constraint gives the default a fixed name instead of a
            ' generated one.
            Dim s As String = "alter table dbo.tblGCalEvents add RecordModified datetime NOT NULL CONSTRAINT DF_tblGCalEvents_RecordModified DEFAULT (getdate());"
            ' This runs only when RecordModified is missing, so a second run does not try to add
            ' the column twice.
            m_Target.Execute_Sql(s)
        End If

        ' The trigger is built after the RecordModified step, so it is created against a table
        ' that already has the column.
        Dim myTable38 As ITable = New trgGCalEventsUpdate(Nothing, m_Target)
        If Not do_Table(Nothing, myTable38, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on trgGCalEventsUpdate.")
    End Sub

    ''' <summary>
    ''' The step holds a single object: it recreates uspGCalEventsNew and throws if do_Table reports
    ''' failure.
    ''' </summary>
    Public Sub do_Update_1_0_107()

        Dim myTable39 As ITable = New uspGCalEventsNew(Nothing, m_Target)
        If Not do_Table(Nothing, myTable39, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGCalEventsNew.")

    End Sub

    ''' <summary>
    ''' Rebuilds vwReportProspectJobItems and vwReportTimesheets, and creates fnTimeOnlyToDateTime
    ''' only when it is absent. The function step sits between the two views, so a failure there
    ''' also stops the rebuild of vwReportTimesheets.
    ''' </summary>
    Public Sub do_Update_1_0_108()
        Dim myTable40 As ITable = New vwReportProspectJobItems(Nothing, m_Target)
        If Not do_Table(Nothing, myTable40, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportProspectJobItems.")

        ' Same guard as fnFormatTimeToDateTime in the 1.0.106 step: the function is created only
        ' when Function_Exists reports it missing.
        If Not m_Target.Function_Exists("fnTimeOnlyToDateTime") Then
            Dim myTable41 As fnTimeOnlyToDateTime = New fnTimeOnlyToDateTime(Nothing, m_Target)
            If Not do_Table(Nothing, myTable41, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on fnTimeOnlyToDateTime.")
        End If

        Dim myTable42 As ITable = New vwReportTimesheets(Nothing, m_Target)
        If Not do_Table(Nothing, myTable42, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportTimesheets.")

    End Sub

    ''' <summary>
    ''' Narrows CName on tblCustomer and tblHistory to nvarchar(255). vwSearchEquipment and the
    ''' CName index are dropped around the tblCustomer change and recreated afterwards.
    ''' </summary>
    Public Sub do_Update_1_0_109()

        ' The flag ties the view and index rebuild to the same size check that triggered their
        ' removal.
        Dim bDropEquipmentView As Boolean = False
        ' nvarchar(255) occupies 255 × 2 = 510 bytes. A column still at nvarchar(4000) reports
        ' more than 510 and takes this path, while an already narrowed one is skipped.
        If m_Target.Field_Size("tblCustomer", "CName") > 510 Then
            bDropEquipmentView = True
            If m_Target.View_Exists("vwSearchEquipment") Then
                m_Target.Execute_Sql("drop view vwSearchEquipment")
            End If
            ' SQL Server will not alter a column that is part of an index, so IX_tblCustomer_CName
            ' is dropped before CName is narrowed.
            Dim mySQL As New StringBuilder
            ' The lookup matches the index by name in sysindexes, without filtering by table. The
            ' IF wrapper turns the drop into a no-op when no such index exists.
            mySQL.AppendLine("if exists(Select * from sysindexes where name ='IX_tblCustomer_CName')")
            mySQL.AppendLine("begin")
            mySQL.AppendLine(vbTab & "DROP INDEX IX_tblCustomer_CName ON dbo.tblCustomer")
            mySQL.AppendLine("end")
            m_Target.Execute_Sql(mySQL.ToString)
        End If

        ' Narrowing can fail if any stored value is longer than 255 characters, and an exception
        ' from Execute_Sql is not caught here.
        If m_Target.Field_Size("tblCustomer", "CName") > 510 Then m_Target.Execute_Sql("alter table dbo.tblCustomer alter column CName nvarchar(255) null")
        ' tblHistory is checked on its own size, and no view or index is dropped or recreated for
        ' it.
        If m_Target.Field_Size("tblHistory", "CName") > 510 Then m_Target.Execute_Sql("alter table dbo.tblHistory alter column CName nvarchar(255) null")

        If bDropEquipmentView Then
            ' The view is rebuilt before the index is recreated. This happens only when the drop
            ' path above ran.
            Dim myTable41 As ITable = New vwSearchEquipment(Nothing, m_Target)
            If Not do_Table(Nothing, myTable41, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwSearchEquipment.")
            ' The index is recreated on the narrowed column in the PRIMARY filegroup. It runs only
            ' after vwSearchEquipment was rebuilt successfully.
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX [IX_tblCustomer_CName] ON [dbo].[tblCustomer] ([CName] Asc) ON [PRIMARY];")
        End If
    End Sub

End Class
