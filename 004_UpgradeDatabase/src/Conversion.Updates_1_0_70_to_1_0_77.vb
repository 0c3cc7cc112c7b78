' Applies a run of schema changes to the target database held in m_Target, one public method per
' step, and each step is independent of the others. Column additions, the one column drop, the
' email column widenings and the new tables are each guarded by Field_Exists, Field_Size or
' Table_Exists, so running a step again skips work already done. Views, procedures, functions and
' triggers are handed to do_Table, which is shared with the rest of the partial class; those
' calls, and the exec calls at the end of the first step, run every time. A False result from
' do_Table becomes an exception naming the object, which ends the method, and nothing here undoes
' the changes it already made.
Option Explicit On

Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports SSSettings
Imports MiroRia
Imports ObraVan


Partial Public Class Conversion
    Implements IConversion

    ' ************************************************************************************************
    Public Sub do_Update_1_0_70()
        ' ************************************************************************************************
        Dim tbl As ITable
        ' Sql is reused for each guarded ALTER below. Each statement is built only after its
        ' existence check fails, so a second run of this method issues no ALTER for columns
        ' already handled.
        Dim Sql As String

        ' A timestamp column can be added NOT NULL without a default because SQL Server generates
        ' its values itself, including for rows that already exist.
        If Not m_Target.Field_Exists("tblLeads", "RowVer") Then
            Sql = "alter table dbo.tblLeads add RowVer [timestamp] NOT NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        ' This guard is the inverse of the others: the column is dropped only if it exists, and
        ' any data it held is discarded. On a rerun the column is gone, so the drop is skipped.
        If m_Target.Field_Exists("tblLeads", "AlternatePhoneNumber") Then
            Sql = "ALTER TABLE [dbo].[tblLeads] DROP COLUMN [AlternatePhoneNumber];"
            m_Target.Execute_Sql(Sql)
        End If

        ' Nullable columns need no default. Existing rows simply receive NULL, so the ALTER
        ' succeeds on tables that already hold data.
        If Not m_Target.Field_Exists("tblSetup2", "LastLeadDownload") Then
            Sql = "alter table dbo.tblSetup2 add LastLeadDownload datetime null;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblSetup2", "LeadDownloadIntervalMinutes") Then
            Sql = "alter table dbo.tblSetup2 add LeadDownloadIntervalMinutes smallint null;"
            m_Target.Execute_Sql(Sql)
        End If

        ' A NOT NULL column added to a table that holds rows needs a DEFAULT, or SQL Server
        ' rejects the ALTER. With the default, every existing row is filled with 0. Naming the
        ' constraint gives it a fixed, predictable name rather than a generated one.
        If Not m_Target.Field_Exists("tblItemList", "PrintItemInGroup") Then
            Sql = "ALTER TABLE [dbo].[tblItemList] ADD [PrintItemInGroup] [smallint] NOT NULL CONSTRAINT [DF_tblItemList_PrintItemInGroup] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        ' The same column, type and default are added to the bulk-update copy of the item list, so
        ' the two tables keep matching definitions.
        If Not m_Target.Field_Exists("tblBulkUpdateItemList", "PrintItemInGroup") Then
            Sql = "ALTER TABLE [dbo].[tblBulkUpdateItemList] ADD [PrintItemInGroup] [smallint] NOT NULL CONSTRAINT [DF_tblBulkUpdateItemList_PrintItemInGroup] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        ' The group columns are added to tblJobItem here and to tblHistoryItem below with
        ' identical types and defaults. Any change to one set should be mirrored in the other.
        If Not m_Target.Field_Exists("tblJobItem", "JItemGroupType") Then
            Sql = "alter table dbo.tblJobItem add JItemGroupType [nvarchar](50) NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblJobItem", "JItemGroup") Then
            Sql = "alter table dbo.tblJobItem add JItemGroup [uniqueidentifier] NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblJobItem", "JItemGroupPrint") Then
            Sql = "alter table dbo.tblJobItem add JItemGroupPrint [smallint] NOT NULL CONSTRAINT [DF_tblJobItem_JItemGroupPrint] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblJobItem", "JItemSite") Then
            Sql = "alter table dbo.tblJobItem add JItemSite [nvarchar](50) NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        ' tblHistoryItem receives the same four columns as tblJobItem, with the same types,
        ' nullability and default of 0 for JItemGroupPrint.
        If Not m_Target.Field_Exists("tblHistoryItem", "JItemSite") Then
            Sql = "alter table dbo.tblHistoryItem add JItemSite [nvarchar](50) NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblHistoryItem", "JItemGroupType") Then
            Sql = "alter table dbo.tblHistoryItem add JItemGroupType [nvarchar](50) NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblHistoryItem", "JItemGroup") Then
            Sql = "alter table dbo.tblHistoryItem add JItemGroup [uniqueidentifier] NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblHistoryItem", "JItemGroupPrint") Then
            Sql = "alter table dbo.tblHistoryItem add JItemGroupPrint [smallint] NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemGroupPrint] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        ' This column is nullable with a three-character limit, so existing setup rows get NULL.
        If Not m_Target.Field_Exists("tblSetup", "QBNonTaxableCodeDefault") Then
            Sql = "alter table dbo.tblSetup add QBNonTaxableCodeDefault [nvarchar](3) NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblSetup", "QBAdvancedInventory") Then
            Sql = "alter table dbo.tblSetup add QBAdvancedInventory [smallint] NOT NULL CONSTRAINT [DF_tblSetup_QBAdvancedInventory] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblSetup", "RALDAVIADisplayCustomerNotes") Then
            Sql = "alter table dbo.tblSetup add RALDAVIADisplayCustomerNotes [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIADisplayCustomerNotes] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        ' The default 'None' is four characters and fits the six-character limit. Every existing
        ' customer row receives 'None' rather than NULL.
        If Not m_Target.Field_Exists("tblCustomer", "CPreferredSendMethod") Then
            Sql = "alter table dbo.tblCustomer add CPreferredSendMethod [nvarchar](6) NOT NULL CONSTRAINT [DF_tblCustomer_CPreferredSendMethod] DEFAULT ('None');"
            m_Target.Execute_Sql(Sql)
        End If

        ' tblHistory mirrors the tblCustomer column exactly, with the same length, default and NOT
        ' NULL rule.
        If Not m_Target.Field_Exists("tblHistory", "CPreferredSendMethod") Then
            Sql = "alter table dbo.tblHistory add CPreferredSendMethod [nvarchar](6) NOT NULL CONSTRAINT [DF_tblHistory_CPreferredSendMethod] DEFAULT ('None');"
            m_Target.Execute_Sql(Sql)
        End If

        '---tblJobAdditionalTime
        tbl = New tblJobAdditionalTime(Nothing, m_Target)
        ' The table object is constructed even when the table already exists, but do_Table and
        ' Create_Indexes_And_Keys run only when it is missing. An existing table therefore keeps
        ' its current indexes and keys untouched.
        If Not m_Target.Table_Exists("tblJobAdditionalTime") Then
            ' Indexes and keys are created only after do_Table returns True. When it returns
            ' False, the thrown exception stops the method, and the ALTERs above remain applied.
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on tblJobAdditionalTime.")
            tbl.Create_Indexes_And_Keys()
        End If

        '---tblHistoryAdditionalTime
        tbl = New tblHistoryAdditionalTime(Nothing, m_Target)
        ' This follows the same pattern as tblJobAdditionalTime: check first, then do_Table, then
        ' indexes and keys, with the index step only for a newly created table.
        If Not m_Target.Table_Exists("tblHistoryAdditionalTime") Then
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on tblHistoryAdditionalTime.")
            tbl.Create_Indexes_And_Keys()
        End If

        ' This nullable column is added to tblUser after both new tables, and it is guarded like
        ' the other column additions.
        If Not m_Target.Field_Exists("tblUser", "QBInventorySite") Then
            Sql = "alter table dbo.tblUser add QBInventorySite [nvarchar](50) NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        '---usptblBulkUpdateItemList
        tbl = New usptblBulkUpdateItemList(Nothing, m_Target)
        ' From here on, objects go through do_Table with no existence check, so every run of this
        ' method processes each of them again, in the order listed. The first one to fail aborts
        ' the rest.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on usptblBulkUpdateItemList.")

        '---trigger2_tblItemList_raldaVia
        tbl = New trigger2_tblItemList_raldaVia(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on trigger2_tblItemList_raldaVia.")

        '---uspiFleetJobsNew
        tbl = New uspiFleetJobsNew(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")

        '---vwJobTotals
        tbl = New vwJobTotals(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwJobTotals.")

        '---vwJobTotalsOnly
        tbl = New vwJobTotalsOnly(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwJobTotalsOnly.")

        '---uspCommissionAdd
        tbl = New uspCommissionAdd(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspCommissionAdd.")

        '---uspUpdateGroupItemAmount
        tbl = New uspUpdateGroupItemAmount(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspUpdateGroupItemAmount.")

        '---uspPricingUpdatePriceLevel
        tbl = New uspPricingUpdatePriceLevel(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPricingUpdatePriceLevel.")

        '---uspPricingUpdate
        tbl = New uspPricingUpdate(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPricingUpdate.")

        '---uspLocationOrJobAdd
        tbl = New uspLocationOrJobAdd(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspLocationOrJobAdd.")

        '---uspProspectLocationOrJobAdd
        tbl = New uspProspectLocationOrJobAdd(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspProspectLocationOrJobAdd.")

        '---uspProspectFromCustomer
        tbl = New uspProspectFromCustomer(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspProspectFromCustomer.")

        '---uspProspectLocationFromLocation
        tbl = New uspProspectLocationFromLocation(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspProspectLocationFromLocation.")

        '---uspCustomerFromProspect
        tbl = New uspCustomerFromProspect(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspCustomerFromProspect.")

        '---uspLocationFromProspectLocation
        tbl = New uspLocationFromProspectLocation(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspLocationFromProspectLocation.")

        '---trgUserSchedule_Update
        tbl = New trgUserSchedule_Update(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on trgUserSchedule_Update.")

        '---trgEmployeeList_raldaVia
        tbl = New trgEmployeeList_raldaVia(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on trgEmployeeList_raldaVia.")

        '---fnQbItemTypeText
        tbl = New fnQbItemTypeText(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on fnQbItemTypeText.")

        '---uspAppendHistory
        tbl = New uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspAppendHistory.")

        '---uspJobFromProspectJob
        tbl = New uspJobFromProspectJob(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspJobFromProspectJob.")

        '---uspGetWaitinglist
        tbl = New uspGetWaitinglist(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetWaitinglist.")

        'add items to uspiFleetLogSetupChange with setupId of 1, 13 and 8
        m_Target.Execute_Sql("exec dbo.uspiFleetLogSetupChange 1")
        ' These three exec calls are unguarded, so each run of the method executes all three
        ' again. Each passes its argument as literal text inside the SQL string, and the procedure
        ' must already exist in the target for the calls to succeed.
        m_Target.Execute_Sql("exec dbo.uspiFleetLogSetupChange 13")
        m_Target.Execute_Sql("exec dbo.uspiFleetLogSetupChange 8")

    End Sub

    ' ************************************************************************************************
    Public Sub do_Update_1_0_71()
        ' ************************************************************************************************
        Dim tbl As ITable

        '---uspCustomDatesAdd
        tbl = New uspCustomDatesAdd(Nothing, m_Target)
        ' uspCustomDatesAdd is passed to do_Table again in do_Update_1_0_74. An upgrade that runs
        ' both steps processes it twice, and the later call is the last one applied.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspCustomDatesAdd.")

    End Sub

    ' ************************************************************************************************
    Public Sub do_Update_1_0_72()
        ' ************************************************************************************************
        Dim tbl As ITable

        '---vwJobTotals
        tbl = New vwJobTotals(Nothing, m_Target)
        ' vwJobTotals was also processed in do_Update_1_0_70, and it runs again here. When both
        ' steps run, this call is the later one.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwJobTotals.")

        '---vwGetHistoryItemTotals
        tbl = New vwGetHistoryItemTotals(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwGetHistoryItemTotals.")

        '---vwReportHistoryAssigns
        tbl = New vwReportHistoryAssigns(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportHistoryAssigns.")

        '---vwSearchAll
        tbl = New vwSearchAll(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwSearchAll.")

        '---uspUnpostedBatchItemCount
        tbl = New uspUnpostedBatchItemCount(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspUnpostedBatchItemCount.")

    End Sub

    ' ************************************************************************************************
    Public Sub do_Update_1_0_73()
        ' ************************************************************************************************
        Dim tbl As ITable

        '--- update some fields to allow for multiple email addresses in one field
        If (m_Target.Field_Size("tblCustomer", "CEMail") < 510) Then
            ' 510 is the byte length of nvarchar(255), at 255 characters of two bytes each. A
            ' column already at least that size skips the alter, which makes the step repeatable.
            tbl = New tblCustomer(Nothing, m_Target)
            ' The drop, alter and re-add order must be kept, because ALTER COLUMN can be refused
            ' while dependent objects reference the column. No Try block wraps these calls, so if
            ' the alter throws, AddDependentsAfterAlters does not run.
            CType(tbl, tblCustomer).DropDependentsBeforeAlters()
            m_Target.Execute_Sql("alter table [tblCustomer] alter column [CEMail] nvarchar(255) null")
            CType(tbl, tblCustomer).AddDependentsAfterAlters(m_CheckVerision)
        End If

        ' tblHistory and tblUser are widened directly, without the drop and re-add calls used for
        ' tblCustomer. Each uses the same 510 threshold and makes the column nullable.
        If (m_Target.Field_Size("tblHistory", "CEMail") < 510) Then
            m_Target.Execute_Sql("alter table [tblHistory] alter column [CEMail] nvarchar(255) null")
        End If

        If (m_Target.Field_Size("tblUser", "UEMail") < 510) Then
            m_Target.Execute_Sql("alter table [tblUser] alter column [UEMail] nvarchar(255) null")
        End If

        '---uspJobFromProspectJob
        tbl = New uspJobFromProspectJob(Nothing, m_Target)
        ' uspJobFromProspectJob was already processed in do_Update_1_0_70 and is passed to
        ' do_Table again here, after the email widenings.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspJobFromProspectJob.")

        '--- uspSmartFindAvailableSlots
        tbl = New uspSmartFindAvailableSlots(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspSmartFindAvailableSlots.")
    End Sub

    ' ************************************************************************************************
    Public Sub do_Update_1_0_74()
        ' ************************************************************************************************
        Dim tbl As ITable

        '---uspCustomDatesAdd
        tbl = New uspCustomDatesAdd(Nothing, m_Target)
        ' uspCustomDatesAdd repeats the do_Update_1_0_71 call. The three unguarded objects here
        ' run on every call of this method.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspCustomDatesAdd.")

        '--- uspGetFleetQueue
        tbl = New uspGetFleetQueue(Nothing, m_Target)
        ' Like the other unguarded calls, a False result from do_Table for uspGetFleetQueue throws
        ' and skips the rest of this method.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetFleetQueue.")

        '---uspUpdateWorkForce
        tbl = New uspUpdateWorkForce(Nothing, m_Target)
        ' uspUpdateWorkForce runs before the WODisplayOnPost column exists on a first run, since
        ' that column is added just below.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspUpdateWorkForce.")

        '---
        If Not m_Target.Field_Exists("tblSetup", "WODisplayOnPost") Then
            ' Sql is declared inside the If block and so is scoped to it. The NOT NULL default of
            ' 0 fills existing setup rows.
            Dim Sql As String
            Sql = "alter table dbo.tblSetup add WODisplayOnPost [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WODisplayOnPost] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        '---uspGetTopCustomerId
        tbl = New uspGetTopCustomerId(Nothing, m_Target)
        ' uspGetTopCustomerId is processed unconditionally, whether or not the tblSetupEmail
        ' tables below already exist.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetTopCustomerId.")

        '---tblSetupEmail
        If Not m_Target.Table_Exists("tblSetupEmail") Then
            ' The object is built only when the table is missing. Insert_Initial_Data runs only on
            ' creation, so a rerun never inserts the initial rows a second time.
            tbl = New tblSetupEmail(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on tblSetupEmail.")
            CType(tbl, tblSetupEmail).Insert_Initial_Data()
        End If

        '---tblSetupEmailJobType
        If Not m_Target.Table_Exists("tblSetupEmailJobType") Then
            ' Indexes and keys are created only on the pass that creates the table, and only after
            ' do_Table reports success.
            tbl = New tblSetupEmailJobType(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on tblSetupEmailJobType.")
            CType(tbl, tblSetupEmailJobType).Create_Indexes_And_Keys()
        End If

    End Sub

    ' ************************************************************************************************
    Public Sub do_Update_1_0_75()
        ' ************************************************************************************************
        If Not m_Target.Field_Exists("tblSetup", "RALDAVIAEnableStandardWO") Then
            ' Unlike most smallint flags in this file, the default here is -1, so every existing
            ' setup row receives -1.
            Dim Sql As String
            Sql = "alter table dbo.tblSetup add RALDAVIAEnableStandardWO [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAEnableStandardWO] DEFAULT ((-1));"
            m_Target.Execute_Sql(Sql)
        End If

        '---Add new fields to tblEquipment
        If Not m_Target.Field_Exists("tblEquipment", "ELastServiceDate") Then
            ' Each If block declares its own Sql, and block scoping keeps these repeated
            ' declarations from clashing.
            Dim Sql As String
            Sql = "alter table dbo.tblEquipment add ELastServiceDate datetime null;"
            m_Target.Execute_Sql(Sql)
        End If

        ' Both equipment date columns are nullable, so existing equipment rows hold NULL until
        ' they are written.
        If Not m_Target.Field_Exists("tblEquipment", "ENextServiceDate") Then
            Dim Sql As String
            Sql = "alter table dbo.tblEquipment add ENextServiceDate datetime null;"
            m_Target.Execute_Sql(Sql)
        End If

    End Sub

    ' ************************************************************************************************
    Public Sub do_Update_1_0_76()
        ' ************************************************************************************************
        Dim tbl As ITable
        ' sql is shared by the two column additions in this method. The tables and objects in
        ' between use tbl.
        Dim sql As String

        '-- add new db_projmgrkey item to the USysInfo table
        If Not m_Target.Field_Exists("USysInfo", "db_projmgrkey") Then
            ' This adds a nullable text column to USysInfo, guarded so that a rerun skips it.
            sql = "alter table dbo.USysInfo add db_projmgrkey [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sql)
        End If

        '--- create the tblPJItem table
        tbl = New tblPJItem(Nothing, m_Target)
        ' As with the other new tables, the object is constructed up front, but creation and index
        ' work happen only when the table does not yet exist.
        If Not m_Target.Table_Exists("tblPJItem") Then
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on tblPJItem.")
            tbl.Create_Indexes_And_Keys()
        End If

        '--- create the tblPJItemPreReq table
        tbl = New tblPJItemPreReq(Nothing, m_Target)
        ' tblPJItemPreReq is created after tblPJItem in the same guarded way. Indexes and keys are
        ' built only on the pass that creates it.
        If Not m_Target.Table_Exists("tblPJItemPreReq") Then
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on tblPJItemPreReq.")
            tbl.Create_Indexes_And_Keys()
        End If

        '---trgtblPJItem_Delete
        tbl = New trgtblPJItem_Delete(Nothing, m_Target)
        ' From here the trigger, procedures, functions and view run through do_Table on every
        ' call, in this order, stopping at the first failure.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on trgtblPJItem_Delete.")

        '---uspPJDelete
        tbl = New uspPJDelete(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPJDelete.")

        '---uspPJRefresh
        tbl = New uspPJRefresh(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPJRefresh.")

        '---uspPJInsertUpdate
        tbl = New uspPJInsertUpdate(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPJInsertUpdate.")

        '---uspPJReqDelete
        tbl = New uspPJReqDelete(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPJReqDelete.")

        '---uspPJReqInsertUpdate
        tbl = New uspPJReqInsertUpdate(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPJReqInsertUpdate.")

        '---uspPJGetCollection
        tbl = New uspPJGetCollection(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPJGetCollection.")

        '---uspPJCopyCollection
        tbl = New uspPJCopyCollection(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPJCopyCollection.")

        '---uspPJGetProjectList
        tbl = New uspPJGetProjectList(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspPJGetProjectList.")

        '---fnNamedValue
        tbl = New fnNamedValue(Nothing, m_Target)
        ' fnNamedValue is processed immediately before fnPJNamedValue and vwPJProjects, which
        ' keeps the listed order within this method.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on fnNamedValue.")

        '---fnPJNamedValue
        tbl = New fnPJNamedValue(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on fnPJNamedValue.")

        '---vwPJProjects
        tbl = New vwPJProjects(Nothing, m_Target)
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwPJProjects.")

        '-- add new UploadReady item to the tblCustomer table
        If Not m_Target.Field_Exists("tblCustomer", "UploadReady") Then
            ' Existing customer rows receive -1 through the named default constraint, and new rows
            ' that omit the column get the same value.
            sql = "alter table dbo.tblCustomer add UploadReady [smallint] NOT NULL CONSTRAINT [DF_tblCustomer_UploadReady] DEFAULT ((-1));"
            m_Target.Execute_Sql(sql)
        End If

        '---uspiFleetJobsNew
        tbl = New uspiFleetJobsNew(Nothing, m_Target)
        ' uspiFleetJobsNew was first processed in do_Update_1_0_70. This is the last do_Table call
        ' for it in this file.
        If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")

    End Sub

    ' ************************************************************************************************
    Public Sub do_Update_1_0_77()
        ' ************************************************************************************************
        '---Add new fields to tblSetup
        If Not m_Target.Field_Exists("tblSetup", "RALDAVIADisplayOneJob") Then
            ' The single change in this step adds a NOT NULL flag with a default of 0, guarded so
            ' that a rerun does nothing.
            Dim Sql As String
            Sql = "alter table dbo.tblSetup add RALDAVIADisplayOneJob [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIADisplayOneJob] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

    End Sub

End Class
