' Applies the schema changes for three consecutive database versions to the database held in
' m_Target, with one public method per version. Each method runs column DDL through Execute_Sql
' only when Field_Exists or a precision lookup shows the change is still needed. Each method also
' calls do_Table to install functions, procedures and views, built as ITable objects over
' m_Target. Any do_Table call that returns False throws an Exception naming the object, which
' stops the method there and leaves the earlier steps applied. The guards let a method run again
' on a database it already changed without repeating its column additions or type changes.
Partial Public Class Conversion
	Implements IConversion

	''' <summary>
	''' Installs two objects, then adds eight settings columns to tblSetup2, three columns to
	''' tblUser and five to tblTimeStamps, then installs the rest of the objects for this version.
	''' Every step is its own block, so a throw stops the sequence partway through.
	''' </summary>
	Public Sub do_Update_1_0_195()
		'----------------------------------------
		Dim Table As ITable
		' Local Database passed as the first constructor argument of every ITable in this method;
		' m_Target is passed as the second.
		Dim Target As Database = Nothing

		' Installed before the column blocks below, unlike the other objects in this method, which
		' are installed only after the new columns are in place.
		Table = New fnRoundToNearest(Target, m_Target)
		' do_Table receives Nothing for three of its four arguments and the ITable as the second.
		' A False result becomes an exception whose message names the object, so a log shows
		' exactly which step stopped the upgrade.
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on fnRoundToNearest.")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblSetup2", "CalculateWeeklyOT")) Then
			' The Field_Exists guard makes the block a no-op on a rerun. Because the column is NOT
			' NULL, the default is needed so SQL Server can fill rows already in tblSetup2. Naming
			' the constraint DF_tblSetup2_CalculateWeeklyOT gives it a fixed name instead of a
			' generated one.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add CalculateWeeklyOT smallint not null constraint DF_tblSetup2_CalculateWeeklyOT default (0);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblSetup2", "WeeklyOTHours")) Then
			' The same pattern applies with a default of 40, so existing setup rows read 40 in
			' WeeklyOTHours, while the flag above starts at 0.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add WeeklyOTHours smallint not null constraint DF_tblSetup2_WeeklyOTHours default (40);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblSetup2", "CalculateDailyOT")) Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add CalculateDailyOT smallint not null constraint DF_tblSetup2_CalculateDailyOT default (0);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblSetup2", "DailyOTHours")) Then
			' Existing rows get 8 here and 12 in DoubleTimeOTHours below. These are smallint
			' columns, so each value must stay within -32768 to 32767.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add DailyOTHours smallint not null constraint DF_tblSetup2_DailyOTHours default (8);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblSetup2", "CalculateDoubleTimeOT")) Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add CalculateDoubleTimeOT smallint not null constraint DF_tblSetup2_CalculateDoubleTimeOT default (0);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblSetup2", "DoubleTimeOTHours")) Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add DoubleTimeOTHours smallint not null constraint DF_tblSetup2_DoubleTimeOTHours default (12);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblSetup2", "UseCaliforniaOTRule")) Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add UseCaliforniaOTRule smallint not null constraint DF_tblSetup2_UseCaliforniaOTRule default (0);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblSetup2", "FirstDayOfWorkWeek")) Then
			' Existing rows receive 7 through the named default, the same way the hour columns
			' receive theirs.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add FirstDayOfWorkWeek smallint not null constraint DF_tblSetup2_FirstDayOfWorkWeek default (7);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblUser", "Exempt")) Then
			' tblUser gets one NOT NULL flag defaulting to 0, so each existing user row starts at
			' 0.
			m_Target.Execute_Sql("alter table dbo.tblUser add Exempt smallint not null constraint DF_tblUser_Exempt default (0);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblUser", "OvertimePayrollItem")) Then
			' This column and DoubleTimePayrollItem are nullable with no default, so existing user
			' rows simply hold NULL and no constraint is created.
			m_Target.Execute_Sql("alter table dbo.tblUser add OvertimePayrollItem nvarchar(255) null;")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblUser", "DoubleTimePayrollItem")) Then
			m_Target.Execute_Sql("alter table dbo.tblUser add DoubleTimePayrollItem nvarchar(255) null;")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblTimeStamps", "RegularMins")) Then
			' Three int minute counters are added to tblTimeStamps, each NOT NULL with a named
			' default of 0. Every existing time stamp row therefore starts with 0 regular, 0
			' overtime and 0 double time minutes.
			m_Target.Execute_Sql("alter table dbo.tblTimeStamps add RegularMins int not null constraint DF_tblTimeStamps_RegularMins default (0);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblTimeStamps", "OvertimeMins")) Then
			m_Target.Execute_Sql("alter table dbo.tblTimeStamps add OvertimeMins int not null constraint DF_tblTimeStamps_OvertimeMins default (0);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblTimeStamps", "DoubleTimeMins")) Then
			m_Target.Execute_Sql("alter table dbo.tblTimeStamps add DoubleTimeMins int not null constraint DF_tblTimeStamps_DoubleTimeMins default (0);")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblTimeStamps", "OvertimePayrollItem")) Then
			' These payroll item columns mirror the two added to tblUser, with the same
			' nvarchar(255) NULL definition, and leave existing rows NULL.
			m_Target.Execute_Sql("alter table dbo.tblTimeStamps add OvertimePayrollItem nvarchar(255) null;")
		End If
		'----------------------------------------
		If Not (m_Target.Field_Exists("tblTimeStamps", "DoubleTimePayrollItem")) Then
			m_Target.Execute_Sql("alter table dbo.tblTimeStamps add DoubleTimePayrollItem nvarchar(255) null;")
		End If
		'----------------------------------------
		Target = Nothing
		' Target is reset to Nothing before each construction so the first constructor argument is
		' Nothing for every object, as it was for fnRoundToNearest.
		Table = New fnGetWeekNumber(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on fnGetWeekNumber.")
		End If
		'----------------------------------------
		Target = Nothing
		' From here every object is installed in a fixed order, and each one only after the
		' previous one succeeded. The first failure throws, and the objects after it are not
		' installed in that run.
		Table = New uspGetTimeSheets(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on uspGetTimeSheets.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New uspGetFirstDayOfWeek(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on uspGetFirstDayOfWeek.")
		End If
		'----------------------------------------
		Target = Nothing
		' The views are rebuilt after the tblSetup2, tblUser and tblTimeStamps columns above
		' already exist.
		Table = New vwReportTimesheets(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on vwReportTimesheets.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New vwSchedulerSearch(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on vwSchedulerSearch.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New vwReportJobs(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on vwReportJobs.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New vwReportInvoice(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on vwReportInvoice.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New fnNextCustomDate(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on fnNextCustomDate.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New usptmpPostWorkOrders(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on usptmpPostWorkOrders.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New usptmpPostWorkOrdersGetRecord(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on usptmpPostWorkOrdersGetRecord.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New usptmpWORpt(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on usptmpWORpt.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New vwContractInvoice(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on vwContractInvoice.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New uspGetSMSUnreadCount(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on uspGetSMSUnreadCount.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New uspCreateJobPaymentTotalsView(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on uspCreateJobPaymentTotalsView.")
		End If
		' Runs the procedure installed just above, once. The exception in the preceding block
		' means this call is reached only when do_Table reported success for
		' uspCreateJobPaymentTotalsView.
		m_Target.Execute_Sql("exec dbo.uspCreateJobPaymentTotalsView")
		'----------------------------------------
		Target = Nothing
		' This is the last step of the version, so reaching the end of the method means every
		' do_Table call in it returned True.
		Table = New usptmpWORptCustomGetRecord(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on usptmpWORptCustomGetRecord.")
		End If
		'----------------------------------------
	End Sub

	''' <summary>
	''' Widens eighteen money-like decimal columns across twelve tables, then installs five objects,
	''' ending with a second install of fnRoundToNearest.
	''' </summary>
	Public Sub do_Update_1_0_196()
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblBillItem' and c.name = 'BItemRate'") = 18) Then
			' The lookup joins sys.tables to sys.columns by object_id and reads the column's
			' precision. The ALTER runs only when that precision is exactly 18, so after one run
			' the column reports 21 and later runs skip it. decimal(21,7) keeps 7 digits after the
			' point and leaves 14 before it, so a value like 12345678901234.1234567 fits.
			m_Target.Execute_Sql("alter table tblBillItem alter column BItemRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblBulkUpdateItemList' and c.name = 'Price'") = 18) Then
			m_Target.Execute_Sql("alter table tblBulkUpdateItemList alter column Price decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblBulkUpdateItemList' and c.name = 'PurchaseCost'") = 18) Then
			m_Target.Execute_Sql("alter table tblBulkUpdateItemList alter column PurchaseCost decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblContractHistoryItem' and c.name = 'JItemRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblContractHistoryItem alter column JItemRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblContractHistoryItem' and c.name = 'JItemCost'") = 18) Then
			m_Target.Execute_Sql("alter table tblContractHistoryItem alter column JItemCost decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblContractItem' and c.name = 'JItemRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblContractItem alter column JItemRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblContractItem' and c.name = 'JItemCost'") = 18) Then
			m_Target.Execute_Sql("alter table tblContractItem alter column JItemCost decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblEquipment' and c.name = 'ERate'") = 18) Then
			m_Target.Execute_Sql("alter table tblEquipment alter column ERate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblHistoryItem' and c.name = 'JItemRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblHistoryItem alter column JItemRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblHistoryItem' and c.name = 'JItemCost'") = 18) Then
			m_Target.Execute_Sql("alter table tblHistoryItem alter column JItemCost decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblItemList' and c.name = 'Price'") = 18) Then
			m_Target.Execute_Sql("alter table tblItemList alter column Price decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblItemList' and c.name = 'PurchaseCost'") = 18) Then
			m_Target.Execute_Sql("alter table tblItemList alter column PurchaseCost decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblItemReceiptItem' and c.name = 'ItemReceiptItemRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblItemReceiptItem alter column ItemReceiptItemRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblJobItem' and c.name = 'JItemRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblJobItem alter column JItemRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblJobItem' and c.name = 'JItemCost'") = 18) Then
			m_Target.Execute_Sql("alter table tblJobItem alter column JItemCost decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblPriceBreak' and c.name = 'BaseRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblPriceBreak alter column BaseRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblPriceBreak' and c.name = 'AdditionalRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblPriceBreak alter column AdditionalRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblPriceBreakAbsolute' and c.name = 'AbsoluteRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblPriceBreakAbsolute alter column AbsoluteRate decimal(21,7);")
		End If
		'----------------------------------------
		If (m_Target.Execute_Scalar_Integer("select precision  from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = 'tblPurchaseOrderItem' and c.name = 'POItemRate'") = 18) Then
			m_Target.Execute_Sql("alter table tblPurchaseOrderItem alter column POItemRate decimal(21,7);")
		End If
		'----------------------------------------
		Dim Table As ITable
		' Declared after the ALTER blocks because only the install steps below need it. As in the
		' previous version, it is passed as Nothing to each ITable constructor.
		Dim Target As Database = Nothing

		' Objects are installed only after all the precision changes above have been applied. Any
		' False result throws and leaves the remaining objects for this version uninstalled.
		Table = New uspPricingUpdate(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on uspPricingUpdate.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New usptmpItemSearch(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on usptmpItemSearch.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New usptmpWORptCustom(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on usptmpWORptCustom.")
		End If
		'----------------------------------------
		Target = Nothing
		Table = New uspAppendContractHistory(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on uspAppendContractHistory.")
		End If
		'----------------------------------------
		Target = Nothing
		' fnRoundToNearest was already installed in the previous version. It is run through
		' do_Table again here, after the columns were widened to decimal(21,7).
		Table = New fnRoundToNearest(Target, m_Target)
		If Not (do_Table(Nothing, Table, Nothing, Nothing)) Then
			Throw New Exception("Upgrade failed on fnRoundToNearest.")
		End If
		'----------------------------------------
	End Sub

	''' <summary>
	''' Adds three nullable columns to tblPayment, each guarded by Field_Exists so that a rerun adds
	''' nothing. No objects are installed in this version.
	''' </summary>
	Public Sub do_Update_1_0_197()
		'----------------------------------------
		If Not m_Target.Field_Exists("tblPayment", "SaveProfileOnFileRespstat") Then
			' The columns are nullable with no default, so existing payment rows hold NULL. This
			' one holds at most one character.
			m_Target.Execute_Sql("alter table dbo.tblPayment add SaveProfileOnFileRespstat nvarchar(1) null;")
		End If
		'----------------------------------------
		If Not m_Target.Field_Exists("tblPayment", "SaveProfileOnFileResptext") Then
			' Holds up to 50 characters, and existing rows stay NULL.
			m_Target.Execute_Sql("alter table dbo.tblPayment add SaveProfileOnFileResptext nvarchar(50) null;")
		End If
		'----------------------------------------
		If Not m_Target.Field_Exists("tblPayment", "SaveProfileOnFileJsonResp") Then
			' nvarchar(max) has no fixed length limit, unlike the 1 and 50 character columns
			' above. Existing payment rows again start as NULL.
			m_Target.Execute_Sql("alter table dbo.tblPayment add SaveProfileOnFileJsonResp nvarchar(max) null;")
		End If
		'----------------------------------------
	End Sub
End Class
