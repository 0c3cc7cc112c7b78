Imports SSSettings.Settings
Imports MiroRia.SmartDatabase
Imports ObraVan.Helper
Imports ObraVan.ModGlobals
Imports MiroRia
Imports ObraVan

Partial Public Class Conversion
	Implements IConversion

	''' <summary>
	''' Applies the schema steps for versions 1.0.143 through 1.0.146 to m_Target, with one public
	''' method per version. Most steps rebuild a single function, procedure, trigger or view by
	''' passing a new object to do_Table. When do_Table returns False, the step throws an exception
	''' naming that object, so the rest of the method is skipped and the steps already done stay
	''' applied. Settings columns are added only when Field_Exists reports them missing, so a rerun
	''' after a partial failure passes over columns that are already there. The local orig stays
	''' Nothing throughout, so every object is built with Nothing and m_Target, and uspGetScheduler
	''' is rebuilt in both 1.0.143 and 1.0.145.
	''' </summary>
	Public Sub do_Update_1_0_143()
		Dim tbl As ITable
		Dim orig As Database = Nothing

		tbl = New fnRoundToNearest(orig, m_Target)
		' The rebuilds have no existence guard, so a rerun of this method starts again with
		' fnRoundToNearest and rebuilds every object up to the point of failure.
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnRoundToNearest.")
		End If

		' Gated at 1.0.143; uspCustomerLocations and vwReportTimesheets call it.
		tbl = New fnFormatCurrency(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnFormatCurrency.")
		End If

		orig = Nothing
		tbl = New usptmpWORpt(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpWORpt.")
		End If

		orig = Nothing
		tbl = New usptblBulkUpdateItemList(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptblBulkUpdateItemList.")
		End If

		orig = Nothing
		' From here to trigger1_tblSetup_raldaVia the triggers are rebuilt one at a time. If one
		' fails, the triggers before it are already rebuilt and those after it are not attempted.
		tbl = New trigger2_tblItemList_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trigger2_tblItemList_raldaVia.")
		End If

		orig = Nothing
		tbl = New trgEmployeeList_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgEmployeeList_raldaVia.")
		End If

		orig = Nothing
		tbl = New trgInventoryLocation(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgInventoryLocation.")
		End If

		orig = Nothing
		tbl = New trgQBNames(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgQBNames.")
		End If

		orig = Nothing
		tbl = New trgQBTaxCodes(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgQBTaxCodes.")
		End If

		orig = Nothing
		tbl = New trgSalesTax(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgSalesTax.")
		End If

		orig = Nothing
		tbl = New trgSetup2(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgSetup2.")
		End If

		orig = Nothing
		tbl = New trgSetupUDF(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgSetupUDF.")
		End If

		orig = Nothing
		tbl = New trgtblSalesTaxGroup(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgtblSalesTaxGroup.")
		End If

		orig = Nothing
		tbl = New trgtblSetupJobException(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgtblSetupJobException.")
		End If

		orig = Nothing
		tbl = New trgUserSchedule_Update(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgUserSchedule_Update.")
		End If

		orig = Nothing
		tbl = New trg_tblChecklistTaskResults_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trg_tblChecklistTaskResults_raldaVia.")
		End If

		orig = Nothing
		tbl = New trg_tblChecklistTask_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trg_tblChecklistTask_raldaVia.")
		End If

		orig = Nothing
		tbl = New trg_tblChecklist_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trg_tblChecklist_raldaVia.")
		End If

		orig = Nothing
		tbl = New trigger1_DeltblEquipment_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trigger1_DeltblEquipment_raldaVia.")
		End If

		orig = Nothing
		tbl = New trigger1_tblAssets_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trigger1_tblAssets_raldaVia.")
		End If

		orig = Nothing
		tbl = New trigger1_tblPriceLevel_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trigger1_tblPriceLevel_raldaVia.")
		End If

		orig = Nothing
		tbl = New trigger1_tblItemList_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trigger1_tblItemList_raldaVia.")
		End If

		orig = Nothing
		tbl = New trigger1_tblQBLists_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trigger1_tblQBLists_raldaVia.")
		End If

		orig = Nothing
		tbl = New trigger1_tblSetup_raldaVia(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trigger1_tblSetup_raldaVia.")
		End If

		' A NOT NULL column needs its default so existing tblSetup2 rows can be filled, and each
		' row gets 0. A rerun that finds the column skips the alter and keeps whatever values are
		' stored.
		If Not m_Target.Field_Exists("tblSetup2", "EnableNewCustomWOProcess") Then
			Dim sql As String = "alter table dbo.tblSetup2 " &
				"add EnableNewCustomWOProcess smallint not null CONSTRAINT [DF_tblSetup2_EnableNewCustomWOProcess] default ((0));"
			m_Target.Execute_Sql(sql)
		End If

		orig = Nothing
		' The new setting column is in place before the two custom work order report procedures
		' below are rebuilt.
		tbl = New usptmpWORptCustom(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpWORptCustom.")
		End If

		orig = Nothing
		tbl = New usptmpWORptCustomGetRecord(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpWORptCustomGetRecord.")
		End If

		orig = Nothing
		tbl = New vwSchedulerColor(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwSchedulerColor.")
		End If

		orig = Nothing
		' uspGetScheduler is rebuilt after vwSchedulerColor here, and again at the start of
		' do_Update_1_0_145.
		tbl = New uspGetScheduler(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetScheduler.")
		End If

	End Sub

	''' <summary>
	''' Rebuilds the work force and fleet queue objects and adds the EnableNewGetPostWOProcess
	''' setting. It then rebuilds the recurrence date function and the post work order procedures,
	''' stopping at the first rebuild that fails.
	''' </summary>
	Public Sub do_Update_1_0_144()
		Dim tbl As ITable
		Dim orig As Database = Nothing

		tbl = New vwiFleetWorforce(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwiFleetWorforce.")
		End If

		orig = Nothing
		tbl = New uspUpdateWorkForce(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspUpdateWorkForce.")
		End If

		orig = Nothing
		tbl = New uspGetFleetQueue(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetFleetQueue.")
		End If

		' Existing tblSetup2 rows get 0 from the default, and the column exists before
		' usptmpPostWorkOrders and usptmpPostWorkOrdersGetRecord are rebuilt.
		If Not m_Target.Field_Exists("tblSetup2", "EnableNewGetPostWOProcess") Then
			Dim sql As String = "alter table dbo.tblSetup2 " &
				"add EnableNewGetPostWOProcess smallint not null CONSTRAINT [DF_tblSetup2_EnableNewGetPostWOProcess] default ((0));"
			m_Target.Execute_Sql(sql)
		End If

		orig = Nothing
		tbl = New fnSchedRecurGetNextDate(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnSchedRecurGetNextDate.")
		End If

		orig = Nothing
		tbl = New usptmpPostWorkOrders(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpPostWorkOrders.")
		End If

		orig = Nothing
		tbl = New usptmpPostWorkOrdersGetRecord(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on usptmpPostWorkOrdersGetRecord.")
		End If

	End Sub

	''' <summary>
	''' Rebuilds uspGetScheduler first, then adds three columns and rebuilds the customer, report,
	''' contract and correspondence objects. ColorScheme is added just before the final
	''' uspCustomDatesAdd rebuild.
	''' </summary>
	Public Sub do_Update_1_0_145()
		Dim tbl As ITable
		Dim orig As Database = Nothing

		tbl = New uspGetScheduler(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetScheduler.")
		End If

		' SetupListVersion is nullable and has no default, so existing raldaVia_Settings rows hold
		' NULL until something writes a value.
		If Not m_Target.Field_Exists("raldaVia_Settings", "SetupListVersion") Then
			m_Target.Execute_Sql("alter table raldaVia_Settings " &
								 "add SetupListVersion [nvarchar](50) NULL;")
		End If

		' A bit NOT NULL column with default 0 gives every existing customer row 0, which is
		' false.
		If Not m_Target.Field_Exists("tblCustomer", "ToolNeedsUpdate") Then
			m_Target.Execute_Sql("alter table dbo.tblCustomer " &
								 "add ToolNeedsUpdate bit NOT NULL CONSTRAINT DF_tblCustomer_ToolNeedsUpdate DEFAULT ((0));")
		End If

		' Existing tblSetup rows get 0 from the default.
		If Not m_Target.Field_Exists("tblSetup", "QBOSendCustomerMemo") Then
			Dim sql As String = "alter table dbo.tblSetup " &
					"add QBOSendCustomerMemo smallint not null CONSTRAINT DF_tblSetup_QBOSendCustomerMemo default (0);"
			m_Target.Execute_Sql(sql)
		End If

		orig = Nothing
		' uspCustomerLocations is rebuilt after the tblCustomer and tblSetup columns above have
		' been added.
		tbl = New uspCustomerLocations(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspCustomerLocations.")
		End If

		orig = Nothing
		tbl = New vwReportProspectJobItems(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportProspectJobItems.")
		End If

		orig = Nothing
		tbl = New uspGetCustomerHistory(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetCustomerHistory.")
		End If

		orig = Nothing
		tbl = New vwContractInvoiceItem(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwContractInvoiceItem.")
		End If

		orig = Nothing
		tbl = New vwContractInvoice(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwContractInvoice.")
		End If

		orig = Nothing
		tbl = New vwCorrespondenceDue(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwCorrespondenceDue.")
		End If

		orig = Nothing
		tbl = New uspGetCorrespondences(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetCorrespondences.")
		End If

		' Existing tblSetup rows receive 4 from this default, not the 0 used by the other settings
		' in this method.
		If Not m_Target.Field_Exists("tblSetup", "ColorScheme") Then
			Dim sql As String = "alter table dbo.tblSetup " &
					"add ColorScheme smallint not null CONSTRAINT DF_tblSetup_ColorScheme default (4);"
			m_Target.Execute_Sql(sql)
		End If

		orig = Nothing
		tbl = New uspCustomDatesAdd(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspCustomDatesAdd.")
		End If

	End Sub

	''' <summary>
	''' Rebuilds uspiFleetJobsNew, adds six backup columns to tblSetup2, each behind its own
	''' existence check, and finishes by rebuilding uspJobRevenue.
	''' </summary>
	Public Sub do_Update_1_0_146()
		Dim tbl As ITable
		Dim orig As Database = Nothing


		tbl = New uspiFleetJobsNew(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
		End If

		' Existing rows get -1 here, while BackupsToKeep below gets 0, so the two backup defaults
		' differ.
		If Not m_Target.Field_Exists("tblSetup2", "EnableBackupPrompts") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 " &
					"add EnableBackupPrompts smallint not null constraint DF_tblSetup2_EnableBackupPrompts default (-1);")
		End If

		If Not m_Target.Field_Exists("tblSetup2", "BackupsToKeep") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 " &
					"add BackupsToKeep smallint not null constraint DF_tblSetup2_BackupsToKeep default (0);")
		End If

		' The default is counted in minutes: 4320 / 60 = 72 hours, which is 3 days, and every
		' existing row receives it.
		If Not m_Target.Field_Exists("tblSetup2", "BackupIntervalMinutes") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 " &
					"add BackupIntervalMinutes int not null constraint DF_tblSetup2_BackupIntervalMinutes default (4320);")
		End If

		' BackupStart, BackupComplete and BackupFolder are nullable and have no defaults, so
		' existing rows hold NULL in them.
		If Not m_Target.Field_Exists("tblSetup2", "BackupStart") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 " &
					"add BackupStart datetime null;")
		End If

		If Not m_Target.Field_Exists("tblSetup2", "BackupComplete") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 " &
					"add BackupComplete datetime null;")
		End If

		If Not m_Target.Field_Exists("tblSetup2", "BackupFolder") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 " &
					"add BackupFolder nvarchar(255) null;")
		End If

		orig = Nothing
		' This rebuild comes after all six backup columns, so a failure here leaves those columns
		' in place. A rerun then skips the columns and repeats only the two rebuilds.
		tbl = New uspJobRevenue(orig, m_Target)
		If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspJobRevenue.")
		End If

	End Sub

End Class
