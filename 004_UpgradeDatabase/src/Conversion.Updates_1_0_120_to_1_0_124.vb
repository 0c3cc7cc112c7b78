' Applies the schema changes for database versions 1.0.120 through 1.0.124 to the database held in
' m_Target, with one public method per version. Each method mixes guarded ALTER statements with
' rebuilds of views and stored procedures through do_Table. The guards check Field_Exists or
' Field_Size first, so a rerun leaves an already-changed column alone. Any do_Table call that
' returns False throws an exception naming the object, which stops the rest of that method. The
' methods share only m_Target and do_Table from the partial class.
Imports System.Data.SqlClient
Imports MIRORIA
Imports SSSettings.SSSettings
Imports ObraVan.ObraVan
Imports System.Security.Permissions
Partial Public Class Conversion
    Inherits Object
    Implements IConversion

    ''' <summary>
    ''' Widens two login-style columns to nvarchar(255), rebuilds eight customer and prospect
    ''' procedures, and adds the BillAddressMapping setting.
    ''' </summary>
    Public Sub do_Update_1_0_120()
        ' The threshold 255 * 2 = 510 matches nvarchar(255) counted in bytes at two bytes per
        ' character, so the widening runs only while the column reports fewer than 510.
        If m_Target.Field_Size("tblCustomer", "CCreateUser") < 255 * 2 Then
            ' The view is dropped before the column change and rebuilt only after it. If the alter
            ' fails after the drop, a rerun still finds the size below 510, skips the drop because
            ' the view is gone, and retries the alter and the rebuild.
            If m_Target.View_Exists("vwSearchEquipment") Then
                m_Target.Execute_Sql("drop view dbo.vwSearchEquipment")
            End If
            m_Target.Execute_Sql("alter table dbo.tblCustomer alter column CCreateUser nvarchar(255) null")
            ' The view is recreated from its definition class against m_Target. A False return
            ' from do_Table aborts the method before any of the later steps run.
            Dim _vwSearchEquipment As ITable = New vwSearchEquipment(Nothing, m_Target)
            If Not do_Table(Nothing, _vwSearchEquipment, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwSearchEquipment.")
        End If

        ' Changing the column to not null makes SQL Server reject the statement if any existing
        ' row holds null in ALogin.
        If m_Target.Field_Size("tblAuditLog", "ALogin") < 255 * 2 Then
            m_Target.Execute_Sql("alter table dbo.tblAuditLog alter column ALogin nvarchar(255) not null")
        End If
        ' These procedures are rebuilt on every run, with no version or existence check. They are
        ' rebuilt one after another, and the first failure stops the ones below it.
        Dim _uspCustomerAdd As ITable = New uspCustomerAdd(Nothing, m_Target)
        If Not do_Table(Nothing, _uspCustomerAdd, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCustomerAdd.")
        Dim _uspCustomerFromProspect As ITable = New uspCustomerFromProspect(Nothing, m_Target)
        If Not do_Table(Nothing, _uspCustomerFromProspect, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCustomerFromProspect.")
        Dim _uspJobFromProspectJob As ITable = New uspJobFromProspectJob(Nothing, m_Target)
        If Not do_Table(Nothing, _uspJobFromProspectJob, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
        Dim _uspLocationFromProspectLocation As ITable = New uspLocationFromProspectLocation(Nothing, m_Target)
        If Not do_Table(Nothing, _uspLocationFromProspectLocation, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")
        Dim _uspLocationOrJobAdd As ITable = New uspLocationOrJobAdd(Nothing, m_Target)
        If Not do_Table(Nothing, _uspLocationOrJobAdd, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspLocationOrJobAdd.")
        Dim _uspProspectAdd As ITable = New uspProspectAdd(Nothing, m_Target)
        If Not do_Table(Nothing, _uspProspectAdd, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectAdd.")
        Dim _uspProspectFromCustomer As ITable = New uspProspectFromCustomer(Nothing, m_Target)
        If Not do_Table(Nothing, _uspProspectFromCustomer, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectFromCustomer.")
        Dim _uspProspectLocationFromLocation As ITable = New uspProspectLocationFromLocation(Nothing, m_Target)
        If Not do_Table(Nothing, _uspProspectLocationFromLocation, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectLocationFromLocation.")

        ' Adding a NOT NULL column with a default fills every existing tblSetup row with 0, so the
        ' statement succeeds on a populated table.
        If Not m_Target.Field_Exists("tblSetup", "BillAddressMapping") Then
            Dim _sql As String = "alter table dbo.tblSetup add BillAddressMapping smallint NOT NULL CONSTRAINT DF_tblSetup_BillAddressMapping DEFAULT ((0));"
            m_Target.Execute_Sql(_sql)
        End If

    End Sub
    ''' <summary>
    ''' Adds estimate, cost and address flag columns to tblSetup, tblSetup2 and tblCustomer, then
    ''' rebuilds report views and several procedures.
    ''' </summary>
    Public Sub do_Update_1_0_121()

        If Not m_Target.Field_Exists("tblSetup", "ESTCUDF") Then
            ' ESTCUDF, ESTJUDF and EnableCost default to -1, so existing rows receive -1. The
            ' customer and tblSetup2 flags further down default to 0.
            Dim _sql As String = "alter table dbo.tblSetup add ESTCUDF smallint NOT NULL CONSTRAINT DF_tblSetup_ESTCUDF DEFAULT ((-1));"
            m_Target.Execute_Sql(_sql)
        End If
        If Not m_Target.Field_Exists("tblSetup", "ESTJUDF") Then
            Dim _sql As String = "alter table dbo.tblSetup add ESTJUDF smallint NOT NULL CONSTRAINT DF_tblSetup_ESTJUDF DEFAULT ((-1));"
            m_Target.Execute_Sql(_sql)
        End If

        If Not m_Target.Field_Exists("tblSetup", "EnableCost") Then
            Dim _sql As String = "alter table dbo.tblSetup add EnableCost smallint NOT NULL CONSTRAINT DF_tblSetup_EnableCost DEFAULT ((-1));"
            m_Target.Execute_Sql(_sql)
        End If

        If Not m_Target.Field_Exists("tblCustomer", "ResetJobItemQty") Then
            Dim _sql As String = "alter table dbo.tblCustomer add ResetJobItemQty smallint NOT NULL CONSTRAINT DF_tblCustomer_ResetJobItemQty DEFAULT ((0));"
            m_Target.Execute_Sql(_sql)
        End If


        ' The tblSetup2 setting and the tblCustomer column at the next check are guarded
        ' separately. A database that already has one of them still gets the other.
        If Not m_Target.Field_Exists("tblSetup2", "QBDisableServiceAddrByCustomer") Then
            Dim _sql As String = "alter table dbo.tblSetup2 add QBDisableServiceAddrByCustomer smallint NOT NULL CONSTRAINT DF_tblSetup2_QBDisableServiceAddrByCustomer DEFAULT ((0));"
            m_Target.Execute_Sql(_sql)
        End If

        If Not m_Target.Field_Exists("tblCustomer", "QBDisableServiceAddr") Then
            Dim _sql As String = "alter table dbo.tblCustomer add QBDisableServiceAddr smallint NOT NULL CONSTRAINT DF_tblCustomer_QBDisableServiceAddr DEFAULT ((0));"
            m_Target.Execute_Sql(_sql)
        End If

        ' Report views and procedures are rebuilt only after all the column additions above. Any
        ' of them that reads a new column therefore finds it in place.
        Dim _vwReportCustomers As ITable = New vwReportCustomers(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportCustomers, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportCustomers.")
        Dim _vwReportJobs As ITable = New vwReportJobs(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportJobs, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobs.")
        Dim _vwReportLocations As ITable = New vwReportLocations(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportLocations, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportLocations.")
        Dim _vwReportProspects As ITable = New vwReportProspects(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportProspects, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspects.")
        Dim _vwReportProspectJobs As ITable = New vwReportProspectJobs(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportProspectJobs, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspectJobs.")
        Dim _vwReportProspectLocations As ITable = New vwReportProspectLocations(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportProspectLocations, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspectLocations.")
        Dim _uspProspectLocationOrJobAdd As ITable = New uspProspectLocationOrJobAdd(Nothing, m_Target)
        If Not do_Table(Nothing, _uspProspectLocationOrJobAdd, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectLocationOrJobAdd.")

        ' These three rebuilds follow the report views in the same order-sensitive chain; a
        ' failure here leaves the report views already rebuilt.
        Dim _uspiFleetEstimateAdd As ITable = New uspiFleetEstimateAdd(Nothing, m_Target)
        If Not do_Table(Nothing, _uspiFleetEstimateAdd, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspiFleetEstimateAdd.")
        Dim _vwiFleet_WorkForceDetail As ITable = New vwiFleet_WorkForceDetail(Nothing, m_Target)
        If Not do_Table(Nothing, _vwiFleet_WorkForceDetail, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
        Dim _uspGetScheduler As ITable = New uspGetScheduler(Nothing, m_Target)
        If Not do_Table(Nothing, _uspGetScheduler, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGetScheduler.")

    End Sub
    ''' <summary>
    ''' Repeats, as a step of its own, the uspJobFromProspectJob rebuild also done in
    ''' do_Update_1_0_120, with no schema change.
    ''' </summary>
    Public Sub do_Update_1_0_122()

        Dim _uspJobFromProspectJob As ITable = New uspJobFromProspectJob(Nothing, m_Target)
        If Not do_Table(Nothing, _uspJobFromProspectJob, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspJobFromProspectJob.")

    End Sub
    ''' <summary>
    ''' Makes no column changes; it rebuilds the history procedure and nine report views. They are
    ''' rebuilt in the order written, and the first failure stops the ones after it.
    ''' </summary>
    Public Sub do_Update_1_0_123()
        Dim _uspAppendHistory As ITable = New uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, _uspAppendHistory, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspAppendHistory.")

        ' vwReportJobs was also rebuilt in do_Update_1_0_121. Running it again here applies its
        ' definition once more after uspAppendHistory.
        Dim _vwReportJobs As ITable = New vwReportJobs(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportJobs, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobs.")

        Dim _vwReportJobCommission As ITable = New vwReportJobCommission(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportJobCommission, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobCommission.")

        Dim _vwReportJobAdditionalTime As ITable = New vwReportJobAdditionalTime(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportJobAdditionalTime, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobAdditionalTime.")

        Dim _vwReportScheduling As ITable = New vwReportScheduling(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportScheduling, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduling.")

        Dim _vwReportScheduleAdditionalDates As ITable = New vwReportScheduleAdditionalDates(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportScheduleAdditionalDates, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")

        Dim _vwReportScheduleAdditionalEmployees As ITable = New vwReportScheduleAdditionalEmployees(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportScheduleAdditionalEmployees, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")

        Dim _vwReportAssetUsage As ITable = New vwReportAssetUsage(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportAssetUsage, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportAssetUsage.")

        Dim _vwReportTimesheets As ITable = New vwReportTimesheets(Nothing, m_Target)
        If Not do_Table(Nothing, _vwReportTimesheets, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportTimesheets.")

    End Sub
    ''' <summary>
    ''' Adds a GlobalTaxCalc tinyint defaulting to 0 to four header tables and a sales tax code
    ''' column to two item tables. It then rebuilds uspAppendHistory.
    ''' </summary>
    Public Sub do_Update_1_0_124()

        ' Each table is checked on its own, so a partly applied earlier run adds only the columns
        ' still missing.
        If Not m_Target.Field_Exists("tblCustomer", "GlobalTaxCalc") Then
            Dim _sql As String = "alter table dbo.tblCustomer add GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblCustomer_GlobalTaxCalc DEFAULT ((0));"
            m_Target.Execute_Sql(_sql)
        End If
        If Not m_Target.Field_Exists("tblHistory", "GlobalTaxCalc") Then
            Dim _sql As String = "alter table dbo.tblHistory add GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblHistory_GlobalTaxCalc DEFAULT ((0));"
            m_Target.Execute_Sql(_sql)
        End If
        If Not m_Target.Field_Exists("tblPurchaseOrder", "GlobalTaxCalc") Then
            Dim _sql As String = "alter table dbo.tblPurchaseOrder add GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblPurchaseOrder_GlobalTaxCalc DEFAULT ((0));"
            m_Target.Execute_Sql(_sql)
        End If
        If Not m_Target.Field_Exists("tblBill", "GlobalTaxCalc") Then
            Dim _sql As String = "alter table dbo.tblBill add GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblBill_GlobalTaxCalc DEFAULT ((0));"
            m_Target.Execute_Sql(_sql)
        End If
        ' The tax code columns are nullable and have no default, so existing item rows hold null
        ' until something writes a code.
        If Not m_Target.Field_Exists("tblBillItem", "BItemSalesTaxCode") Then
            Dim _sql As String = "alter table dbo.tblBillItem add BItemSalesTaxCode nvarchar(25) NULL;"
            m_Target.Execute_Sql(_sql)
        End If
        If Not m_Target.Field_Exists("tblPurchaseOrderItem", "POItemSalesTaxCode") Then
            Dim _sql As String = "alter table dbo.tblPurchaseOrderItem add POItemSalesTaxCode nvarchar(25) NULL;"
            m_Target.Execute_Sql(_sql)
        End If
        ' uspAppendHistory is rebuilt last, after tblHistory.GlobalTaxCalc exists, just as it was
        ' rebuilt in do_Update_1_0_123. Any reference it makes to the new column resolves at
        ' rebuild time.
        Dim _uspAppendHistory As ITable = New uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, _uspAppendHistory, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspAppendHistory.")

    End Sub
End Class
