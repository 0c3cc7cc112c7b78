' Brings the target database schema forward one version per method, from 1.0.78 through 1.0.88, as
' part of the partial Conversion class that implements IConversion. Every method works through the
' shared m_Target helper. Tables, views and columns are usually checked first with Table_Exists,
' View_Exists or Field_Exists and added only when absent, so a rerun skips them. Stored
' procedures, functions, triggers and some views go to do_Table with no check. A False result from
' do_Table becomes an exception naming the object; it stops the method, and the steps already run
' stay applied.
Option Strict Off
Option Explicit On

Imports SSSettings.Helper
Imports System.Data.SqlClient
Imports MiroRia.DB_Helper
Imports ObraVan.Helper
Imports MiroRia.SS_Table
Imports ObraVan.BetterBinder
Imports System.Data
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' Sets up contract line items and service-agreement settings. It creates tblContractItem and
    ''' seeds it from existing contracts, adds six tblSetup2 columns, and submits the related
    ''' procedures, function, views and the email contract type table.
    ''' </summary>
    Sub do_Update_1_0_78()

        ' The wrapper is built before the existence check but is only used inside it, for creation
        ' and for its indexes and keys.
        Dim t As SS_Table.tblContractItem
        t = New SS_Table.tblContractItem(Nothing, m_Target)

        ' The create-and-seed block runs only when the table is missing, so running this update
        ' again cannot insert a second copy of the seeded rows.
        If m_Target.Table_Exists("tblContractItem") = False Then
            If Not do_Table(Nothing, t, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblContractItem.")
            End If
            ' Indexes and keys are added only after do_Table has reported success, because they
            ' need the table to exist first.
            t.Create_Indexes_And_Keys()

            Dim sSql As String

            ' Creates one item row per contract whose CustomerId matches a tblCustomer row; the
            ' INNER JOIN drops contracts with no such customer. The LEFT JOIN to tblItemList
            ' leaves JItemDesc null when QBLineItem matches no FullName. For example, a contract
            ' with ContractAmount 250 becomes quantity 1, rate 250 and amount 250, with sort order
            ' 1. Class and sales tax code come from the customer, and the print and one-time flags
            ' are fixed at -1 and 0.
            sSql = "INSERT INTO tblContractItem " & _
                "( ContractId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemClass, JItemSalesTaxCode, JItemSortOrder, JItemPrintOnWO, JItemOneTime ) " & _
                "SELECT c.Id, c.QBLineItem, i.[Desc], 1, c.ContractAmount, c.ContractAmount, cx.CClass, cx.CSalesTaxCodeRef, 1, -1, 0 " & _
                "FROM (tblContract AS c LEFT JOIN tblItemList AS i ON c.QBLineItem = i.FullName) INNER JOIN tblCustomer AS cx ON c.CustomerId = cx.CustomerId"

            ' The seed runs after indexes and keys exist, so any constraint they add also applies
            ' to the copied rows.
            m_Target.Execute_Sql(sSql)

        End If

        ' Submitted on every run with no existence check, unlike the table and the views guarded
        ' below.
        Dim uspUpdateJobItemOrder As ITable
        uspUpdateJobItemOrder = New SS_Table.uspUpdateJobItemOrder(Nothing, m_Target)

        If Not do_Table(Nothing, uspUpdateJobItemOrder, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspUpdateJobItemOrder.")
        End If


        ' Each view below is submitted only when View_Exists reports it missing, so an existing
        ' view of that name is left as it is.
        If m_Target.View_Exists("vwContractTotals") = False Then
            Dim vwContractTotals As SS_Table.vwContractTotals
            vwContractTotals = New SS_Table.vwContractTotals(Nothing, m_Target)

            If Not do_Table(Nothing, vwContractTotals, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwContractTotals.")
            End If
        End If

        If m_Target.View_Exists("vwContractTotalsOnly") = False Then
            Dim xview2 As SS_Table.vwContractTotalsOnly
            xview2 = New SS_Table.vwContractTotalsOnly(Nothing, m_Target)

            If Not do_Table(Nothing, xview2, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwContractTotalsOnly.")
            End If
        End If

        ' Each tblSetup2 column is added only when Field_Exists reports it missing, which keeps
        ' the ALTER statements from failing when the update is run again.
        If m_Target.Field_Exists("tblSetup2", "ServiceAgreementType") = False Then
            Dim sSql As String
            ' Because the new column is NOT NULL with a named default, SQL Server fills the rows
            ' already in tblSetup2 with 4.
            sSql = "alter table dbo.tblSetup2 add ServiceAgreementType [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementType] DEFAULT ((4));"
            m_Target.Execute_Sql(sSql)
        End If

        ' The note columns are nullable with no default, so existing rows get NULL.
        If m_Target.Field_Exists("tblSetup2", "ServiceAgreementNote1") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblSetup2 add ServiceAgreementNote1 [nvarchar](max) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If m_Target.Field_Exists("tblSetup2", "ServiceAgreementNote2") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblSetup2 add ServiceAgreementNote2 [nvarchar](max) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' The Jobs and Equipment flags follow the same NOT NULL pattern, with existing rows set to
        ' 0 by their named defaults.
        If m_Target.Field_Exists("tblSetup2", "ServiceAgreementJobs") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblSetup2 add ServiceAgreementJobs [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementJobs] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If m_Target.Field_Exists("tblSetup2", "ServiceAgreementEquipment") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblSetup2 add ServiceAgreementEquipment [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ServiceAgreementEquipment] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        ' Nullable datetime with no default, so existing rows start with NULL here.
        If m_Target.Field_Exists("tblSetup2", "ServiceAgreementExpirationLastChecked") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblSetup2 add ServiceAgreementExpirationLastChecked [datetime] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        Dim uspContractExpirationCheck As ITable
        uspContractExpirationCheck = New SS_Table.uspContractExpirationCheck(Nothing, m_Target)

        If Not do_Table(Nothing, uspContractExpirationCheck, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspContractExpirationCheck.")
        End If

        ' This procedure is submitted again, unchecked, in the 1.0.83 and 1.0.85 updates. A run
        ' through several versions hands it to do_Table several times, and the latest update's
        ' call runs last.
        Dim uspiFleetJobsToRemove As ITable
        uspiFleetJobsToRemove = New SS_Table.uspiFleetJobsToRemove(Nothing, m_Target)

        If Not do_Table(Nothing, uspiFleetJobsToRemove, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsToRemove.")
        End If

        If m_Target.View_Exists("vwSearchAll") = False Then
            Dim vwSearchAll As SS_Table.vwSearchAll
            vwSearchAll = New SS_Table.vwSearchAll(Nothing, m_Target)

            If Not do_Table(Nothing, vwSearchAll, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwSearchAll.")
            End If
        End If

        ' The function is submitted unconditionally, like the procedures.
        Dim fnJobStatusToString As SS_Table.fnJobStatusToString
        fnJobStatusToString = New SS_Table.fnJobStatusToString(Nothing, m_Target)

        If Not do_Table(Nothing, fnJobStatusToString, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnJobStatusToString.")
        End If

        If m_Target.View_Exists("vwMarketingData") = False Then
            Dim vwMarketingData As SS_Table.vwMarketingData
            vwMarketingData = New SS_Table.vwMarketingData(Nothing, m_Target)

            If Not do_Table(Nothing, vwMarketingData, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwMarketingData.")
            End If
        End If

        If m_Target.View_Exists("vwReportScheduleAdditionalDates") = False Then
            Dim vwReportScheduleAdditionalDates As SS_Table.vwReportScheduleAdditionalDates
            vwReportScheduleAdditionalDates = New SS_Table.vwReportScheduleAdditionalDates(Nothing, m_Target)

            If Not do_Table(Nothing, vwReportScheduleAdditionalDates, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
            End If
        End If

        If m_Target.View_Exists("vwReportScheduleAdditionalEmployees") = False Then
            Dim vwReportScheduleAdditionalEmployees As SS_Table.vwReportScheduleAdditionalEmployees
            vwReportScheduleAdditionalEmployees = New SS_Table.vwReportScheduleAdditionalEmployees(Nothing, m_Target)

            If Not do_Table(Nothing, vwReportScheduleAdditionalEmployees, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
            End If
        End If

        If m_Target.View_Exists("vwReportHistoryAssigns") = False Then
            Dim vwReportHistoryAssigns As SS_Table.vwReportHistoryAssigns
            vwReportHistoryAssigns = New SS_Table.vwReportHistoryAssigns(Nothing, m_Target)

            If Not do_Table(Nothing, vwReportHistoryAssigns, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
            End If
        End If

        ' The wrapper is created outside the check so it is in scope when indexes and keys are
        ' added inside it.
        Dim tblSetupEmailContractType As SS_Table.tblSetupEmailContractType
        tblSetupEmailContractType = New SS_Table.tblSetupEmailContractType(Nothing, m_Target)

        If m_Target.Table_Exists("tblSetupEmailContractType") = False Then
            If Not do_Table(Nothing, tblSetupEmailContractType, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblSetupEmailContractType.")
            End If
            ' Runs only after a successful create, so indexes and keys are never added to a table
            ' this update did not create.
            tblSetupEmailContractType.Create_Indexes_And_Keys()
        End If

    End Sub

    ''' <summary>
    ''' Adds the two status log tables when absent, submits the status log insert/update procedure,
    ''' and adds one tblSetup2 column and one tblContract column.
    ''' </summary>
    Sub do_Update_1_0_79()

        Dim raldaVia_StatusLog As ITable
        raldaVia_StatusLog = New SS_Table.raldaVia_StatusLog(Nothing, m_Target)

        ' Unlike the table creations in 1.0.78, neither status log table gets a
        ' Create_Indexes_And_Keys call after do_Table.
        If m_Target.Table_Exists("raldaVia_StatusLog") = False Then
            If Not do_Table(Nothing, raldaVia_StatusLog, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on raldaVia_StatusLog.")
            End If
        End If

        Dim raldaVia_StatusLogHandsets As ITable
        raldaVia_StatusLogHandsets = New SS_Table.raldaVia_StatusLogHandsets(Nothing, m_Target)

        If m_Target.Table_Exists("raldaVia_StatusLogHandsets") = False Then
            If Not do_Table(Nothing, raldaVia_StatusLogHandsets, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on raldaVia_StatusLogHandsets.")
            End If
        End If

        Dim uspiFleetStatusLogInsertUpdate As ITable
        uspiFleetStatusLogInsertUpdate = New SS_Table.uspiFleetStatusLogInsertUpdate(Nothing, m_Target)

        If Not do_Table(Nothing, uspiFleetStatusLogInsertUpdate, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetStatusLogInsertUpdate.")
        End If

        ' Existing tblSetup2 rows receive 0 through the named default.
        If m_Target.Field_Exists("tblSetup2", "ClearJobInstructionsAfterPosting") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblSetup2 add ClearJobInstructionsAfterPosting [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ClearJobInstructionsAfterPosting] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        ' Nullable nvarchar(50), so existing contracts get NULL.
        If m_Target.Field_Exists("tblContract", "ContractPO") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblContract add ContractPO [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

    End Sub

    ''' <summary>
    ''' Adds a notes column to tblLeads and submits four procedures without existence checks.
    ''' </summary>
    Sub do_Update_1_0_80()

        ' nvarchar(max) and nullable, so existing leads get NULL and no text length limit applies.
        If m_Target.Field_Exists("tblLeads", "Notes") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblLeads add Notes [nvarchar](max) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' Submitted again in 1.0.85 with no check, so a run covering both versions calls do_Table
        ' on it twice.
        Dim uspiFleetJobsNew As ITable
        uspiFleetJobsNew = New SS_Table.uspiFleetJobsNew(Nothing, m_Target)

        If Not do_Table(Nothing, uspiFleetJobsNew, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        ' Also submitted in 1.0.85 and 1.0.87, each time without a check.
        Dim uspGetFleetQueue As ITable
        uspGetFleetQueue = New SS_Table.uspGetFleetQueue(Nothing, m_Target)

        If Not do_Table(Nothing, uspGetFleetQueue, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetFleetQueue.")
        End If

        Dim uspUpdateWorkForce As ITable
        uspUpdateWorkForce = New SS_Table.uspUpdateWorkForce(Nothing, m_Target)

        If Not do_Table(Nothing, uspUpdateWorkForce, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspUpdateWorkForce.")
        End If

        Dim usptblBulkUpdateItemList As ITable
        usptblBulkUpdateItemList = New SS_Table.usptblBulkUpdateItemList(Nothing, m_Target)

        If Not do_Table(Nothing, usptblBulkUpdateItemList, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on usptblBulkUpdateItemList.")
        End If

    End Sub

    ''' <summary>
    ''' Submits the workforce detail view and adds a tblCustomer flag column.
    ''' </summary>
    Sub do_Update_1_0_81()

        ' Unlike the views in 1.0.78, this view goes to do_Table with no View_Exists check, and
        ' 1.0.86 submits it again.
        Dim vwiFleet_WorkForceDetail As ITable
        vwiFleet_WorkForceDetail = New SS_Table.vwiFleet_WorkForceDetail(Nothing, m_Target)

        If Not do_Table(Nothing, vwiFleet_WorkForceDetail, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
        End If

        ' Existing customers receive 0 through the named default.
        If m_Target.Field_Exists("tblCustomer", "ItemsUnlocked") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblCustomer add ItemsUnlocked [smallint] NOT NULL CONSTRAINT [DF_tblCustomer_ItemsUnlocked] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If


    End Sub

    ''' <summary>
    ''' Submits a single procedure with no existence check.
    ''' </summary>
    Sub do_Update_1_0_82()

        Dim uspiFleetTouchJobItems As ITable
        uspiFleetTouchJobItems = New SS_Table.uspiFleetTouchJobItems(Nothing, m_Target)

        If Not do_Table(Nothing, uspiFleetTouchJobItems, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetTouchJobItems.")
        End If

    End Sub

    ''' <summary>
    ''' Adds the db_serviceagreementkey column to USysInfo and, only in the run that adds it, fills
    ''' it from the tblSetup2 ServiceAgreement value. It then resubmits the jobs-to-remove
    ''' procedure.
    ''' </summary>
    Sub do_Update_1_0_83()

        ' The key is only written inside this block, so a later run finds the column and leaves
        ' its value alone.
        If m_Target.Field_Exists("USysInfo", "db_serviceagreementkey") = False Then
            Dim sSql As String
            sSql = "alter table dbo.USysInfo add db_serviceagreementkey [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSql)

            ' TOP 1 has no ORDER BY, so if tblSetup2 holds several rows, the row read is whichever
            ' one SQL Server returns first.
            sSql = "select top 1 ServiceAgreement from tblSetup2;"
            ' If tblSetup2 has no rows, Rows(0) raises an exception here, and the update stops
            ' after the column has already been added.
            Dim dt As DataTable = m_Target.Execute_DataTable(sSql)
            Dim dVal As Double
            ' The value goes through ToString and is then assigned to a Double. Option Strict Off
            ' allows this implicit string conversion, which raises an exception if the text is not
            ' numeric.
            dVal = dt.Rows(0).Item(0).ToString

            ' The key is written only when the stored value converts to exactly -1; any other
            ' number leaves the new column NULL.
            If dVal = -1 Then
                ' No WHERE clause, so every row in USysInfo gets the same key.
                m_Target.Execute_Sql("update USysInfo set db_serviceagreementkey = 'SERVICE_AGREEMENT_KEY_PLACEHOLDER'")
            End If
        End If

        Dim uspiFleetJobsToRemove As ITable
        uspiFleetJobsToRemove = New SS_Table.uspiFleetJobsToRemove(Nothing, m_Target)

        If Not do_Table(Nothing, uspiFleetJobsToRemove, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsToRemove.")
        End If

    End Sub

    ''' <summary>
    ''' Has an empty body, so this version step changes nothing in the target database.
    ''' </summary>
    Sub do_Update_1_0_84()
    End Sub

    ''' <summary>
    ''' Adds the scheduler colour and PJ email template tables when absent. It also adds the layout
    ''' version and posted-flag columns and the RALDAVIAEditNotes column to tblSetup, and submits
    ''' several procedures and three triggers without checks.
    ''' </summary>
    Sub do_Update_1_0_85()

        ' Created without a Create_Indexes_And_Keys call, unlike tblSetupEmailPJTemplate further
        ' down.
        If m_Target.Table_Exists("tblSetupSchedulerColor") = False Then
            Dim tblSetupSchedulerColor As SS_Table.tblSetupSchedulerColor
            tblSetupSchedulerColor = New SS_Table.tblSetupSchedulerColor(Nothing, m_Target)

            If Not do_Table(Nothing, tblSetupSchedulerColor, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblSetupSchedulerColor.")
            End If
        End If

        Dim uspCheckRequiredFields As ITable
        uspCheckRequiredFields = New SS_Table.uspCheckRequiredFields(Nothing, m_Target)

        If Not do_Table(Nothing, uspCheckRequiredFields, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspCheckRequiredFields.")
        End If

        ' The ALTER names the table without the dbo schema, so it resolves through the
        ' connection's default schema.
        If m_Target.Field_Exists("raldaVia_Settings", "LayoutDbVersion") = False Then
            Dim sSql As String
            sSql = "alter table raldaVia_Settings add LayoutDbVersion [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' Uses bit rather than smallint; existing queue rows get 0 from the named default.
        If m_Target.Field_Exists("raldaVia_Queue", "IsRecordPosted") = False Then
            Dim sSql As String
            sSql = "ALTER TABLE raldaVia_Queue ADD IsRecordPosted bit not null CONSTRAINT DF_raldaVia_Queue_IsRecordPosted DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        ' These three procedures were also submitted in earlier updates; running them here again
        ' means do_Table is called on each once more.
        Dim uspiFleetJobsNew As ITable
        uspiFleetJobsNew = New SS_Table.uspiFleetJobsNew(Nothing, m_Target)

        If Not do_Table(Nothing, uspiFleetJobsNew, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        Dim uspGetFleetQueue As ITable
        uspGetFleetQueue = New SS_Table.uspGetFleetQueue(Nothing, m_Target)

        If Not do_Table(Nothing, uspGetFleetQueue, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetFleetQueue.")
        End If

        Dim uspiFleetJobsToRemove As ITable
        uspiFleetJobsToRemove = New SS_Table.uspiFleetJobsToRemove(Nothing, m_Target)

        If Not do_Table(Nothing, uspiFleetJobsToRemove, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsToRemove.")
        End If

        ' The table is created and then indexed inside the same guard, in that order, as with
        ' tblContractItem.
        If m_Target.Table_Exists("tblSetupEmailPJTemplate") = False Then
            Dim tblSetupEmailPJTemplate As SS_Table.tblSetupEmailPJTemplate
            tblSetupEmailPJTemplate = New SS_Table.tblSetupEmailPJTemplate(Nothing, m_Target)

            If Not do_Table(Nothing, tblSetupEmailPJTemplate, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblSetupEmailPJTemplate.")
            End If
            tblSetupEmailPJTemplate.Create_Indexes_And_Keys()
        End If

        ' The three triggers are submitted in order with no existence check. A failure on one
        ' throws before the later ones and before the tblSetup column is added.
        Dim trgCustomerSchedule_Update As ITable
        trgCustomerSchedule_Update = New SS_Table.trgCustomerSchedule_Update(Nothing, m_Target)

        If Not do_Table(Nothing, trgCustomerSchedule_Update, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgCustomerSchedule_Update.")
        End If

        Dim trgJobCustomDates_Update As ITable
        trgJobCustomDates_Update = New SS_Table.trgJobCustomDates_Update(Nothing, m_Target)

        If Not do_Table(Nothing, trgJobCustomDates_Update, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgJobCustomDates_Update.")
        End If

        Dim trgJobCustomDates_Delete As ITable
        trgJobCustomDates_Delete = New SS_Table.trgJobCustomDates_Delete(Nothing, m_Target)

        If Not do_Table(Nothing, trgJobCustomDates_Delete, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgJobCustomDates_Delete.")
        End If

        ' Existing tblSetup rows receive 0 through the named default.
        If m_Target.Field_Exists("tblSetup", "RALDAVIAEditNotes") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblSetup add RALDAVIAEditNotes [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAEditNotes] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

    End Sub

    ''' <summary>
    ''' Submits two views, both without View_Exists checks.
    ''' </summary>
    Sub do_Update_1_0_86()

        Dim vwJobTotals As ITable
        vwJobTotals = New SS_Table.vwJobTotals(Nothing, m_Target)

        If Not do_Table(Nothing, vwJobTotals, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwJobTotals.")
        End If

        ' The same view was submitted in 1.0.81; this call runs it through do_Table again.
        Dim vwiFleet_WorkForceDetail As ITable
        vwiFleet_WorkForceDetail = New SS_Table.vwiFleet_WorkForceDetail(Nothing, m_Target)

        If Not do_Table(Nothing, vwiFleet_WorkForceDetail, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
        End If

    End Sub

    ''' <summary>
    ''' Resubmits the fleet queue procedure, creates and indexes the job reminder email table when
    ''' absent, and adds three smallint flag columns that all default to 0.
    ''' </summary>
    Sub do_Update_1_0_87()


        Dim uspGetFleetQueue As ITable
        uspGetFleetQueue = New SS_Table.uspGetFleetQueue(Nothing, m_Target)

        If Not do_Table(Nothing, uspGetFleetQueue, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetFleetQueue.")
        End If

        ' Table creation and the index call stay inside the guard, so indexes are added only in
        ' the run that creates the table.
        If m_Target.Table_Exists("tblSetupEmailJobReminder") = False Then
            Dim tblSetupEmailJobReminder As SS_Table.tblSetupEmailJobReminder
            tblSetupEmailJobReminder = New SS_Table.tblSetupEmailJobReminder(Nothing, m_Target)

            If Not do_Table(Nothing, tblSetupEmailJobReminder, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblSetupEmailJobReminder.")
            End If
            tblSetupEmailJobReminder.Create_Indexes_And_Keys()
        End If

        ' The same ReminderEmailed column is added to both tblCustomer and tblJobCustomDates, each
        ' with its own named default constraint.
        If m_Target.Field_Exists("tblCustomer", "ReminderEmailed") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblCustomer add ReminderEmailed [smallint] NOT NULL CONSTRAINT [DF_tblCustomer_ReminderEmailed] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If m_Target.Field_Exists("tblJobCustomDates", "ReminderEmailed") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblJobCustomDates add ReminderEmailed [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_ReminderEmailed] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        ' Existing tblSetup2 rows get 0 from the named default.
        If m_Target.Field_Exists("tblSetup2", "QBDisableServiceAddr") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblSetup2 add QBDisableServiceAddr [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_QBDisableServiceAddr] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

    End Sub

    ''' <summary>
    ''' Adds customer reference columns to purchase order and bill items, a manual-close flag to
    ''' purchase order items, and an inventory site reference to bill items. Each is guarded by
    ''' Field_Exists.
    ''' </summary>
    Sub do_Update_1_0_88()

        ' Both CustomerRef columns are nullable nvarchar(255), so existing item rows get NULL.
        If m_Target.Field_Exists("tblPurchaseOrderItem", "CustomerRef") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblPurchaseOrderItem add CustomerRef [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' The only NOT NULL column in this update; existing purchase order items get 0 from the
        ' named default.
        If m_Target.Field_Exists("tblPurchaseOrderItem", "IsManuallyClosed") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblPurchaseOrderItem add IsManuallyClosed [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_IsManuallyClosed] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If m_Target.Field_Exists("tblBillItem", "CustomerRef") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblBillItem add CustomerRef [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' Nullable nvarchar(50), shorter than the CustomerRef columns, so existing bill items get
        ' NULL.
        If m_Target.Field_Exists("tblBillItem", "InventorySiteRef") = False Then
            Dim sSql As String
            sSql = "alter table dbo.tblBillItem add InventorySiteRef [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

    End Sub

End Class
