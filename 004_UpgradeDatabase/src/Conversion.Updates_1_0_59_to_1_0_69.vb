' Brings a target database's schema forward through the 1.0.59 to 1.0.69 updates, with one public
' method per update. Each method builds schema objects (procedures, functions, views, triggers and
' one table) against m_Target and hands each to do_Table. A False result from do_Table is turned
' into an exception, so the first failure stops the rest of that method. Column additions and
' other direct SQL are guarded by existence checks (Field_Exists, View_Exists, Table_Exists, or IF
' EXISTS in the SQL itself), so running a method again skips changes already applied. Several
' objects are applied again in more than one update; within a method, steps run strictly top to
' bottom.
Imports SSDB.SmartServiceDB
Imports SSRW.SmartServiceDBReadWrite

Imports System.Text
Partial Public Class Conversion
	Implements IConversion

#Region "1_0_59"
    ''' <summary>
    ''' Applies the 1.0.59 changes. It installs the fleet, audit and recurring-service objects
    ''' first, then adds CAccountNumber to tblCustomer and tblHistory. Next it installs the
    ''' customer/prospect conversion procedures, adds USysInfo.db_flags02, and finally installs
    ''' vwSearchAll and uspAppendHistory.
    ''' </summary>
    Public Sub do_Update_1_0_59()
        ' ensure stored procedures and views are in the target db

        Dim tblObj As ITable
        ' Every object here is built with Nothing plus m_Target and passed to do_Table with the
        ' remaining arguments Nothing. Only its Boolean result is checked, and a False result
        ' aborts the whole update through the exception below.
        tblObj = New uspGetFleetQueue(Nothing, m_Target)      ' TA1:00149
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGetFleetQueue.")
        End If

        tblObj = New fnAduitLogString(Nothing, m_Target)      ' TA1:00149
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnAduitLogString.")
        End If

        tblObj = New uspiFleetJobsNew(Nothing, m_Target)      ' TA1:00173	User is unable to see FleetMasterSchedule in WebSmart on the Customer Details tab
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        tblObj = New uspRescheduleRecurringService(Nothing, m_Target)      ' TA1:00181 Changes have been made to ensure the correct job display with corrext start and und date Display jobs with latest startnad ending date ensuring no old records show up as activities
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If


        ' The Field_Exists guard makes the ALTER run only once. On a rerun the column is already
        ' there and no SQL is sent. The column is NULL-able, so existing customer rows simply get
        ' NULL and need no default.
        If Not m_Target.Field_Exists("tblCustomer", "CAccountNumber") Then ' TA1:00180
            Dim sSql As String =
                "alter table dbo.tblCustomer add " &
                "CAccountNumber [nvarchar](99) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' tblHistory receives the same CAccountNumber definition as tblCustomer, nvarchar(99)
        ' NULL, so both tables hold the value at the same width.
        If Not m_Target.Field_Exists("tblHistory", "CAccountNumber") Then ' TA1:00180
            Dim sSql As String =
                "alter table dbo.tblHistory add " &
                "CAccountNumber [nvarchar](99) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' These seven procedures all carry the same change and are applied one after another. If
        ' one fails, the ones listed after it are not installed in this run.
        tblObj = New uspLocationOrJobAdd(Nothing, m_Target)      ' TA1:00181: customer ID field is not displayed in webSmart.
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspLocationOrJobAdd.")
        End If

        tblObj = New uspProspectLocationOrJobAdd(Nothing, m_Target)      ' TA1:00181: customer ID field is not displayed in webSmart.
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspProspectLocationOrJobAdd.")
        End If

        tblObj = New uspProspectFromCustomer(Nothing, m_Target)      ' TA1:00181: customer ID field is not displayed in webSmart.
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspProspectFromCustomer.")
        End If

        tblObj = New uspProspectLocationFromLocation(Nothing, m_Target)      ' TA1:00181: customer ID field is not displayed in webSmart.
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspProspectLocationFromLocation.")
        End If

        tblObj = New uspCustomerFromProspect(Nothing, m_Target)      ' TA1:00181: customer ID field is not displayed in webSmart.
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspCustomerFromProspect.")
        End If

        tblObj = New uspLocationFromProspectLocation(Nothing, m_Target)      ' TA1:00181: customer ID field is not displayed in webSmart.
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspLocationFromProspectLocation.")
        End If

        tblObj = New uspJobFromProspectJob(Nothing, m_Target)      ' TA1:00181: customer ID field is not displayed in webSmart.
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspJobFromProspectJob.")
        End If


        ' Adding a NOT NULL column to a table that already has rows needs a default in SQL Server.
        ' The named constraint DF_USysInfo_db_flags02 fills every existing USysInfo row with 0.
        If Not m_Target.Field_Exists("USysInfo", "db_flags02") Then
            Dim sSql As String =
                "alter table dbo.USysInfo add " &
                "db_flags02 [int] " &
                "NOT NULL " &
                "CONSTRAINT [DF_USysInfo_db_flags02] DEFAULT (0);"
            m_Target.Execute_Sql(sSql)
        End If

        ' vwSearchAll is applied again in the 1.0.64 and 1.0.67 updates, so each later update
        ' redefines it once more.
        tblObj = New vwSearchAll(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwSearchAll.")
        End If

        ' The tblHistory column additions above run before this procedure is installed.
        ' uspAppendHistory is applied again in 1.0.65, 1.0.66 and 1.0.68; in 1.0.68 that happens
        ' after more tblHistory columns are added.
        tblObj = New uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspAppendHistory.")
        End If
    End Sub
#End Region
#Region "1_0_60"
    ''' <summary>
    ''' Applies the 1.0.60 changes: two procedures, then a conditional change of DiscountPercent to
    ''' decimal(12,7).
    ''' </summary>
    Public Sub do_Update_1_0_60()
        Dim tblObj As ITable

        tblObj = New uspSmartFindAvailableSlots(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspSmartFindAvailableSlots.")
        End If

        tblObj = New usptblBulkUpdateItemList(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptblBulkUpdateItemList.")
        End If

        ' The batch looks DiscountPercent up in sysColumns/sysobjects and acts only when its
        ' precision is not already 12. For example, a decimal(5,2) column has prec 5, so the
        ' branch runs; afterwards prec is 12 and a rerun does nothing. When the branch runs, all
        ' rows of tblItemList are deleted before both tables' columns are altered. decimal(12,7)
        ' keeps 7 digits after the point and 5 before it, so its largest value is 99999.9999999.
        Dim sSql As String =
        "if exists(Select *,prec from sysColumns c " &
        "join sysobjects o on o.id = c.id " &
        " where c.name = 'DiscountPercent' " &
        " and o.name = 'tblItemList' " &
        "and c.prec <> 12) " &
        "begin " &
        "delete tblItemList " &
        "ALTER TABLE [dbo].[tblItemList] ALTER COLUMN [DiscountPercent] decimal(12,7) not NULL " &
        "ALTER TABLE [dbo].[tblBulkUpdateItemList] ALTER COLUMN [DiscountPercent] decimal(12,7) not NULL " &
        "End"
        ' The condition is checked only against tblItemList, but the branch changes
        ' tblBulkUpdateItemList too. Both ALTERs run in the same batch as the precision test.
        m_Target.Execute_Sql(sSql)
    End Sub
#End Region
#Region "1_0_61"
    ''' <summary>
    ''' Applies the 1.0.61 changes. It widens QBLineItem, installs fleet views and procedures,
    ''' schedule triggers and mobile workforce objects, and then adds and seeds
    ''' tblJobItem.UpdateOrder before installing uspUpdateJobItemOrder.
    ''' </summary>
    Public Sub do_Update_1_0_61()
        ' ensure stored procedures and views are in the target db

        Dim sSql As String =
        "if exists(Select *,prec from sysColumns c " &
        "join sysobjects o on o.id = c.id " &
        " where c.name = 'QBLineItem' " &
        " and o.name = 'tblContract' " &
        "and c.length= 100) " &
        "begin " &
        "ALTER TABLE [dbo].[tblContract] ALTER COLUMN [QBLineItem] nvarchar(255)  NULL " &
        "ALTER TABLE [dbo].[tblContractJob] ALTER COLUMN [QBLineItem] nvarchar(255) NULL " &
        "End"
        ' sysColumns.length counts bytes, and nvarchar uses two bytes per character. So length 100
        ' means the column is still nvarchar(50). After widening to nvarchar(255) the length reads
        ' 510, and a rerun skips the ALTERs. As with DiscountPercent, only tblContract is tested,
        ' but tblContractJob is altered in the same branch.
        m_Target.Execute_Sql(sSql)

        Dim tblObj As ITable
        ' The sSql variable declared above is reused later in this method for the UpdateOrder
        ' statements.
        tblObj = New vwiFleet_WorkForceDetail(Nothing, m_Target)      ' TA1:00198
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
        End If

        tblObj = New uspiFleetJobsToRemove(Nothing, m_Target)      ' TA1:00197
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsToRemove.")
        End If


        tblObj = New uspiFleetJobsNew(Nothing, m_Target)      ' TA1:00197
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        ' Six triggers on the schedule, custom-date and assignment tables are installed in
        ' sequence. A failure in any one of them leaves the triggers listed after it uninstalled.
        tblObj = New trgUserSchedule_Update(Nothing, m_Target)      ' TA1:00199
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgUserSchedule_Update.")
        End If

        tblObj = New trgCustomerSchedule_Update(Nothing, m_Target)      ' TA1:00199
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgCustomerSchedule_Update.")
        End If

        tblObj = New trgJobCustomDates_Delete(Nothing, m_Target)      ' TA1:00199
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on tblJobCustomDates_Delete.")
        End If

        tblObj = New trgJobCustomDates_Update(Nothing, m_Target)      ' TA1:00199
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on tblJobCustomDates_Update.")
        End If

        tblObj = New trgJobAssigns_Delete(Nothing, m_Target)      ' TA1:00199
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobAssigns_Delete.")
        End If

        tblObj = New trgJobAssigns_Update(Nothing, m_Target)      ' TA1:00199
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobAssigns_Update.")
        End If


        tblObj = New fnGetJobCount(Nothing, m_Target)      ' TA1:00191
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnGetJobCount.")
        End If

        tblObj = New vwMobileWorkForceJobSummary(Nothing, m_Target)      ' TA1:00191
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwMobileWorkForceJobSummary.")
        End If

        tblObj = New fnIsHandsetNumber(Nothing, m_Target)      ' TA1:00191
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnIsHandsetNumber.")
        End If

        tblObj = New trgDeviceSchedule_Update(Nothing, m_Target)      ' TA1:00196
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgDeviceSchedule_Update.")
        End If

        ' This variable is declared as the concrete view type rather than ITable. It is still
        ' accepted by do_Table, the same as the ITable variables.
        Dim schemaObj As vwReportScheduleAdditionalEmployees
        schemaObj = New vwReportScheduleAdditionalEmployees(Nothing, m_Target)      ' TA1:00191
        If Not do_Table(Nothing, schemaObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
        End If

        ' The column is created NULL-able as float, so existing rows get NULL until the update on
        ' the next statement copies JItemSortOrder into it.
        If Not m_Target.Field_Exists("tblJobItem", "UpdateOrder") Then
            sSql = "Alter Table dbo.tblJobItem add UpdateOrder float null;"
            m_Target.Execute_Sql(sSql)
            ' This runs as a separate Execute_Sql call. SQL Server compiles a whole batch before
            ' running it, so a batch that adds UpdateOrder and also references it would fail.
            ' Because the update sits inside the Field_Exists guard, the copy happens only when
            ' the column is first created and later runs never overwrite its values.
            sSql = "update dbo.tblJobItem set UpdateOrder = JItemSortOrder;"
            m_Target.Execute_Sql(sSql)
        End If


        ' uspUpdateJobItemOrder is installed only after the UpdateOrder column is guaranteed to
        ' exist.
        tblObj = New uspUpdateJobItemOrder(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspUpdateJobItemOrder.")
        End If

        tblObj = New vwWorkForceLocation(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwWorkForceLocation.")
        End If
    End Sub
#End Region
#Region "1_0_62"
    ''' <summary>
    ''' Applies the 1.0.62 changes, which are all object reinstalls through do_Table with no direct
    ''' SQL.
    ''' </summary>
    Public Sub do_Update_1_0_62()
        ' ensure stored procedures and views are in the target db

        Dim tblObj As ITable
        tblObj = New vwFleetJobs(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwFleetJobs.")
        End If
        tblObj = New uspGetCustomerFromJob(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGetCustomerFromJob.")
        End If

        tblObj = New vwJobTotals(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwJobTotals.")
        End If

        tblObj = New trgUserSchedule_Update(Nothing, m_Target)      ' TA1:00216
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgUserSchedule_Update.")
        End If

        tblObj = New uspRescheduleRecurringService(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If

        tblObj = New trgUserSchedule_Update(Nothing, m_Target)      ' TA1:00216
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgUserSchedule_Update.")
        End If

        tblObj = New uspiFleetJobsNew(Nothing, m_Target)            ' TA1:00239
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        ' uspiFleetLogSetupChange is the last object of this update. Everything above must succeed
        ' first, or it is never reached.
        tblObj = New uspiFleetLogSetupChange(Nothing, m_Target)     ' TA1:00254
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetLogSetupChange.")
        End If

    End Sub
#End Region
#Region "1_0_63"
    ''' <summary>
    ''' Applies the 1.0.63 changes, with fnNextMonthlyDate installed ahead of
    ''' uspRescheduleRecurringService.
    ''' </summary>
    Public Sub do_Update_1_0_63()
        ' ensure stored procedures and views are in the target db
        Dim tblObj As ITable

        tblObj = New fnNextMonthlyDate(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnNextMonthlyDate.")
        End If

        tblObj = New uspRescheduleRecurringService(Nothing, m_Target)      ' fixed monthly recurrence issue.
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If

        tblObj = New uspProspectLocationOrJobAdd(Nothing, m_Target)      ' TA1:00197
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspProspectLocationOrJobAdd.")
        End If

        tblObj = New uspLocationOrJobAdd(Nothing, m_Target)      ' TA1:00197
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspLocationOrJobAdd.")
        End If

        ' uspSmartFindAvailableSlots was also installed in 1.0.60; this call replaces that
        ' definition in the target.
        tblObj = New uspSmartFindAvailableSlots(Nothing, m_Target)      ' TA1:0226 Sort scheduler slots
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspSmartFindAvailableSlots.")
        End If

    End Sub
#End Region
#Region "1_0_64"
    ''' <summary>
    ''' Applies the 1.0.64 changes. It reinstalls several search and report views, trims
    ''' tblSetupScheduler to its rows with id 1 or lower, installs trgtblSetupScheduler, and drops a
    ''' handset index and an insert trigger if they are present.
    ''' </summary>
    Public Sub do_Update_1_0_64()
        Dim tblObj As ITable
        tblObj = New vwiFleet_WorkForceDetail(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
        End If


        tblObj = New vwSchedulerSearch(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwSchedulerSearch.")
        End If

        tblObj = New vwSearchAll(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwSearchAll.")
        End If

        tblObj = New vwCustomerUser(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwCustomerUser.")
        End If

        ' This deletes every tblSetupScheduler row whose id is above 1; a table with ids 1, 2 and
        ' 3 keeps only row 1. The IF EXISTS test only skips the DELETE when there is nothing to
        ' remove, so a rerun changes nothing.
        Dim sSql As String = "if Exists (Select * from tblSetupScheduler where id>1) Delete tblSetupScheduler where id>1"
        m_Target.Execute_Sql(sSql)

        tblObj = New vwReportHistoryAssigns(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If

        tblObj = New vwReportScheduleAdditionalDates(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
        End If

        tblObj = New vwReportScheduleAdditionalEmployees(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
        End If

        ' The trimming DELETE above runs before this trigger is applied in this method.
        tblObj = New trgtblSetupScheduler(Nothing, m_Target)    ' to prevent deleting last job record
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgtblSetupScheduler.")
        End If


        ' The StringBuilder assembles a multi-line T-SQL batch. AppendLine separates the
        ' statements with line breaks so they run as one batch in the single Execute_Sql call.
        Dim strSQL As New System.Text.StringBuilder

        ' The index is looked up in sysindexes by name only, and the DROP runs only if a match
        ' exists. This makes the step safe to repeat when the index has already been removed.
        strSQL.AppendLine("if exists(Select * from sysindexes where name ='IX_tbliFleetDeviceSetup_HandsetNumber')")
        strSQL.AppendLine("begin")
        strSQL.AppendLine(vbTab & "DROP INDEX IX_tbliFleetDeviceSetup_HandsetNumber ON dbo.tbliFleetDeviceSetup")
        strSQL.AppendLine("end")

        m_Target.Execute_Sql(strSQL.ToString)

        ' A new StringBuilder is created so the trigger batch does not include the index
        ' statements sent just before.
        strSQL = New System.Text.StringBuilder

        ' Without BEGIN/END, the IF controls only the single DROP TRIGGER statement that follows.
        ' The trigger is dropped only when sysobjects has an object by that name.
        strSQL.AppendLine("if Exists(select * from sysobjects where name = 'trgDeviceSchedule_Insert')")
        strSQL.AppendLine(vbTab & "drop Trigger trgDeviceSchedule_Insert")

        m_Target.Execute_Sql(strSQL.ToString)

    End Sub
#End Region

#Region "1_0_65"
    ''' <summary>
    ''' Applies the 1.0.65 changes by reinstalling a report view and uspAppendHistory.
    ''' </summary>
    Public Sub do_Update_1_0_65()
        Dim tblObj As ITable

        tblObj = New vwReportScheduleAdditionalDates(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
        End If

        tblObj = New uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspAppendHistory.")
        End If
    End Sub
#End Region
#Region "1_0_66"
    ''' <summary>
    ''' Applies the 1.0.66 changes: four object reinstalls, including uspCustomerDelete, in the
    ''' listed order.
    ''' </summary>
    Public Sub do_Update_1_0_66()
        Dim tblObj As ITable
        tblObj = New uspProspectLocationFromLocation(Nothing, m_Target)      ' TA1:00259
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspProspectLocationFromLocation.")
        End If
        tblObj = New vwReportHistoryAssigns(Nothing, m_Target)      ' TA1:00259
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If

        tblObj = New uspCustomerDelete(Nothing, m_Target)      ' TA1:00275
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspCustomerDelete.")
        End If

        tblObj = New uspAppendHistory(Nothing, m_Target)      ' TA1:00145
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspAppendHistory.")
        End If


    End Sub

#End Region
#Region "1_0_67"
    ''' <summary>
    ''' Applies the 1.0.67 changes by reinstalling vwSearchAll and uspGetScheduler.
    ''' </summary>
    Public Sub do_Update_1_0_67()
        Dim tblObj As ITable

        tblObj = New vwSearchAll(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwSearchAll.")
        End If
        tblObj = New uspGetScheduler(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGetScheduler.")
        End If

    End Sub

#End Region
#Region "1_0_68"
    ''' <summary>
    ''' Applies the 1.0.68 changes. It installs trgJobItemsChange, adds TmTravelDesc and TmJobDesc
    ''' to three tables, and then reinstalls uspAppendHistory, uspRescheduleRecurringService and a
    ''' report view.
    ''' </summary>
    Public Sub do_Update_1_0_68()
        Dim tblObj As ITable

        tblObj = New trgJobItemsChange(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobItemsChange.")
        End If

        ' Each of the six column additions has its own Field_Exists guard, so a partly applied
        ' earlier run only adds the columns that are still missing. All are nvarchar(50) NULL, so
        ' existing rows get NULL.
        If Not m_Target.Field_Exists("tblCustomer", "TmTravelDesc") Then
            Dim sSql As String =
                "alter table dbo.tblCustomer add " &
                "TmTravelDesc [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("tblCustomer", "TmJobDesc") Then
            Dim sSql As String =
                "alter table dbo.tblCustomer add " &
                "TmJobDesc [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("tblHistory", "TmTravelDesc") Then
            Dim sSql As String =
                "alter table dbo.tblHistory add " &
                "TmTravelDesc [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("tblHistory", "TmJobDesc") Then
            Dim sSql As String =
                "alter table dbo.tblHistory add " &
                "TmJobDesc [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' tblJobCustomDates receives the same pair of columns as tblCustomer and tblHistory, with
        ' matching type and width.
        If Not m_Target.Field_Exists("tblJobCustomDates", "TmTravelDesc") Then
            Dim sSql As String =
                "alter table dbo.tblJobCustomDates add " &
                "TmTravelDesc [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("tblJobCustomDates", "TmJobDesc") Then
            Dim sSql As String =
                "alter table dbo.tblJobCustomDates add " &
                "TmJobDesc [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' uspAppendHistory is reinstalled only after all six column additions above have run.
        tblObj = New uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspAppendHistory.")
        End If

        tblObj = New uspRescheduleRecurringService(Nothing, m_Target)      ' TA1:00181 Changes have been made to ensure the correct job display with corrext start and und date Display jobs with latest startnad ending date ensuring no old records show up as activities
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If

        tblObj = New vwReportScheduleAdditionalDates(Nothing, m_Target)      ' TA1:00140
        If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
        End If

    End Sub
#End Region
#Region "1_0_69"
    ''' <summary>
    ''' Applies the 1.0.69 changes: the lead-matching view, the tblLeads table with its indexes and
    ''' keys, and two GUID columns. The view and table are created only when missing, unlike most
    ''' objects in earlier updates.
    ''' </summary>
    Public Sub do_Update_1_0_69()
        Dim tblObj As ITable
        Dim clsObj As tblLeads

        ' Unlike the unconditional reinstalls elsewhere, vwSearchLeadMatch is passed to do_Table
        ' only when View_Exists reports it absent. An existing definition is left as it is.
        If Not m_Target.View_Exists("vwSearchLeadMatch") Then
            tblObj = New vwSearchLeadMatch(Nothing, m_Target)
            If Not do_Table(Nothing, tblObj, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on vwSearchLeadMatch.")
            End If
        End If

        ' The tblLeads object is constructed whether or not the table exists, but it is used only
        ' inside the Table_Exists branch. An existing tblLeads is not altered even if its columns
        ' differ.
        clsObj = New tblLeads(Nothing, m_Target)
        If Not m_Target.Table_Exists("tblLeads") Then
            If Not do_Table(Nothing, clsObj, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblLeads.")
            End If

            ' Indexes and keys are created only after do_Table has succeeded for the table, and
            ' only on this first-creation path.
            clsObj.Create_Indexes_And_Keys()

        End If

        ' A NULL-able uniqueidentifier column needs no default, so existing USysInfo rows get
        ' NULL.
        If Not m_Target.Field_Exists("USysInfo", "db_get_leads_guid") Then
            Dim sSql As String =
                "alter table dbo.USysInfo add " &
                    "db_get_leads_guid uniqueidentifier null;"
            m_Target.Execute_Sql(sSql)
        End If

        ' Like db_get_leads_guid, this column is added NULL-able only when Field_Exists reports it
        ' missing. Existing tblSetup2 rows start with NULL.
        If Not m_Target.Field_Exists("tblSetup2", "LeadIntervalGuid") Then
            Dim sSql As String =
                "alter table dbo.tblSetup2 add " &
                    "LeadIntervalGuid uniqueidentifier null;"
            m_Target.Execute_Sql(sSql)
        End If


    End Sub

#End Region

End Class
