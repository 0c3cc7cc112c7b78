' Applies the schema and data upgrades for database versions 1.0.134 through 1.0.139 to m_Target,
' as part of the partial Conversion class. Database objects are installed through do_Table, and a
' False result becomes an exception that stops the remaining steps. Columns and indexes are added
' only after Field_Exists or Index_Exists shows they are missing, so a rerun skips schema work
' already done. One-off data conversions are gated by flag columns in dbo.USysInfo; these are
' added with a default of 0, so the first read returns 0 and the conversion runs. Long conversions
' run inside a modal frmProgress dialog while the command timeout is raised for the duration.
Imports SmartSuiteTools
Imports SmartSuiteTools.MSTools

Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' Runs the one-off timestamp conversion when Converted132 reads 0, then creates or refreshes a
    ''' view, a procedure, a trigger, a function and several indexes. The first do_Table call that
    ''' returns False throws, and no later steps run.
    ''' </summary>
    Public Sub do_Update_1_0_134()
        ' Any nonzero Converted132 skips the whole block, including creating and dropping the
        ' helper function and procedure.
        If 0 = m_Target.Execute_Scalar_Integer("select top 1 Converted132 from dbo.USysInfo") Then
            ' new view to be used by trigger
            If Not do_Table(Nothing, New fnConvertReportValue(Nothing, m_Target), Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnConvertReportValue.")
            End If
            ' procedure to rebuild the views
            If Not do_Table(Nothing, New uspConvert132(Nothing, m_Target), Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspConvert132.")
            End If

            ' The current timeout is saved so it can be restored afterwards. It is raised to 20 *
            ' 60 = 1200 seconds only when InitializedConfigTimeout is 0; otherwise the configured
            ' value stays in force.
            Dim prevTimeout As Integer = m_Target.CommandTimeoutSeconds
            If Me.InitializedConfigTimeout = 0 Then
                m_Target.CommandTimeoutSeconds = 20 * 60
            End If
            ' frmProgress receives the target connection and the SQL to run. ShowDialog blocks
            ' until the dialog closes, and any result other than OK is treated as a failed
            ' conversion.
            Using frm As New frmProgress()
                frm.Text = "Smart Service Timestamp Conversion In Progress"
                frm.lblElapsed.Text = "Timestamp Conversion time elapsed: "
                frm.DesiredOperation = frmProgress.Operations.ExecuteSql
                frm.mTarget = m_Target
                frm.SqlToExecute = "EXEC uspConvert132"
                If System.Windows.Forms.DialogResult.OK <> frm.ShowDialog() Then
                    Throw New Exception("Upgrade failed on timestamp conversion.")
                End If
            End Using
            ' Restores the timeout under the same condition that raised it, so a configured
            ' timeout is never replaced by the saved one.
            If Me.InitializedConfigTimeout = 0 Then
                m_Target.CommandTimeoutSeconds = prevTimeout
            End If
            ' The helper procedure and function are dropped once the conversion dialog returns OK.
            ' The block above creates them again on any later run where Converted132 still reads
            ' 0.
            m_Target.Execute_Sql("drop procedure dbo.uspConvert132")
            m_Target.Execute_Sql("drop function dbo.fnConvertReportValue")
        End If
        ' new view used in Date Time lookup
        If Not do_Table(Nothing, New vwJobTimes(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwJobTimes.")
        End If

        ' Updated scheduler proc
        If Not do_Table(Nothing, New uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetScheduler.")
        End If
        ' Indexes on timestamp table
        If Not m_Target.Index_Exists("tblTimeStamps", "IX_tblTimeStamps_EmployeeId") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_EmployeeId ON dbo.tblTimeStamps (EmployeeId ASC) ON [PRIMARY];")
        End If
        If Not m_Target.Index_Exists("tblTimeStamps", "IX_tblTimeStamps_CustomerId") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_CustomerId ON dbo.tblTimeStamps (CustomerId ASC) ON [PRIMARY];")
        End If
        If Not m_Target.Index_Exists("tblTimeStamps", "IX_tblTimeStamps_CustomDateId") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_CustomDateId ON dbo.tblTimeStamps (CustomDateId ASC) ON [PRIMARY];")
        End If
        If Not m_Target.Index_Exists("tblTimeStamps", "IX_tblTimeStamps_HistoryId") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_HistoryId ON dbo.tblTimeStamps (HistoryId ASC) ON [PRIMARY];")
        End If
        If Not m_Target.Index_Exists("tblTimeStamps", "IX_tblTimeStamps_StartTime") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_StartTime ON dbo.tblTimeStamps (StartTime ASC) ON [PRIMARY];")
        End If
        If Not m_Target.Index_Exists("tblTimeStamps", "IX_tblTimeStamps_EndTime") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblTimeStamps_EndTime ON dbo.tblTimeStamps (EndTime ASC) ON [PRIMARY];")
        End If
        ' Timestamp check moved to back end
        If Not do_Table(Nothing, New trgTimestamps_InsertUpdate(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgTimestamps_InsertUpdate.")
        End If

        ' blnNewEventIndex records whether this run created the RecordCreated index. This ties the
        ' purge below to that one run: once the index exists, later runs skip the delete.
        Dim blnNewEventIndex As Boolean = False
        If Not m_Target.Index_Exists("tblEventLog", "IX_tblEventLog_RecordCreated") Then
            Dim sql As String = "CREATE NONCLUSTERED INDEX IX_tblEventLog_RecordCreated ON dbo.tblEventLog (RecordCreated ASC) ON [PRIMARY];"
            m_Target.Execute_Sql(sql)
            blnNewEventIndex = True
        End If
        ' Remove old events
        If blnNewEventIndex Then
            ' datediff(day, ...) counts the day boundaries crossed. A row created 31 calendar days
            ' ago gives 31 and is deleted; one created 30 days ago, at any hour, gives 30 and is
            ' kept.
            Dim sql As String = "delete dbo.tblEventLog where datediff(day, RecordCreated, getdate()) > 30;"
            m_Target.Execute_Sql(sql)
        End If

        ' Stored Proc to delay job if needed
        If Not do_Table(Nothing, New uspAppendHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspAppendHistory.")
        End If

        ' Updated clean up proc (lots of stuff)
        If Not do_Table(Nothing, New usptmpWORpt(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on usptmpWORpt.")
        End If

        ' New function to strip time from DateTime
        If Not do_Table(Nothing, New fnDateOnly(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnDateOnly.")
        End If

    End Sub

    ''' <summary>
    ''' Re-creates uspGetScheduler, adds the scheduler timeout column, then runs two flag-gated data
    ''' steps: the Patch135 procedure, and the index rebuild through the progress dialog. It ends by
    ''' adding a scheduler index on tblHistory.
    ''' </summary>
    Public Sub do_Update_1_0_135()
        ' fixed bug in update
        If Not do_Table(Nothing, New uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetScheduler.")
        End If

        ' Add configurable sql command timeout
        If Not m_Target.Field_Exists("tblSetupScheduler", "SqlCmdTimeoutSec") Then
            m_Target.Execute_Sql("alter table dbo.tblSetupScheduler add SqlCmdTimeoutSec smallint NOT NULL CONSTRAINT DF_tblSetupScheduler_SqlCmdTimeoutSec DEFAULT ((60));")
        End If

        ' patch to mark for update against history records
        If Not m_Target.Field_Exists("USysInfo", "Patch135") Then
            Dim sql As String = "alter table dbo.USysInfo add Patch135 bit not null CONSTRAINT DF_USysInfo_Patch135 DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If
        ' run the patch
        If 0 = m_Target.Execute_Scalar_Integer("select top 1 Patch135 from dbo.USysInfo") Then
            ' proc to do the patch
            If Not do_Table(Nothing, New uspPatch135(Nothing, m_Target), Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspPatch135.")
            End If
            ' The patch procedure is created, executed once and dropped within the same call, so
            ' it does not remain in the database.
            m_Target.Execute_Sql("EXEC dbo.uspPatch135")
            m_Target.Execute_Sql("drop procedure dbo.uspPatch135")
        End If

        ' add new columns
        If Not m_Target.Field_Exists("USysInfo", "IndexesRebuilt") Then
            Dim sql As String = "alter table dbo.USysInfo add IndexesRebuilt bit not null constraint DF_USysInfo_IndexesRebuilt default ((0));"
            m_Target.Execute_Sql(sql)
        End If
        ' stored proc to rebuild the indexes with tblJobCustomDates.CustomDate rounded to nearest second
        If Not do_Table(Nothing, New uspRebuildIndexes(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRebuildIndexes.")
        End If
        If 0 = m_Target.Execute_Scalar_Integer("select top 1 IndexesRebuilt from dbo.USysInfo") Then
            ' Run the rounding / rebuild index update
            Dim prevTimeout As Integer = m_Target.CommandTimeoutSeconds
            If Me.InitializedConfigTimeout = 0 Then
                m_Target.CommandTimeoutSeconds = 30 * 60
            End If
            Using frm As New frmProgress()
                frm.Text = "Smart Service Rebuild Indexes In Progress"
                frm.lblElapsed.Text = "Rebuilding indexes, time elapsed: "
                frm.DesiredOperation = frmProgress.Operations.ExecuteSql
                frm.mTarget = m_Target
                frm.SqlToExecute = "EXEC dbo.uspRebuildIndexes"
                If System.Windows.Forms.DialogResult.OK <> frm.ShowDialog() Then
                    Throw New Exception("Upgrade failed on rebuilding indexes.")
                End If
            End Using
            If Me.InitializedConfigTimeout = 0 Then
                m_Target.CommandTimeoutSeconds = prevTimeout
            End If
        End If

        ' new index to improve scheduler performance
        If Not m_Target.Index_Exists("tblHistory", "IX_tblHistory_SchedulerHistory") Then
            ' The index is keyed on ScheduledStart and carries HistoryId, CustomerId and
            ' ScheduledEnd as included columns. A query that filters on ScheduledStart and reads
            ' only those columns can then be answered from the index alone.
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblHistory_SchedulerHistory ON dbo.tblHistory (ScheduledStart) INCLUDE ([HistoryId],[CustomerId],[ScheduledEnd]) ON [PRIMARY];")
        End If

    End Sub

    ''' <summary>
    ''' Creates fnRoundToNearest before usptmpWORpt and the report views that are rebuilt after it.
    ''' It then runs a one-time backfill of completion date and user, gated by Patch136.
    ''' </summary>
    Public Sub do_Update_1_0_136()
        ' reports changes (wo/pw totals, removed totals from user scoping)
        ' used in tmpWORpt views
        If Not do_Table(Nothing, New fnRoundToNearest(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnRoundToNearest.")
        End If
        ' updated report support tables
        If Not do_Table(Nothing, New usptmpWORpt(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on usptmpWORpt.")
        End If
        If Not do_Table(Nothing, New uspRescheduleRecurringService(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If
        If Not do_Table(Nothing, New vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistory.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAssigns(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryItems(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryItems.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAdditionalTime.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryCommission(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryCommission.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAssetUsage(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssetUsage.")
        End If
        If Not do_Table(Nothing, New vwJobTotals136(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwJobTotals.")
        End If
        If Not do_Table(Nothing, New vwReportJobs(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobs.")
        End If
        If Not do_Table(Nothing, New vwiFleet_WorkForceDetail(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
        End If

        ' patch to mark for update against history records
        If Not m_Target.Field_Exists("USysInfo", "Patch136") Then
            Dim sql As String = "alter table dbo.USysInfo add Patch136 bit not null CONSTRAINT DF_USysInfo_Patch136 DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If
        ' run the patch
        If 0 = m_Target.Execute_Scalar_Integer("select top 1 Patch136 from dbo.USysInfo") Then
            ' proc to do the patch
            Dim sbRun136Patch As New System.Text.StringBuilder
            sbRun136Patch.AppendLine(";disable trigger all on dbo.tblCustomer;")
            ' Adds TmJobEnd's time of day to the scheduled date. datediff(day, 0, TmJobEnd) is the
            ' whole-day count since the base date, and subtracting it leaves only the time part.
            ' For example, a SchedDate at midnight plus a TmJobEnd at 17:30 gives a CompletedDate
            ' at 17:30 on the scheduled day. Only RecordType 2, CJobStatus 1 rows with a
            ' SchedDate, a TmJobEnd and no CompletedDate are changed.
            sbRun136Patch.AppendLine("update dbo.tblCustomer set CompletedDate = SchedDate + (TmJobEnd - datediff(day, 0, TmJobEnd)), CompletedBy = SchedUserId")
            sbRun136Patch.AppendLine("where RecordType = 2 and CJobStatus = 1 and SchedDate is not null and CompletedDate is null and TmJobEnd is not null")
            sbRun136Patch.AppendLine(";enable trigger all on dbo.tblCustomer;")
            sbRun136Patch.AppendLine(";disable trigger all on dbo.tblJobCustomDates;")
            ' Applies the same time-of-day calculation to each custom date, joined to its customer
            ' for the RecordType and CJobStatus filters. Only null CompletedDate values are
            ' filled, so existing ones stay.
            sbRun136Patch.AppendLine("update cd set CompletedDate = cd.CustomDate + (cd.TmJobEnd - datediff(day, 0, cd.TmJobEnd)), CompletedBy = cd.CustomUserId")
            sbRun136Patch.AppendLine("from dbo.tblCustomer c join dbo.tblJobCustomDates cd on c.CustomerId = cd.CustomerId")
            sbRun136Patch.AppendLine("where c.RecordType = 2 and c.CJobStatus = 1 and cd.CompletedDate is null and cd.TmJobEnd is not null")
            sbRun136Patch.AppendLine(";enable trigger all on dbo.tblJobCustomDates;")
            sbRun136Patch.AppendLine("update dbo.USysInfo set Patch136 = 1")
            m_Target.Execute_Sql(sbRun136Patch.ToString())
        End If

    End Sub

    ''' <summary>
    ''' Re-creates a set of views and procedures in order. The first do_Table that returns False
    ''' throws, and the objects after it keep their previous definitions.
    ''' </summary>
    Public Sub do_Update_1_0_137()
        ' fix 5841
        If Not do_Table(Nothing, New vwLastServiceDate(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwLastServiceDate.")
        End If
        ' fix 5837
        If Not do_Table(Nothing, New vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistory.")
        End If
        If Not do_Table(Nothing, New vwReportHistoryAssigns(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If
        ' fix 5845
        If Not do_Table(Nothing, New uspCopyHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspCopyHistory.")
        End If
        If Not do_Table(Nothing, New uspCopyEquipment(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspCopyEquipment.")
        End If
        If Not do_Table(Nothing, New uspCustomerFromProspect(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspCustomerFromProspect.")
        End If
        If Not do_Table(Nothing, New uspLocationFromProspectLocation(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")
        End If
        If Not do_Table(Nothing, New uspGetTimeSheets(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetTimeSheets.")
        End If
        If Not do_Table(Nothing, New vwReportAssetUsage(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportAssetUsage.")
        End If
    End Sub

    ' 5858 database part of policy change to support bigger part names,
    ' convert user defined char fields to a consistent 50 -> 100, which is a breaking change.
    ' Handling policy is to disable the change on existing customer databases, to avoid
    ' breaking the customer's due diligence tracking (assuming they have any).
    ' When they call, we grant them a temporary patch bypass, and inform them of the
    ' change and that it cannot be undone.
    ' New customers won't care, but won't be impacted negatively.
    Private Sub Update140FieldSizes()
        ' Patch 140 bypasses user defined field changes for existing databases.
        If Not m_Target.Field_Exists("USysInfo", "Patch140") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add Patch140 bit not null CONSTRAINT DF_USysInfo_Patch140 DEFAULT ((0));")
        End If
        ' A Patch140 of 0 runs the resizing once, and the block ends by setting the flag to 1. Any
        ' nonzero value skips all of the column changes.
        If 0 = m_Target.Execute_Scalar_Integer("select top 1 Patch140 from dbo.USysInfo") Then
            ' vwSearchEquipment is dropped before any column is altered and rebuilt through
            ' do_Table only after both tables are resized, so it is created against the new column
            ' definitions.
            If m_Target.View_Exists("vwSearchEquipment") Then
                m_Target.Execute_Sql("drop view dbo.vwSearchEquipment")
            End If
            ' Target widths: names 100, salutation 16, address, city, state and country 255,
            ' postal codes and phone numbers 30.
            m_Target.AlterNVarCharSize("tblCustomer", "CCompanyName", 100, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSalutation", 16, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CFirstName", 100, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CLastName", 100, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CBAddr1", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CBAddr2", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CBAddr3", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CBAddr4", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CBCity", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CBState", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CBPostalCode", 30, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CBCountry", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSAddr1", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSAddr2", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSAddr3", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSAddr4", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSCity", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSState", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSPostalCode", 30, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CSCountry", 255, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CPhone", 30, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CAltPhone", 30, True)
            m_Target.AlterNVarCharSize("tblCustomer", "CFax", 30, True)
            ' Update the UDF in HISTORY...
            m_Target.AlterNVarCharSize("tblHistory", "CCompanyName", 100, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSalutation", 16, True)
            m_Target.AlterNVarCharSize("tblHistory", "CFirstName", 100, True)
            m_Target.AlterNVarCharSize("tblHistory", "CLastName", 100, True)
            m_Target.AlterNVarCharSize("tblHistory", "CBAddr1", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CBAddr2", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CBAddr3", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CBAddr4", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CBCity", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CBState", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CBPostalCode", 30, True)
            m_Target.AlterNVarCharSize("tblHistory", "CBCountry", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSAddr1", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSAddr2", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSAddr3", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSAddr4", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSCity", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSState", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSPostalCode", 30, True)
            m_Target.AlterNVarCharSize("tblHistory", "CSCountry", 255, True)
            m_Target.AlterNVarCharSize("tblHistory", "CPhone", 30, True)
            m_Target.AlterNVarCharSize("tblHistory", "CAltPhone", 30, True)
            m_Target.AlterNVarCharSize("tblHistory", "CFax", 30, True)
            If Not do_Table(Nothing, New vwSearchEquipment(Nothing, m_Target), Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwSearchEquipment.")
            End If
            ' The flag is set only after the view has been rebuilt. If any earlier step throws,
            ' Patch140 stays 0 and the whole block runs again next time.
            m_Target.Execute_Sql("update dbo.USysInfo set Patch140 = 1")
        End If
    End Sub

    ''' <summary>
    ''' Creates the batch invoice procedure, adds the ToolSendInactive flag to customers, and
    ''' creates fnCustomerIdLevel. A failed do_Table stops the remaining steps.
    ''' </summary>
    Public Sub do_Update_1_0_138()
        ' New Proc, filter for tools ready for re-invoice
        If Not do_Table(Nothing, New uspGetBatchInvoices(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetBatchInvoices.")
        End If

        ' New field in customer record
        If Not m_Target.Field_Exists("tblCustomer", "ToolSendInactive") Then
            ' The NOT NULL column with default 0 fills every existing customer row with 0.
            m_Target.Execute_Sql("alter table dbo.tblCustomer add ToolSendInactive bit NOT NULL CONSTRAINT DF_tblCustomer_ToolSendInactive DEFAULT ((0));")
        End If

        ' New function for customer-level supporting clickable customer links
        If Not do_Table(Nothing, New fnCustomerIdLevel(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnCustomerIdLevel.")
        End If

    End Sub

    Public Sub do_Update_1_0_139()

    End Sub

    Private Sub DropTempViews()
        ' The CASE returns 1 (drop the views) when TmpViewsDropped is null or not later than a
        ' fixed cutoff date, and 0 once the column holds a later timestamp. The batch ends by
        ' writing getdate(), so the check returns 0 after a run. The TmpViewsDropped column must
        ' exist before this query runs.
        If 1 = m_Target.Execute_Scalar_Integer("select top 1 case when IsNull(TmpViewsDropped, '2018-01-01') > '2018-01-01' then 0 else 1 end from dbo.USysInfo") Then
            Dim sbDropTempViews As New System.Text.StringBuilder
            sbDropTempViews.AppendLine("declare @id uniqueidentifier, @script nvarchar(4000), @vname nvarchar(400)")
            ' Every view name is copied into a table variable under a newid() key so the loop can
            ' take one row at a time. Each pass deletes the row it read, so the loop ends after
            ' one pass per view.
            sbDropTempViews.AppendLine("declare @t table(id uniqueidentifier, vname nvarchar(4000))")
            sbDropTempViews.AppendLine("insert @t(id, vname) select newid(), [name] from sys.views")
            sbDropTempViews.AppendLine("while exists(select * from @t)")
            sbDropTempViews.AppendLine("begin")
            sbDropTempViews.AppendLine("    select top 1 @id = id, @vname = vname, @script = N'drop view dbo.' + vname from @t")
            ' Only views whose names begin with tmpWORpt are dropped. The statement runs through
            ' sp_executesql because the view name is known only at run time.
            sbDropTempViews.AppendLine("    if @vname like N'tmpWORpt%' exec sp_executesql @script;")
            sbDropTempViews.AppendLine("    delete @t where id = @id")
            sbDropTempViews.AppendLine("end")
            sbDropTempViews.AppendLine("update dbo.USysInfo set TmpViewsDropped = getdate();")
            m_Target.Execute_Sql(sbDropTempViews.ToString())
        End If
    End Sub
    ''' <summary>
    ''' Adds the TmpViewsDropped column, drops the tmpWORpt views, and installs fnAccessGuidStr and
    ''' usptmpWORpt. It then adds persisted computed link columns to tblCustomer and tblEquipment
    ''' and indexes them.
    ''' </summary>
    Private Sub AddCustomerAndEquipmentLinks()

        ' The column is added before DropTempViews is called, because that method's gating query
        ' reads it.
        If Not m_Target.Field_Exists("USysInfo", "TmpViewsDropped") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add TmpViewsDropped datetime null;")
        End If
        DropTempViews()

        ' new function to support links
        If Not do_Table(Nothing, New fnAccessGuidStr(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnAccessGuidStr.")
        End If
        ' re-create tmpWORpt sources
        If Not do_Table(Nothing, New usptmpWORpt(Nothing, m_Target), Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on usptmpWORpt.")
        End If

        ' new link fields
        If Not m_Target.Field_Exists("tblCustomer", "ParentLink") Then
            ' PERSISTED stores the computed string in each row, so it is computed when a row is
            ' written rather than each time it is read.
            m_Target.Execute_Sql("alter table dbo.tblCustomer add ParentLink AS (dbo.fnAccessGuidStr(ParentId)) PERSISTED;")
        End If
        If Not m_Target.Field_Exists("tblCustomer", "CustomerLink") Then
            m_Target.Execute_Sql("alter table dbo.tblCustomer add CustomerLink AS (dbo.fnAccessGuidStr(CustomerId)) PERSISTED;")
        End If
        If Not m_Target.Field_Exists("tblEquipment", "CustomerLink") Then
            m_Target.Execute_Sql("alter table dbo.tblEquipment add CustomerLink AS (dbo.fnAccessGuidStr(CustomerId)) PERSISTED;")
        End If
        If Not m_Target.Field_Exists("tblEquipment", "EquipmentLink") Then
            m_Target.Execute_Sql("alter table dbo.tblEquipment add EquipmentLink AS (dbo.fnAccessGuidStr(Id)) PERSISTED;")
        End If

        ' new indexes
        If Not m_Target.Index_Exists("tblCustomer", "IX_tblCustomer_CustomerLink") Then
            ' CustomerLink on customers and EquipmentLink get unique indexes, so two rows
            ' producing the same fnAccessGuidStr string would make index creation fail. ParentLink
            ' and the equipment's CustomerLink are non-unique because many rows can share one
            ' parent or customer.
            m_Target.Execute_Sql("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblCustomer_CustomerLink] ON [dbo].[tblCustomer] ([CustomerLink] ASC) ON [PRIMARY];")
        End If
        If Not m_Target.Index_Exists("tblCustomer", "IX_tblCustomer_ParentLink") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX [IX_tblCustomer_ParentLink] ON [dbo].[tblCustomer] ([ParentLink] ASC) ON [PRIMARY];")
        End If
        If Not m_Target.Index_Exists("tblEquipment", "IX_tblEquipment_EquipmentLink") Then
            m_Target.Execute_Sql("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblEquipment_EquipmentLink] ON [dbo].[tblEquipment] ([EquipmentLink] ASC) ON [PRIMARY];")
        End If
        If Not m_Target.Index_Exists("tblEquipment", "IX_tblEquipment_CustomerLink") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX [IX_tblEquipment_CustomerLink] ON [dbo].[tblEquipment] ([CustomerLink] ASC) ON [PRIMARY];")
        End If
    End Sub

End Class
