' Applies four numbered schema upgrade steps to the database reached through m_Target, each a
' Public Sub of Conversion that can be called on its own. Each step mixes two kinds of work. Raw
' ALTER TABLE or DROP VIEW statements go through Execute_Sql, each guarded by a Field_Exists,
' Field_Size, View_Exists, Table_Exists or Function_Exists probe so a rerun does not add the same
' column twice. Object builders are constructed with a Nothing Database and m_Target, then handed
' to do_Table. A False result from do_Table raises an Exception naming the object, which ends the
' step; statements already run before it are not undone by this code. Order matters where a later
' statement depends on an earlier table or column.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports ObraVan
Imports EDBCode

Partial Public Class Conversion

    ''' <summary>
    ''' Rebuilds uspiFleetJobsNew, widens CName on tblCustomer and tblHistory, adds setup, image,
    ''' USysInfo and tblUser columns, then rebuilds trgQBTaxCodes, a long run of report views and
    ''' usptblBulkUpdateItemList. None of the builder calls is probed first, so every call of this
    ''' step runs all of them again.
    ''' </summary>
    Public Sub do_Update_1_0_111()

        'uspiFleetJobsNew
        'vwSearchEquipment

        Dim oTable As ITable
        Dim oDatabase As Database

        ' No Database instance is ever assigned in these methods, so each builder receives Nothing
        ' as its first argument; the reset before every builder keeps that pattern uniform.
        oDatabase = Nothing
        oTable = New uspiFleetJobsNew(oDatabase, m_Target)
        ' do_Table always gets Nothing for its first, third and fourth arguments here, with only
        ' the builder supplied. Its Boolean result is the only failure signal checked, and False
        ' becomes an Exception that stops the rest of the step.
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        End If


        'Resize CName in tblCustomer and add CName to vwSearchEquipment
        If m_Target.Field_Size("tblCustomer", "CName") < 510 Then
            'ALTER TBL
            If m_Target.View_Exists("vwSearchEquipment") Then
                ' The 510 threshold matches nvarchar(255) measured in bytes at two bytes per
                ' character. A column already that wide skips the whole block, so
                ' vwSearchEquipment is neither dropped nor rebuilt by this step in that case. The
                ' view is dropped only when present, before the column change.
                m_Target.Execute_Sql("drop view dbo.vwSearchEquipment")
            End If
            ' The column becomes nullable nvarchar(255). This runs between the drop above and the
            ' rebuild below, so the view is recreated against the widened column.
            m_Target.Execute_Sql("alter table dbo.tblCustomer alter column CName nvarchar(255) null")

            'ALTER VIEW
            oDatabase = Nothing
            ' This rebuild of vwSearchEquipment happens only inside the CName branch.
            oTable = New vwSearchEquipment(oDatabase, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwSearchEquipment.")
            End If

        End If


        ' tblHistory is probed separately from tblCustomer, so either table can be widened alone.
        ' No view is dropped or rebuilt around this change.
        If m_Target.Field_Size("tblHistory", "CName") < 510 Then
            'ALTER TBL
            m_Target.Execute_Sql("alter table dbo.tblHistory alter column CName nvarchar(255) null")
        End If


        If Not m_Target.Field_Exists("tblSetup", "RALDAVIAHideBillAddr") Then
            ' Adding a NOT NULL column with a DEFAULT makes SQL Server fill every existing row
            ' with 0, which is what lets the NOT NULL add succeed on a populated table. The named
            ' default constraint must be unique in the schema, which the Field_Exists guard keeps
            ' from being added twice.
            Dim sSQL As String = "alter table dbo.tblSetup add RALDAVIAHideBillAddr [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAHideBillAddr] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If


        '4. vwReportLocations
        oDatabase = Nothing
        oTable = New vwReportLocations(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportLocations.")
        End If

        '5.1. raldaVia_Image : TemplateName change
        If Not m_Target.Field_Exists("raldaVia_Image", "TemplateName") Then
            ' Nullable with no default, so existing raldaVia_Image rows hold NULL in TemplateName.
            Dim sSQL As String = "alter table dbo.raldaVia_Image add TemplateName nvarchar(255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        'USysInfo
        If Not m_Target.Field_Exists("USysInfo", "db_routesavvykey") Then
            ' The USysInfo statements carry no dbo. prefix, so SQL Server resolves the table
            ' through the connection's default schema, unlike the dbo.-qualified statements around
            ' them.
            Dim sSQL As String = "alter table USysInfo add db_routesavvykey [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblUser", "RoutesavvyEnabled") Then
            ' Same pattern as the tblSetup flag: existing tblUser rows read 0 once the column is
            ' added.
            Dim sSQL As String = "alter table dbo.tblUser add RoutesavvyEnabled [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RoutesavvyEnabled] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblUser", "RoutesavvyAuthDate") Then
            ' RoutesavvyAuthDate is held as text, nvarchar(255), rather than a datetime column.
            Dim sSQL As String = "alter table tblUser add RoutesavvyAuthDate [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblUser", "RoutesavvyWS") Then
            Dim sSQL As String = "alter table tblUser add RoutesavvyWS [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        ' Each USysInfo column is probed on its own, so a database that already has some of them
        ' receives only the missing ones.
        If Not m_Target.Field_Exists("USysInfo", "db_savvyservicekey") Then
            Dim sSQL As String = "alter table USysInfo add db_savvyservicekey [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("USysInfo", "db_bingservicekey") Then
            Dim sSQL As String = "alter table USysInfo add db_bingservicekey [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("USysInfo", "db_savvyserviceurl") Then
            Dim sSQL As String = "alter table USysInfo add db_savvyserviceurl [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("USysInfo", "db_savvyrealroadurl") Then
            Dim sSQL As String = "alter table USysInfo add db_savvyrealroadurl [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        oDatabase = Nothing
        ' trgQBTaxCodes is rebuilt on every call, with no existence probe.
        oTable = New trgQBTaxCodes(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgQBTaxCodes.")
        End If

        'need to drop and recreate these "special" report views here where missing as these are used in Pass_Upgrade version 29.77
        oDatabase = Nothing
        ' Each report view builder from here down runs on every call. A failure at any one stops
        ' the list, so the views after it are not rebuilt in that run.
        oTable = New vwReportCustomers(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportCustomers.")
        End If

        oDatabase = Nothing
        oTable = New vwReportJobs(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobs.")
        End If

        oDatabase = Nothing
        oTable = New vwReportScheduling(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduling.")
        End If

        oDatabase = Nothing
        oTable = New vwReportScheduleAdditionalDates(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
        End If

        oDatabase = Nothing
        oTable = New vwReportScheduleAdditionalEmployees(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
        End If

        oDatabase = Nothing
        oTable = New vwReportCorrespondence(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportCorrespondence.")
        End If

        oDatabase = Nothing
        oTable = New vwReportQA(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportQA.")
        End If

        oDatabase = Nothing
        oTable = New vwReportHistory(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistory.")
        End If

        oDatabase = Nothing
        oTable = New vwReportHistoryAssigns(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If

        oDatabase = Nothing
        oTable = New vwReportJobCommission(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobCommission.")
        End If

        oDatabase = Nothing
        oTable = New vwReportJobItems(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobItems.")
        End If

        oDatabase = Nothing
        oTable = New vwReportJobAdditionalTime(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportJobAdditionalTime.")
        End If

        oDatabase = Nothing
        oTable = New vwReportHistoryCommission(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryCommission.")
        End If

        oDatabase = Nothing
        oTable = New vwReportHistoryItems(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryItems.")
        End If

        oDatabase = Nothing
        oTable = New vwReportHistoryAdditionalTime(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAdditionalTime.")
        End If

        oDatabase = Nothing
        oTable = New vwReportEquipment(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportEquipment.")
        End If

        oDatabase = Nothing
        oTable = New vwReportContract(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportContract.")
        End If

        oDatabase = Nothing
        oTable = New vwReportAssetUsage(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportAssetUsage.")
        End If

        oDatabase = Nothing
        oTable = New vwReportHistoryAssetUsage(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportHistoryAssetUsage.")
        End If

        oDatabase = Nothing
        oTable = New vwReportProspects(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspects.")
        End If

        oDatabase = Nothing
        oTable = New vwReportProspectJobs(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectJobs.")
        End If

        oDatabase = Nothing
        oTable = New vwReportProspectJobItems(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectJobItems.")
        End If

        oDatabase = Nothing
        oTable = New vwReportLocations(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportLocations.")
        End If

        oDatabase = Nothing
        oTable = New vwReportProspectLocations(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportProspectLocations.")
        End If

        oDatabase = Nothing
        oTable = New vwReportTimesheets(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportTimesheets.")
        End If

        oDatabase = Nothing
        ' The last builder of this step; the method ends after it with no further checks.
        oTable = New usptblBulkUpdateItemList(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on usptblBulkUpdateItemList.")
        End If


    End Sub


    ''' <summary>
    ''' Version step 1.0.112. It rebuilds the function and fleet procedures, then adds the
    ''' raldaVia_Queue and tblRtzQueue columns and tblEventLog where missing.
    ''' </summary>
    Public Sub do_Update_1_0_112()

        Dim oTable As ITable
        Dim oDatabase As Database

        ' 7.0

        oDatabase = Nothing
        oTable = New fnReplaceChar10(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnReplaceChar10.")
        End If


        ' 7.1 -- allow for future SQL errors
        oDatabase = Nothing
        ' uspiFleetJobsNew is passed to do_Table again here, as in do_Update_1_0_111. Running
        ' steps 111 through 114 in turn builds it four times, the last after
        ' raldaVia_Jobs.JobExceptionId exists.
        oTable = New uspiFleetJobsNew(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        End If


        ' 7.2 -- recurring service dates

        oDatabase = Nothing
        ' uspCustomDatesAdd and uspGetFleetQueue are rebuilt unconditionally, before the
        ' raldaVia_Queue columns below are probed and added.
        oTable = New uspCustomDatesAdd(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspCustomDatesAdd.")
        End If

        oDatabase = Nothing
        oTable = New uspGetFleetQueue(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGetFleetQueue.")
        End If


        ' 7.3
        If Not m_Target.Field_Exists("raldaVia_Queue", "ActionDesc") Then
            Dim sSQL As String = "ALTER TABLE raldaVia_Queue ADD ActionDesc nvarchar(255) null;"
            m_Target.Execute_Sql(sSQL)
        End If


        ' 7.4
        If Not m_Target.Field_Exists("raldaVia_Queue", "ExtraInfo") Then
            ' ExtraInfo is nvarchar(max), unlike the 255-character ActionDesc. The same column is
            ' added to raldaVia_Queue and tblRtzQueue, each probed separately, so one table having
            ' it does not stop the other from getting it.
            Dim sSQL As String = "ALTER TABLE raldaVia_Queue ADD ExtraInfo nvarchar(max) null;"
            m_Target.Execute_Sql(sSQL)
        End If
        If Not m_Target.Field_Exists("tblRtzQueue", "ExtraInfo") Then
            Dim sSQL As String = "ALTER TABLE tblRtzQueue ADD ExtraInfo nvarchar(max) null;"
            m_Target.Execute_Sql(sSQL)
        End If


        ' 7.5
        If Not m_Target.Table_Exists("tblEventLog") Then
            ' tblEventLog is built only when the table is absent, so an existing tblEventLog keeps
            ' its current definition.
            oDatabase = Nothing
            oTable = New tblEventLog(oDatabase, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblEventLog.")
            End If
        End If


    End Sub

    ''' <summary>
    ''' The whole effect of this step is one more unprobed rebuild of uspiFleetJobsNew, so it can be
    ''' run repeatedly with the same result.
    ''' </summary>
    Public Sub do_Update_1_0_113()

        Dim oTable As ITable
        Dim oDatabase As Database

        ' 7.1 -- re-upgrade

        oDatabase = Nothing
        oTable = New uspiFleetJobsNew(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

    End Sub

    ''' <summary>
    ''' Adds purchase order, bill, item cost and setup columns, rebuilds history procedures and
    ''' vwSearchAll, creates user search, mass update and job exception tables where missing, then
    ''' builds the job exception procedures, trigger, function and vwReportEquipment.
    ''' </summary>
    Public Sub do_Update_1_0_114()

        Dim oTable As ITable
        Dim oDatabase As Database
        ' vwSearchAll is held in a variable of its own type rather than in oTable, and is passed
        ' straight to do_Table.
        Dim oSearchAll As vwSearchAll

        ' 7.1

        If Not m_Target.Field_Exists("tblPurchaseOrder", "IsManuallyClosed") Then
            ' Existing purchase orders get 0 in IsManuallyClosed and in IsFullyReceived below,
            ' from their DEFAULT constraints.
            Dim sSQL As String = "alter table dbo.tblPurchaseOrder add IsManuallyClosed [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrder_IsManuallyClosed] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.2
        If Not m_Target.Field_Exists("tblPurchaseOrder", "IsFullyReceived") Then
            Dim sSQL As String = "alter table dbo.tblPurchaseOrder add IsFullyReceived [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrder_IsFullyReceived] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblPurchaseOrder", "TimeCreated") Then
            ' TimeCreated and TimeModified are nullable with no default. Existing rows hold NULL,
            ' and new rows do too unless the inserting code supplies a value.
            Dim sSQL As String = "alter table dbo.tblPurchaseOrder add TimeCreated [datetime] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblPurchaseOrder", "TimeModified") Then
            Dim sSQL As String = "alter table dbo.tblPurchaseOrder add TimeModified [datetime] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.3

        If Not m_Target.Field_Exists("tblPurchaseOrderItem", "CListID") Then
            Dim sSQL As String = "alter table dbo.tblPurchaseOrderItem add CListID [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.5

        If Not m_Target.Field_Exists("tblPurchaseOrderItem", "SortOrder") Then
            ' Every existing purchase order item gets SortOrder 0, so old rows tie on this column
            ' until something assigns distinct values.
            Dim sSQL As String = "alter table dbo.tblPurchaseOrderItem add SortOrder [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_SortOrder] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.6

        If Not m_Target.Field_Exists("tblSetup", "QBEnhacedInventoryReceiving") Then
            ' The column name is used exactly as spelled here; any code reading it must match that
            ' spelling.
            Dim sSQL As String = "alter table dbo.tblSetup add QBEnhacedInventoryReceiving [smallint] NOT NULL CONSTRAINT [DF_tblSetup_QBEnhacedInventoryReceiving] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If


        ' 7.7

        If Not m_Target.Field_Exists("tblPurchaseOrder", "ExpectedDate") Then
            Dim sSQL As String = "alter table dbo.tblPurchaseOrder add ExpectedDate [datetime] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.8

        If Not m_Target.Field_Exists("tblBill", "TimeCreated") Then
            Dim sSQL As String = "alter table dbo.tblBill add TimeCreated [datetime] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblBill", "TimeModified") Then
            Dim sSQL As String = "alter table dbo.tblBill add TimeModified [datetime] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.9

        If Not m_Target.Field_Exists("tblBillItem", "CListID") Then
            Dim sSQL As String = "alter table dbo.tblBillItem add CListID [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.10

        If Not m_Target.Field_Exists("tblBillItem", "SortOrder") Then
            Dim sSQL As String = "alter table dbo.tblBillItem add SortOrder [smallint] NOT NULL CONSTRAINT [DF_tblBillItem_SortOrder] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblBillItem", "BillableStatus") Then
            Dim sSQL As String = "alter table dbo.tblBillItem add BillableStatus [smallint] NOT NULL CONSTRAINT [DF_tblBillItem_BillableStatus] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If


        ' 7.11 

        If Not m_Target.Field_Exists("tblJobItem", "JItemCost") Then
            ' decimal(18, 4) keeps 18 digits with 4 after the point, so values range up to
            ' 99,999,999,999,999.9999, and existing rows get 0.0000. The same JItemCost and
            ' JItemTotalCost pair is added to tblJobItem, tblContractItem and tblHistoryItem, each
            ' column probed separately.
            Dim sSQL As String = "alter table dbo.tblJobItem add JItemCost [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblJobItem_JItemCost] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblJobItem", "JItemTotalCost") Then
            Dim sSQL As String = "alter table dbo.tblJobItem add JItemTotalCost [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblJobItem_JItemTotalCost] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblContractItem", "JItemCost") Then
            Dim sSQL As String = "alter table dbo.tblContractItem add JItemCost [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractItem_JItemCost] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblContractItem", "JItemTotalCost") Then
            Dim sSQL As String = "alter table dbo.tblContractItem add JItemTotalCost [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractItem_JItemTotalCost] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblHistoryItem", "JItemCost") Then
            Dim sSQL As String = "alter table dbo.tblHistoryItem add JItemCost [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemCost] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblHistoryItem", "JItemTotalCost") Then
            Dim sSQL As String = "alter table dbo.tblHistoryItem add JItemTotalCost [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemTotalCost] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.12

        oDatabase = Nothing
        ' These procedure builders run after the cost columns above are added within the same
        ' call, so any reference they make to those columns finds them present.
        oTable = New uspAppendHistory(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspAppendHistory.")
        End If

        oDatabase = Nothing
        oTable = New uspJobFromProspectJob(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
        End If

        ' 7.13


        If Not m_Target.Field_Exists("USysInfo", "db_flags03") Then
            ' db_flags03 is an int that defaults to 0 on existing USysInfo rows.
            Dim sSQL As String = "alter table dbo.USysInfo add db_flags03 [int] NOT NULL CONSTRAINT [DF_USysInfo_db_flags03] DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblSetup2", "POAndBillLastSynced") Then
            Dim sSQL As String = "alter table dbo.tblSetup2 add POAndBillLastSynced [datetime] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If


        ' 7.14
        If Not m_Target.Field_Exists("tblPurchaseOrderItem", "InventoryLocationID") Then
            ' Nullable uniqueidentifier with no default, so existing purchase order items hold
            ' NULL here.
            Dim sSQL As String = "alter table dbo.tblPurchaseOrderItem add InventoryLocationID [uniqueidentifier] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If


        ' 7.15
        If Not m_Target.Field_Exists("tblPurchaseOrderItem", "InventorySiteRef") Then
            Dim sSQL As String = "alter table dbo.tblPurchaseOrderItem add InventorySiteRef [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        ' 7.16
        oDatabase = Nothing
        ' vwSearchAll is rebuilt on every call, after this step's column additions have run.
        oSearchAll = New vwSearchAll(oDatabase, m_Target)
        If Not do_Table(Nothing, oSearchAll, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwSearchAll.")
        End If

        ' 7.2.1
        If Not m_Target.Table_Exists("tblUserSearchSetup") Then
            oDatabase = Nothing
            ' tblUserSearchSetup and tblUserSearchSetupColumns are probed separately, so an
            ' existing one does not block creation of the other.
            oTable = New tblUserSearchSetup(oDatabase, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblUserSearchSetup.")
            End If
        End If

        If Not m_Target.Table_Exists("tblUserSearchSetupColumns") Then
            oDatabase = Nothing
            oTable = New tblUserSearchSetupColumns(oDatabase, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblUserSearchSetupColumns.")
            End If
        End If

        ' 7.2.2

        If Not m_Target.Field_Exists("raldaVia_Jobs", "JobExceptionId") Then
            ' The column is nullable with no default, so existing raldaVia_Jobs rows get NULL.
            Dim sSQL As String = "alter table raldaVia_Jobs add JobExceptionId uniqueidentifier NULL;"
            m_Target.Execute_Sql(sSQL)
        End If


        oDatabase = Nothing
        ' This is placed after raldaVia_Jobs.JobExceptionId is added above, so the procedure is
        ' built with that column present on the table.
        oTable = New uspiFleetJobsNew(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        ' 7.2.4

        If Not m_Target.Table_Exists("tblMassUpdates") Then
            oDatabase = Nothing
            ' tblMassUpdates must exist before the tblAuditLog foreign key below can reference it,
            ' which is why this block comes first.
            oTable = New tblMassUpdates(oDatabase, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblMassUpdates.")
            End If
        End If

        ' SQL Server requires the referenced tblMassUpdates.Id to be a primary key or unique
        ' column. Existing tblAuditLog rows get NULL in MassUpdateId, which the foreign key
        ' accepts.
        If Not m_Target.Field_Exists("tblAuditLog", "MassUpdateId") Then
            Dim sSQL As String = "ALTER TABLE [dbo].[tblAuditLog] ADD [MassUpdateId] UNIQUEIDENTIFIER NULL CONSTRAINT FK_tblAuditLog_tblMassUpdates FOREIGN KEY (MassUpdateId) REFERENCES tblMassUpdates (Id);"
            m_Target.Execute_Sql(sSQL)
        End If

        '7.2.10--scheduling linked jobs project
        If Not m_Target.Table_Exists("tblSetupJobException") Then
            oDatabase = Nothing
            oTable = New tblSetupJobException(oDatabase, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblSetupJobException.")
            End If
        End If

        ' The JobExceptionId columns on tblCustomer and tblJobCustomDates are nullable
        ' uniqueidentifiers with no foreign key declared here, unlike MassUpdateId.
        If Not m_Target.Field_Exists("tblCustomer", "JobExceptionId") Then
            Dim sSQL As String = "alter table dbo.tblCustomer add JobExceptionId [uniqueidentifier] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If

        If Not m_Target.Field_Exists("tblJobCustomDates", "JobExceptionId") Then
            Dim sSQL As String = "alter table dbo.tblJobCustomDates add JobExceptionId [uniqueidentifier] NULL;"
            m_Target.Execute_Sql(sSQL)
        End If


        ' Unlike the procedures in this step, fnGetJobException is built only when no such
        ' function exists, so an existing one is left as it is.
        If Not m_Target.Function_Exists("fnGetJobException") Then
            oDatabase = Nothing
            Dim oJobException As fnGetJobException = New fnGetJobException(oDatabase, m_Target)
            If Not do_Table(Nothing, oJobException, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnGetJobException.")
            End If
        End If


        oDatabase = Nothing
        ' uspRescheduleRecurringService, trgtblSetupJobException and uspGCalEventInfo are rebuilt
        ' unconditionally, after the job exception table, columns and function above are in place
        ' within this call.
        oTable = New uspRescheduleRecurringService(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If

        oDatabase = Nothing
        oTable = New trgtblSetupJobException(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgtblSetupJobException.")
        End If

        oDatabase = Nothing
        oTable = New uspGCalEventInfo(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspGCalEventInfo.")
        End If

        oDatabase = Nothing
        ' vwReportEquipment is rebuilt here on every call, as it also is in do_Update_1_0_111.
        oTable = New vwReportEquipment(oDatabase, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportEquipment.")
        End If

        '7.2.13
        If Not m_Target.Field_Exists("tblSetup2", "BeldaraSkipBinaryError") Then
            ' Same NOT NULL with DEFAULT ((0)) pattern as the other flag columns: existing
            ' tblSetup2 rows read 0. The unbracketed constraint name has the same effect as the
            ' bracketed ones elsewhere.
            Dim sSQL As String = "alter table dbo.tblSetup2 add BeldaraSkipBinaryError smallint NOT NULL CONSTRAINT DF_tblSetup2_BeldaraSkipBinaryError DEFAULT ((0));"
            m_Target.Execute_Sql(sSQL)
        End If

    End Sub

End Class
