' Database schema upgrades, one public Sub per step, each run against the connection held in
' m_Target. Each step adds columns or tables only after Field_Exists or Table_Exists reports them
' missing, so running a step again skips schema changes already made. Stored procedures, functions
' and views are handed to do_Table on every run, outside any existence check. A False result from
' do_Table throws an exception, which stops the step at that point. Data backfills sit inside the
' branch that adds their columns, so they run only on the pass that creates those columns.
Imports SSDB

Partial Public Class Conversion
	Implements IConversion

#Region " 1.0.x Upgrades "

	''' <summary>
	''' Adds the switch and settings table for emailing batch invoices, then passes the batch
	''' invoice and batch work order procedures to do_Table.
	''' </summary>
	Public Sub do_Update_1_0_185()

		'	Email Batch Invoice

		If Not m_Target.Field_Exists("tblSetup2", "EnableEmailBatchInvoiceAfterPosting") Then
			' Existing rows need a value for a NOT NULL column, so the named default fills every
			' current tblSetup2 row with 0.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add EnableEmailBatchInvoiceAfterPosting smallint not null constraint DF_tblSetup2_EnableEmailBatchInvoiceAfterPosting default (0);")
		End If
		If Not m_Target.Table_Exists("tblSetupEmailBatchInvoice") Then
			' The table object gets Nothing for its first argument and m_Target as its connection,
			' the same pattern every do_Table call here uses.
			Dim tbl As ITable = New tblSetupEmailBatchInvoice(Nothing, m_Target)
			If Not do_Table(Nothing, tbl, Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblSetupEmailBatchInvoice.")
			' Seed rows are inserted only in the branch that has just created the table, so a
			' rerun does not insert them again.
			tbl.Insert_Initial_Data()
		End If

		' These three objects have no existence check and go to do_Table on every run of this
		' step.
		If Not do_Table(Nothing, New uspGetBatchInvoices(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGetBatchInvoices.")

		If Not do_Table(Nothing, New usptmpPostBatchWorkOrders(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpPostBatchWorkOrders.")

		If Not do_Table(Nothing, New usptmpPostBatchWorkOrdersGetRecord(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpPostBatchWorkOrdersGetRecord.")

	End Sub

	Public Sub do_Update_1_0_186()

		'	Reschedule All Jobs

		If Not m_Target.Field_Exists("tblSetup2", "EnableRescheduleAllJobs") Then
			' This column is NOT NULL with a named default, so existing setup rows read 0 until
			' changed.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add EnableRescheduleAllJobs smallint not null constraint DF_tblSetup2_EnableRescheduleAllJobs default (0);")
		End If

		' This function goes to do_Table on every run, whether or not the column above was just
		' added.
		If Not do_Table(Nothing, New fnContractLengthToString(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on fnContractLengthToString.")

	End Sub

	Public Sub do_Update_1_0_187()

		' This procedure is handed over before the tblSetup2 column below is added; nothing in
		' this step orders the two.
		If Not do_Table(Nothing, New uspRescheduleRecurringService(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")

		If Not m_Target.Field_Exists("tblSetup2", "LastSyncAllCustomersFromModifiedDate") Then
			' The column is nullable with no default, so existing rows hold NULL until something
			' writes a date.
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add LastSyncAllCustomersFromModifiedDate datetime null;")
		End If

	End Sub

	Public Sub do_Update_1_0_188()

		' The copy below runs only when UpdateOrder is first added, so later reruns never
		' overwrite ordering values already in the column.
		If Not m_Target.Field_Exists("tblHistoryItem", "UpdateOrder") Then
			m_Target.Execute_Sql("Alter Table dbo.tblHistoryItem add UpdateOrder float null;")
			' This seeds every existing item's UpdateOrder from its JItemSortOrder. For example,
			' an item with sort order 3 gets UpdateOrder 3.0.
			m_Target.Execute_Sql("update dbo.tblHistoryItem set UpdateOrder = JItemSortOrder;")
		End If

		If Not m_Target.Field_Exists("tblHistoryItem", "TxnLineId") Then
			m_Target.Execute_Sql("alter table dbo.tblHistoryItem add TxnLineId nvarchar(50) null;")
		End If
		If Not m_Target.Field_Exists("tblContractHistoryItem", "TxnLineId") Then
			m_Target.Execute_Sql("alter table dbo.tblContractHistoryItem add TxnLineId nvarchar(50) null;")
		End If

		If Not do_Table(Nothing, New uspUpdateJobItemOrder(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspUpdateJobItemOrder.")

		' Only CBAddr1 is tested. The other eighteen columns are added in the same branch and are
		' expected to be present whenever CBAddr1 is.
		If Not m_Target.Field_Exists("tblContractHistory", "CBAddr1") Then
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CBAddr1 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CBAddr2 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CBAddr3 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CBAddr4 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CBCity nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CBState nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CBPostalCode nvarchar(30) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CSAddr1 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CSAddr2 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CSAddr3 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CSAddr4 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CSCity nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CSState nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CSPostalCode nvarchar(30) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CClass nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CTermsRef nvarchar(255) null;")
			' The default 'None' is four characters, so it fits in nvarchar(6). Existing history
			' rows get 'None' until the copy below replaces it.
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CPreferredSendMethod nvarchar(6) not null constraint [DF_tblContractHistory_CPreferredSendMethod] default (('None'));")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CSalesTaxCodeRef nvarchar(3) null;")
			m_Target.Execute_Sql("alter table dbo.tblContractHistory add CItemSalesTaxRef nvarchar(255) null;")

			' Snapshots the current customer fields onto each contract history row through an
			' inner join on CustomerId. A history row with no matching tblCustomer row keeps NULLs
			' and the 'None' default.
			Dim SQL = "UPDATE h " &
							"SET CBAddr1 = c.CBAddr1, CBAddr2 = c.CBAddr2, CBAddr3 = c.CBAddr3, CBAddr4 = c.CBAddr4, " &
							"    CBCity = c.CBCity, CBState = c.CBState, CBPostalCode = c.CBPostalCode, " &
							"    CSAddr1 = c.CSAddr1, CSAddr2 = c.CSAddr2, CSAddr3 = c.CSAddr3, CSAddr4 = c.CSAddr4, " &
							"    CSCity = c.CSCity, CSState = c.CSState, CSPostalCode = c.CSPostalCode, " &
							"    CClass = c.CClass, CTermsRef = c.CTermsRef, CPreferredSendMethod = c.CPreferredSendMethod, " &
							"    CSalesTaxCodeRef = c.CSalesTaxCodeRef, CItemSalesTaxRef =  c.CItemSalesTaxRef " &
							"FROM tblContractHistory AS h INNER JOIN tblCustomer AS c ON h.CustomerId = c.CustomerId"

			m_Target.Execute_Sql(SQL)

		End If

		' This procedure and the two views below go to do_Table after the contract history columns
		' are in place.
		If Not do_Table(Nothing, New uspAppendContractHistory(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspAppendContractHistory.")

		If Not do_Table(Nothing, New vwContractHistoryTotals(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwContractHistoryTotals.")
		If Not do_Table(Nothing, New vwContractHistoryInvoice(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwContractHistoryInvoice.")

		' As with tblContractHistory, CBAddr1 alone guards all twenty batch invoice columns and
		' the backfill that follows.
		If Not m_Target.Field_Exists("tblBatchInvoice", "CBAddr1") Then
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CBAddr1 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CBAddr2 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CBAddr3 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CBAddr4 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CBCity nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CBState nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CBPostalCode nvarchar(30) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSAddr1 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSAddr2 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSAddr3 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSAddr4 nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSCity nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSState nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSPostalCode nvarchar(30) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CClass nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CTermsRef nvarchar(255) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CJobCustPO nvarchar(50) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSalesRepRef nvarchar(5) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CSalesTaxCodeRef nvarchar(3) null;")
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CItemSalesTaxRef nvarchar(255) null;")

			' For each batch invoice, linked tblHistory rows are ranked by COALESCE(CompleteDate,
			' ScheduledStart), newest first, and only RowNum = 1 is copied. For example, a history
			' completed on day 5 and one only scheduled for day 9 rank as 9 then 5, so the day-9
			' row supplies the fields. Rows with both dates NULL sort last. Ties are broken
			' arbitrarily. Invoices with no linked history are not updated.
			Dim SQL = ";WITH cte AS (" &
								"	SELECT bi.BatchInvoiceId, h.HistoryId, h.CBAddr1, h.CBAddr2, h.CBAddr3, h.CBAddr4, h.CBCity, h.CBState, h.CBPostalCode, " &
								"		   h.CSAddr1, h.CSAddr2, h.CSAddr3, h.CSAddr4, h.CSCity, h.CSState, h.CSPostalCode, " &
								"		   h.CClass, h.CTermsRef, h.CJobCustPO, h.CSalesRepRef, h.CSalesTaxCodeRef, h.CItemSalesTaxRef, " &
								"		   ROW_NUMBER() OVER(PARTITION BY bi.BatchInvoiceId ORDER BY COALESCE(h.CompleteDate, h.ScheduledStart) DESC) AS RowNum " &
								"	FROM tblBatchInvoice AS bi INNER JOIN " &
								"		 tblBatchInvoiceHistory AS bih ON bih.BatchInvoiceId = bi.BatchInvoiceId INNER JOIN " &
								"		 tblHistory AS h ON h.HistoryId = bih.HistoryId " &
								")" &
								"UPDATE bi " &
								"SET CBAddr1 = cte.CBAddr1, CBAddr2 = cte.CBAddr2, CBAddr3 = cte.CBAddr3, CBAddr4 = cte.CBAddr4, CBCity = cte.CBCity, CBState = cte.CBState, CBPostalCode = cte.CBPostalCode, " &
								"	CSAddr1 = cte.CSAddr1, CSAddr2 = cte.CSAddr2, CSAddr3 = cte.CSAddr3, CSAddr4 = cte.CSAddr4, CSCity = cte.CSCity, CSState = cte.CSState, CSPostalCode = cte.CSPostalCode, " &
								"	CClass = cte.CClass, CTermsRef = cte.CTermsRef, CJobCustPO = cte.CJobCustPO, CSalesRepRef = cte.CSalesRepRef, " &
								"CSalesTaxCodeRef = cte.CSalesTaxCodeRef, CItemSalesTaxRef = cte.CItemSalesTaxRef " &
								"FROM cte INNER JOIN tblBatchInvoice AS bi ON bi.BatchInvoiceId = cte.BatchInvoiceId " &
								"WHERE RowNum = 1"

			m_Target.Execute_Sql(SQL)

		End If

		' Existing batch invoices get TxnModified = 0 from the named default.
		If Not m_Target.Field_Exists("tblBatchInvoice", "TxnModified") Then
			m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add TxnModified smallint not null constraint DF_tblBatchInvoice_TxnModified default (0);")
		End If

		' Patch188 records whether the one-time permission change below has been applied; it
		' starts at 0 for the existing row.
		If Not m_Target.Field_Exists("USysInfo", "Patch188") Then
			m_Target.Execute_Sql("alter table dbo.USysInfo add Patch188 bit not null CONSTRAINT DF_USysInfo_Patch188 DEFAULT ((0));")
		End If
		' Only the first USysInfo row returned is read, and the change runs only while its flag is
		' still 0.
		If m_Target.Execute_Scalar_Integer("select top 1 Patch188 from dbo.USysInfo") = 0 Then
			' Passes each user's Permissions02 and 9 to dbo.fnBitFlagClear and sets Patch188 to 1
			' in the same transaction. The flag then makes reruns skip the change, so users keep
			' any later permission edits.
			m_Target.Execute_Sql("begin transaction update dbo.tblUser set Permissions02 = dbo.fnBitFlagClear(Permissions02, 9); update dbo.USysInfo set Patch188 = 1; commit transaction")
		End If

		' ClosingDate is nullable with no default, so existing setup rows read NULL.
		If Not m_Target.Field_Exists("tblSetup2", "ClosingDate") Then
			m_Target.Execute_Sql("alter table dbo.tblSetup2 add ClosingDate datetime null;")
		End If

		' This view goes to do_Table on every run of this step.
		If Not do_Table(Nothing, New vwReportAudits(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportAudits.")

		If Not m_Target.Field_Exists("tblQboKeysEx", "TSheetExpires") Then
			' Both token columns are nullable, so existing key rows stay NULL until a value is
			' saved.
			m_Target.Execute_Sql("alter table dbo.tblQboKeysEx add TSheetExpires datetime null;")
		End If
		If Not m_Target.Field_Exists("tblQboKeysEx", "TSheetAccessToken") Then
			' nvarchar(4000) is the largest fixed-length nvarchar size SQL Server allows.
			m_Target.Execute_Sql("alter table dbo.tblQboKeysEx add TSheetAccessToken nvarchar(4000) null;")
		End If

		' The user and name columns below are each checked on their own, so a partly applied
		' earlier run still gets the missing ones added.
		If Not m_Target.Field_Exists("tblUser", "QBListId") Then
			m_Target.Execute_Sql("alter table dbo.tblUser add QBListId nvarchar(50) null;")
		End If
		If Not m_Target.Field_Exists("tblUser", "TSheetId") Then
			m_Target.Execute_Sql("alter table dbo.tblUser add TSheetId int null;")
		End If
		If Not m_Target.Field_Exists("tblUser", "TSheetDate") Then
			m_Target.Execute_Sql("alter table dbo.tblUser add TSheetDate datetime null;")
		End If
		If Not m_Target.Field_Exists("tblQBNames", "TSheetId") Then
			m_Target.Execute_Sql("alter table dbo.tblQBNames add TSheetId int null;")
		End If
		If Not m_Target.Field_Exists("tblQBNames", "TSheetDate") Then
			m_Target.Execute_Sql("alter table dbo.tblQBNames add TSheetDate datetime null;")
		End If
		' Unlike tblSetupEmailBatchInvoice, no initial data is inserted after this table is
		' created.
		If Not m_Target.Table_Exists("tblTSheetJobs") Then
			If Not do_Table(Nothing, New tblTSheetJobs(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on tblTSheetJobs.")
		End If
		' The function is handed to do_Table before the procedure, and both are handed over on
		' every run.
		If Not do_Table(Nothing, New fnTSheetFullName(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on fnTSheetFullName.")
		If Not do_Table(Nothing, New uspTSheetJobMatch(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspTSheetJobMatch.")

		If Not m_Target.Field_Exists("tblCustomer", "BatchProfileId") Then
			' Nullable with no default, so existing customers start with a NULL BatchProfileId.
			m_Target.Execute_Sql("alter table dbo.tblCustomer add BatchProfileId nvarchar(50) null;")
		End If

		' This view is handed to do_Table after the column above has been added.
		If Not do_Table(Nothing, New vwSaveProfileOnFile(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwSaveProfileOnFile.")

		If Not m_Target.Field_Exists("USysInfo", "IsCampaignValid") Then
			' Existing USysInfo rows get 0 from the named default.
			m_Target.Execute_Sql("alter table dbo.USysInfo add IsCampaignValid smallint not null constraint DF_USysInfo_IsCampaignValid default (0);")
		End If

		' This view goes to do_Table on every run of this step.
		If Not do_Table(Nothing, New vwReportContract(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportContract.")

	End Sub

	''' <summary>
	''' Hands two views to do_Table and adds a switch to tblSetup, not tblSetup2.
	''' </summary>
	Public Sub do_Update_1_0_189()

		If Not do_Table(Nothing, New vwWaitingList(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwWaitingList.")

		If Not do_Table(Nothing, New vwSchedulerSearch(Nothing, m_Target), Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwSchedulerSearch.")

		If Not m_Target.Field_Exists("tblSetup", "TSheetEnabled") Then
			' NOT NULL with a named default, so existing tblSetup rows read 0.
			m_Target.Execute_Sql("alter table dbo.tblSetup add TSheetEnabled smallint not null constraint DF_tblSetup_TSheetEnabled default (0);")
		End If

	End Sub

#End Region

End Class
