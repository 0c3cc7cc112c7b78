' Applies three consecutive schema and data upgrade steps to the database reached through
' m_Target. The steps add columns, drop or create indexes, widen columns, rewrite report-layout
' values, and reinstall views, procedures and functions through do_Table. Most schema changes sit
' behind Field_Exists, Index_Exists, View_Exists or Field_Size checks, so rerunning a step skips
' work that is already done. A False result from any do_Table call throws an exception naming that
' object, which stops the rest of that method. Changes already executed earlier in the method are
' not rolled back by this code.
Partial Public Class Conversion
	Implements IConversion

	Public Sub do_Update_1_0_140()

		' These two helpers run before any of the guarded changes below, and in this order.
		update140FieldSizes
		AddCustomerAndEquipmentLinks
		'if index IX_tblCustomer_CFullName exists, drop it.
		If m_Target.Index_Exists("tblCustomer", "IX_tblCustomer_CFullName") Then
			' The Index_Exists guard means a rerun, after the index is gone, skips the DROP
			' instead of failing on a missing index.
			m_Target.Execute_Sql("DROP INDEX IX_tblCustomer_CFullName ON dbo.tblCustomer;")
		End If

		If Not m_Target.Field_Exists("tblEquipment", "Inactive") Then
			' Adding a NOT NULL column to a table that already has rows needs a default, and the
			' named DEFAULT constraint fills every existing row with 0.
			m_Target.Execute_Sql("alter table dbo.tblEquipment add Inactive smallint NOT NULL CONSTRAINT DF_tblEquipment_Inactive DEFAULT ((0));")
		End If

		If Not m_Target.Field_Exists("tblSetup2", "PostAsPendingBatch") Then
			Dim Sql As String
			' Same pattern as Inactive: existing tblSetup2 rows receive 0 through the named
			' default.
			Sql = "alter table dbo.tblSetup2 add PostAsPendingBatch smallint not null CONSTRAINT [DF_tblSetup2_PostAsPendingBatch] default (0);"
			m_Target.Execute_Sql(Sql)
		End If

		If Not m_Target.Field_Exists("raldaVia_Settings", "TruncEquipTime") Then
			Dim Sql As String
			' A bit column gets the same treatment, so existing settings rows start at 0.
			Sql = "alter table dbo.raldaVia_Settings add TruncEquipTime bit not null CONSTRAINT DF_raldaVia_Settings_TruncEquipTime DEFAULT ((0));"
			m_Target.Execute_Sql(Sql)
		End If

		If Not m_Target.Field_Exists("tblSetup", "RALDAVIAHideCost") Then
			Dim Sql As String
			Sql = "alter table dbo.tblSetup add RALDAVIAHideCost smallint not null CONSTRAINT [DF_tblSetup_RALDAVIAHideCost] default (0);"
			m_Target.Execute_Sql(Sql)
			' This runs only in the same pass that adds RALDAVIAHideCost, so a rerun never
			' overwrites a value already chosen. The scalar query has no WHERE, so it reads
			' tblSetup as a single row.
			If m_Target.Execute_Scalar_Integer(String.Format("Select RALDAVIAEnablePO from dbo.tblSetup")) = 0 Then
				' If RALDAVIAEnablePO reads 0, every tblSetup row gets -1 here; any other value
				' leaves the column at the default 0 set by the ALTER above.
				Sql = "update dbo.tblSetup set RALDAVIAHideCost = -1;"
				m_Target.Execute_Sql(Sql)
			End If
		End If

		If Not m_Target.Field_Exists("raldaVia_Settings", "NTTime") Then
			' Nullable columns need no default; existing rows simply hold NULL.
			m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add NTTime datetime NULL;")
		End If

		If Not m_Target.Field_Exists("raldaVia_Settings", "NTInfo") Then
			m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add NTInfo nvarchar(4000) NULL;")
		End If

		' do_Table is given only the object built over m_Target, and a False result aborts the
		' whole step with the object's name in the message.
		If Not do_Table(Nothing, New uspGetLastJobHistory(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetLastJobHistory.")

		'	if field CJobCustPO does not exist in table tblCustomer, add it.
		If Not m_Target.Field_Exists("tblCustomer", "CJobCustPO") Then
			Dim Sql As String
			'	add field CJobCustPO to table tblCustomer.
			Sql = "alter table dbo.tblCustomer add CJobCustPO nvarchar(50) null;"
			m_Target.Execute_Sql(Sql)
			'	update the column order for Customer Locations form so the new field appears in the correct order.
			Sql = "insert into tblUserSettings (UserId, FormName, Settings) " +
				"select UserId, 'CustomerLocations', '0' + CHAR(255) " +
				"from tblUser where (UIsActive = - 1) and (UDeleted = 0);"
			' Only users with UIsActive = -1 and UDeleted = 0 get a row. Because this runs inside
			' the CJobCustPO guard, a rerun after the column exists inserts no second set of
			' settings rows.
			m_Target.Execute_Sql(Sql)
		End If

		'	if field CJobCustPO does not exist in table tblHistory, add it.
		If Not m_Target.Field_Exists("tblHistory", "CJobCustPO") Then
			Dim Sql As String
			'	add field CJobCustPO to table tblHistory.
			Sql = "alter table dbo.tblHistory add CJobCustPO nvarchar(50) null;"
			' Unlike the tblCustomer branch, adding the column here is the only change and touches
			' no user settings.
			m_Target.Execute_Sql(Sql)
		End If

		' These objects are reinstalled after both CJobCustPO columns exist, one at a time; the
		' first failure throws and skips the rest.
		If Not do_Table(Nothing, New vwSearchAll(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwSearchAll.")
		If Not do_Table(Nothing, New vwSearchAllWithoutLastServiceDate(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwSearchAllWithoutLastServiceDate.")
		If Not do_Table(Nothing, New vwReportEquipment(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportEquipment.")
		If Not do_Table(Nothing, New vwiFleet_WorkForceDetail(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
		If Not do_Table(Nothing, New uspAppendHistory(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspAppendHistory.")
		If Not do_Table(Nothing, New fnLocationTabName(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on fnLocationTabName.")
		If Not do_Table(Nothing, New uspCustomerLocations(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspCustomerLocations.")
		If Not do_Table(Nothing, New uspiFleetJobsNew(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")

		If Not m_Target.Index_Exists("tblHistory", "IX_tblHistory_CName") Then
			' The index is created only when it is missing, on the PRIMARY filegroup, sorted
			' ascending on CName.
			m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblHistory_CName ON dbo.tblHistory (CName ASC) ON [PRIMARY];")
		End If

		' These four procedures are reinstalled after the IX_tblHistory_CName index step.
		If Not do_Table(Nothing, New uspGetCustomerHistory(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetCustomerHistory.")
		If Not do_Table(Nothing, New uspGetCustomerHistoryCount(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetCustomerHistoryCount.")
		If Not do_Table(Nothing, New uspGetCustomerDocuments(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetCustomerDocuments.")
		If Not do_Table(Nothing, New uspGetCustomerDocumentsCount(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetCustomerDocumentsCount.")

		If Not m_Target.Field_Exists("tblSetup2", "PostDateRange") Then
			' Existing tblSetup2 rows get the text 'This week' through the named default.
			Dim Sql As String = "alter table dbo.tblSetup2 add PostDateRange nvarchar(50) not null CONSTRAINT [DF_tblSetup2_PostDateRange] default 'This week';"
			m_Target.Execute_Sql(Sql)
		End If

		If Not m_Target.Field_Exists("tblSetup2", "PostFilterDatesBy") Then
			' Existing rows get 1, not 0, through this default.
			Dim Sql As String = "alter table dbo.tblSetup2 add PostFilterDatesBy smallint not null CONSTRAINT [DF_tblSetup2_PostFilterDatesBy] default ((1));"
			m_Target.Execute_Sql(Sql)
		End If

		If Not m_Target.Field_Exists("tblSetup2", "PostQBInvoiceDateOverride") Then
			' Existing rows get 'Completed Date' through the named default.
			Dim Sql As String = "alter table dbo.tblSetup2 add PostQBInvoiceDateOverride nvarchar(50) not null CONSTRAINT [DF_tblSetup2_PostQBInvoiceDateOverride] default 'Completed Date';"
			m_Target.Execute_Sql(Sql)
		End If

		If Not m_Target.Field_Exists("tblSetup2", "PostIncludeIncomplete") Then
			' Existing rows get 0 through the named default.
			Dim Sql As String = "alter table dbo.tblSetup2 add PostIncludeIncomplete smallint not null CONSTRAINT [DF_tblSetup2_PostIncludeIncomplete] default ((0));"
			m_Target.Execute_Sql(Sql)
		End If

	End Sub

	''' <summary>
	''' Has no guards: each run reinstalls both procedures. uspGetScheduler is installed again at
	''' the end of do_Update_1_0_142.
	''' </summary>
	Public Sub do_Update_1_0_141()

		If Not do_Table(Nothing, New uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetScheduler.")
		If Not do_Table(Nothing, New uspGetTimeSheetsJobIds(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetTimeSheetsJobIds.")

	End Sub

	''' <summary>
	''' Changes the widest set of objects of the three steps: EDescription, tax list ids, address
	''' sizes, report-layout labels and report views.
	''' </summary>
	Public Sub do_Update_1_0_142()

		' One counter serves all the tblReportLayout loops below; each For resets it.
		Dim i As Integer

		' A Field_Size result of -1 skips the whole block. Any other value drops
		' vwSearchEquipment, widens EDescription to nvarchar(max), then recreates the view, so the
		' view is gone only between those steps or if do_Table fails.
		If m_Target.Field_Size("tblEquipment", "EDescription") <> -1 Then
			If m_Target.View_Exists("vwSearchEquipment") Then
				' View_Exists keeps the DROP from failing when the view is already absent.
				m_Target.Execute_Sql("drop view dbo.vwSearchEquipment")
			End If
			m_Target.Execute_Sql("alter table dbo.tblEquipment alter column EDescription nvarchar(max) null")
			If Not do_Table(Nothing, New vwSearchEquipment(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwSearchEquipment.")
		End If

		' Each of the six nullable nvarchar(50) id columns has its own guard, so a partly
		' completed earlier run adds only the missing ones.
		If Not m_Target.Field_Exists("tblQBTaxCodes", "ListId") Then
			m_Target.Execute_Sql("alter table dbo.tblQBTaxCodes add ListId nvarchar(50) null;")
		End If
		If Not m_Target.Field_Exists("tblQBTaxCodes", "SalesTaxListId") Then
			m_Target.Execute_Sql("alter table dbo.tblQBTaxCodes add SalesTaxListId nvarchar(50) null;")
		End If
		If Not m_Target.Field_Exists("tblQBTaxCodes", "PurchaseTaxListId") Then
			m_Target.Execute_Sql("alter table dbo.tblQBTaxCodes add PurchaseTaxListId nvarchar(50) null;")
		End If
		If Not m_Target.Field_Exists("tblSalesTax", "ListId") Then
			m_Target.Execute_Sql("alter table dbo.tblSalesTax add ListId nvarchar(50) null;")
		End If
		If Not m_Target.Field_Exists("tblSalesTaxGroup", "TaxGroupListId") Then
			m_Target.Execute_Sql("alter table dbo.tblSalesTaxGroup add TaxGroupListId nvarchar(50) null;")
		End If
		If Not m_Target.Field_Exists("tblSalesTaxGroup", "TaxItemListId") Then
			m_Target.Execute_Sql("alter table dbo.tblSalesTaxGroup add TaxItemListId nvarchar(50) null;")
		End If

		If Not do_Table(Nothing, New vwJobTotals(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwJobTotals.")
		If Not do_Table(Nothing, New vwiFleetJobs(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwiFleetJobs.")

		' These five calls have no guard in this method and run on every execution, each with size
		' 255 and False.
		m_Target.AlterNVarCharSize("raldaVia_Jobs", "CSAddr1", 255, False)
		m_Target.AlterNVarCharSize("raldaVia_Jobs", "CSAddr2", 255, False)
		m_Target.AlterNVarCharSize("raldaVia_Jobs", "CSAddr3", 255, False)
		m_Target.AlterNVarCharSize("raldaVia_Jobs", "CSCity", 255, False)
		m_Target.AlterNVarCharSize("raldaVia_Jobs", "CSState", 255, False)

		If Not m_Target.Field_Exists("tblGCalEvents", "ErrorCount") Then
			' The named default fills existing event rows with 0.
			m_Target.Execute_Sql("alter table dbo.tblGCalEvents add ErrorCount int NOT NULL CONSTRAINT DF_tblGCalEvents_ErrorCount DEFAULT (0);")
		End If

		If Not do_Table(Nothing, New uspGCalEventsNew(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGCalEventsNew.")
		If Not do_Table(Nothing, New uspGetTimeSheets(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetTimeSheets.")
		' uspCustomerLocations is reinstalled a second time after do_Update_1_0_140 installed it.
		If Not do_Table(Nothing, New uspCustomerLocations(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspCustomerLocations.")

		' Builds the column name from i. For example, i = 3 gives "UPDATE tblReportLayout SET
		' cmbField3 = 'Internal PO' WHERE cmbField3 = 'Purchase order'". A rerun changes nothing,
		' because the WHERE clause matches only the old label.
		For i = 1 To 13
			Dim Sql As String = "UPDATE tblReportLayout SET cmbField" & CStr(i) & " = 'Internal PO' WHERE cmbField" & CStr(i) & " = 'Purchase order'"
			m_Target.Execute_Sql(Sql)
		Next

		' Same rename over the four group columns cmbGroup1 to cmbGroup4.
		For i = 1 To 4
			Dim Sql As String = "UPDATE tblReportLayout SET cmbGroup" & CStr(i) & " = 'Internal PO' WHERE cmbGroup" & CStr(i) & " = 'Purchase order'"
			m_Target.Execute_Sql(Sql)
		Next

		' Same rename over the four sort columns cmbSort1 to cmbSort4.
		For i = 1 To 4
			Dim Sql As String = "UPDATE tblReportLayout SET cmbSort" & CStr(i) & " = 'Internal PO' WHERE cmbSort" & CStr(i) & " = 'Purchase order'"
			m_Target.Execute_Sql(Sql)
		Next

		' Same rename over the four field columns fld1 to fld4.
		For i = 1 To 4
			Dim Sql As String = "UPDATE tblReportLayout SET fld" & CStr(i) & " = 'Internal PO' WHERE fld" & CStr(i) & " = 'Purchase order'"
			m_Target.Execute_Sql(Sql)
		Next

		For i = 1 To 4
			' REPLACE rewrites only the bracketed substring and keeps the rest of the filter text.
			' For example, [Purchase order] = 'X' becomes [Internal PO] = 'X'.
			Dim Sql As String = "UPDATE tblReportLayout SET fltr" & CStr(i) & " = REPLACE(fltr" & CStr(i) & ", '[Purchase order]', '[Internal PO]') WHERE fltr" & CStr(i) & " like '%[Purchase order]%'"
			m_Target.Execute_Sql(Sql)
		Next

		' The report views are reinstalled after the label renames, each failure aborting with the
		' view's name.
		If Not do_Table(Nothing, New vwReportAssetUsage(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportAssetUsage.")
		If Not do_Table(Nothing, New vwReportHistory(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportHistory.")
		If Not do_Table(Nothing, New vwReportHistoryAdditionalTime(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportHistoryAdditionalTime.")
		If Not do_Table(Nothing, New vwReportHistoryAssetUsage(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportHistoryAssetUsage.")
		If Not do_Table(Nothing, New vwReportHistoryAssigns(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportHistoryAssigns.")
		If Not do_Table(Nothing, New vwReportHistoryCommission(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportHistoryCommission.")
		If Not do_Table(Nothing, New vwReportHistoryItems(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportHistoryItems.")
		If Not do_Table(Nothing, New vwReportJobCommission(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportJobCommission.")
		If Not do_Table(Nothing, New vwReportJobItems(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportJobItems.")
		If Not do_Table(Nothing, New vwReportJobs(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportJobs.")
		If Not do_Table(Nothing, New vwReportProspectJobItems(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportProspectJobItems.")
		If Not do_Table(Nothing, New vwReportProspectJobs(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportProspectJobs.")
		If Not do_Table(Nothing, New vwReportScheduleAdditionalDates(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
		If Not do_Table(Nothing, New vwReportScheduleAdditionalEmployees(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
		If Not do_Table(Nothing, New vwReportScheduling(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportScheduling.")
		If Not do_Table(Nothing, New vwReportTimesheets(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on vwReportTimesheets.")

		' For each of the four filter slots on Timesheet layouts, a slot whose field is 'Timesheet
		' Start' or 'Timesheet End' is cleared. For example, i = 2 sets ck2 to 0 and fld2, fld2Op,
		' fld2Val1, fld2Val2 and fltr2 to NULL. Slots holding other fields are left alone.
		For i = 1 To 4
			Dim Sql As String = "UPDATE tblReportLayout SET ck" & CStr(i) & " = 0, fld" & CStr(i) & " = NULL, fld" & CStr(i) & "Op = NULL, fld" & CStr(i) & "Val1 = NULL, fld" & CStr(i) & "Val2 = NULL, fltr" & CStr(i) & " = NULL WHERE (rptType = 'Timesheet') AND (fld" & CStr(i) & " = 'Timesheet Start' OR fld" & CStr(i) & " = 'Timesheet End')"
			m_Target.Execute_Sql(Sql)
		Next

		If Not m_Target.Field_Exists("tblSetupScheduler", "ShowSummaryJobTotal") Then
			' Unlike the other flags in these steps, existing rows get -1 from this default.
			Dim Sql As String = "alter table dbo.tblSetupScheduler add ShowSummaryJobTotal smallint not null CONSTRAINT [DF_tblSetupScheduler_ShowSummaryJobTotal] default ((-1));"
			m_Target.Execute_Sql(Sql)
		End If

		' This second install of uspGetScheduler comes after every schema change in this step.
		If Not do_Table(Nothing, New uspGetScheduler(Nothing, m_Target), Nothing, Nothing) Then Throw New System.Exception("Upgrade failed on uspGetScheduler.")

	End Sub

End Class
