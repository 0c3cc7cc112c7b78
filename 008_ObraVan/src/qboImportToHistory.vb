' Copies customers, invoices, estimates and sales receipts from QuickBooks Online into staging
' tables of a temporary database (tmpCustomerSync, tmpTransactionsImport,
' tmpTransactionsImportItems), and reads setup, list and history data from the main database. The
' customer, invoice, estimate and sales-receipt imports each open both databases, empty the
' staging tables they fill, and collect the source objects by Id. They then hand each object to a
' private writer for its header row and, for transactions, to a line writer for each sales-item
' line. The IsAdvancedInventory field is set at the start of each transaction import and read by
' the line writers, so those writers depend on that call order. ImportInvoiceBalances stages
' invoice balance rows and returns a UTC watermark, and AppendAdditionalNotes writes customer
' notes straight into the main database.
Imports System.Text
Imports System.Data.SqlClient
Imports MiroRia.Data
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.QueryFilter
Imports Intuit.Ipp.Exception
Imports ObraVan.MyQbo

Public Class qboImportToHistory

	''' <summary>
	''' Set from tblSetup.QBAdvancedInventory at the start of ImportInvoices, ImportEstimates and
	''' ImportSalesReceipts, and read by the three line writers to decide whether an ItemSite column
	''' is written. Because it is an instance field, it holds the value from the most recent of
	''' those calls on this object.
	''' </summary>
	Private IsAdvancedInventory As Boolean = False

	''' <summary>
	''' Refills tmpCustomerSync with one row per customer. All pages are collected into a dictionary
	''' first, and rows are written only after paging ends.
	''' </summary>
	Public Sub ImportCustomers(ByVal tmpConnectionString As String)
		Using tmpdb = My.GetAccessTempDatabase(tmpConnectionString)
			Using db = My.Get_Database()

				' The staging table is emptied first, so after the call it holds only this run's
				' customers.
				tmpdb.Execute_NonQuery("delete from tmpCustomerSync;")

				Dim qboCustDict As New Dictionary(Of String, Intuit.Ipp.Data.Customer)
				Dim qboCust As Intuit.Ipp.Data.Customer

				' StartPosition is 1-based. The first query asks for rows 1 to 500, and each later
				' query starts after the rows already returned.
				Dim startPos As Integer = 1
				Dim resultCount As Integer = 500
				' Active in(true, false) makes the query return inactive customers along with
				' active ones.
				Dim queryStr = "select * from Customer where Active in(true, false) StartPosition {0} MaxResults {1}"
				Dim query As String = String.Format(queryStr, startPos, resultCount)
				Dim services As QueryService(Of Customer) = MyQboModule.QboQueryService(Of Customer)("75")
				Dim readOnlyQboList = services.ExecuteIdsQuery(query, QueryOperationType.query)

				' Paging stops only when a page comes back empty, so one extra query always runs
				' after the last non-empty page.
				Do While readOnlyQboList.Count > 0

					' The LINQ filter is evaluated lazily while the For Each runs, so an Id added
					' earlier in the same pass is already excluded. When an Id repeats across
					' pages or within a page, the first occurrence is kept.
					Dim items = From i In readOnlyQboList Select i Where Not qboCustDict.ContainsKey(i.Id)

					For Each qboCust In items
						qboCustDict(qboCust.Id) = qboCust
					Next

					' Advancing by the actual row count rather than by resultCount keeps the
					' position correct when a page is short. For example, a page of 500 moves the
					' next StartPosition from 1 to 501.
					startPos += readOnlyQboList.Count

					query = String.Format(queryStr, startPos, resultCount)
					readOnlyQboList = services.ExecuteIdsQuery(query, QueryOperationType.query)

				Loop

				For Each qboCust In qboCustDict.Values

					ImportCustomer(db, tmpdb, qboCust)

				Next


			End Using
		End Using
	End Sub

	''' <summary>
	''' Builds the column list and the parameter-name list side by side, so an optional column and
	''' its parameter are always added together and stay in the same position. CListID holds the Id,
	''' CEditSequence holds the SyncToken, and CName holds the display name.
	''' </summary>
	Private Sub ImportCustomer(ByVal db As Database, ByVal tmpdb As Database, ByVal cust As Intuit.Ipp.Data.Customer)

		Dim params As New List(Of KeyValuePair(Of String, Object))
		Dim sql1 As New StringBuilder
		Dim sql2 As New StringBuilder

		sql1.Append("CListID, CEditSequence")
		sql2.Append("@CListID, @CEditSequence")

		params.Add(New KeyValuePair(Of String, Object)("@CListID", cust.Id))
		params.Add(New KeyValuePair(Of String, Object)("@CEditSequence", cust.SyncToken))


		' CParentRefID is written only when a parent reference exists. Otherwise the column is
		' left out of the insert entirely rather than written as null.
		If Not cust.ParentRef Is Nothing Then
			sql1.Append(", CParentRefID")
			sql2.Append(", @CParentRefID")
			params.Add(New KeyValuePair(Of String, Object)("@CParentRefID", cust.ParentRef.Value))
		End If


		sql1.Append(", CName")
		sql2.Append(", @CName")
		params.Add(New KeyValuePair(Of String, Object)("@CName", cust.DisplayName))

		' For a customer without a parent this yields "insert into tmpCustomerSync (CListID,
		' CEditSequence, CName) values(@CListID, @CEditSequence, @CName);".
		Dim sql As String = String.Format("insert into tmpCustomerSync ({0}) values({1});", sql1, sql2)

		tmpdb.Execute_NonQuery(sql, params)

	End Sub


	''' <summary>
	''' Returns Last Transaction Time UTC
	''' </summary>
	Public Function ImportInvoiceBalances(ByVal tmpConnectionString As String, ByVal txnId As String) As Date

		Using tmpdb = My.GetAccessTempDatabase(tmpConnectionString)
			Using db = My.Get_Database()

				' Stays Nothing when no invoice is found, and InsertTmpTransactionsImport treats
				' Nothing as nothing to stage.
				Dim qboObjects As Dictionary(Of String, Intuit.Ipp.Data.Invoice) = Nothing


				' A non-blank txnId selects single-invoice mode. The method fetches that one
				' invoice, updates its TxnNotFound flags, stages at most one row, and returns the
				' fixed floor date instead of a modification time.
				If Not String.IsNullOrWhiteSpace(txnId) Then

					Dim inv As Intuit.Ipp.Data.Invoice = Nothing

					Try
						' A 400 error whose message contains "Object Not Found" in any letter case
						' is swallowed, which leaves inv as Nothing so the invoice is treated as
						' missing. Any other IdsException is rethrown.
						inv = qboInvoiceOperations.GetSingleInvoiceById(txnId)

					Catch ex As Intuit.Ipp.Exception.IdsException
						If ex.ErrorCode <> 400 Then
							Throw ex
						End If

						If Not ex.Message.ToUpper.Contains("Object Not Found".ToUpper) Then
							Throw ex
						End If
					End Try

					If Not inv Is Nothing Then
						qboObjects = New Dictionary(Of String, Intuit.Ipp.Data.Invoice)(1)
						qboObjects(inv.Id) = inv
					End If

					' Runs whether or not the invoice was found. A missing invoice sets
					' TxnNotFound to -1 on matching history rows, and a found one resets it to 0.
					UpdateSingleTxnNotFound(db, txnId, inv)
					InsertTmpTransactionsImport(tmpdb, qboObjects)

					Return New Date(2001, 1, 1)

				Else 'all

					' Bulk mode starts from the InvoiceLastModifiedDate stored in USysInfo.
					Dim dt As Date

					Using cmd As New SqlClient.SqlCommand("select top 1 InvoiceLastModifiedDate from dbo.USysInfo;")
						dt = db.Execute_Scalar_Date_Fast(cmd)
					End Using


					' A stored date later than the floor date means only invoices modified after
					' it are fetched. When no date is stored, or the date is not past the floor,
					' the method instead fetches every invoice whose Id appears in the three
					' history tables.
					If dt <> Nothing AndAlso dt > New Date(2001, 1, 1) Then
						'get date modified from qbo

						dt = Date.SpecifyKind(dt, DateTimeKind.Utc)
						qboObjects = GetInvoicesByDateModified(dt)


					Else 'get qbo txn by id string

						qboObjects = GetInvoicesByTxnQueryStr(db)


					End If

					' Stages the rows and gets back the newest LastUpdatedTime among them. It is
					' Nothing when nothing was staged or when no invoice carried a modification
					' time.
					Dim maxUpdated As Date? = InsertTmpTransactionsImport(tmpdb, qboObjects)

					If Not maxUpdated Is Nothing Then
						' ToUniversalTime shifts a Local or Unspecified value from the machine's
						' local zone to UTC, so both sides of the next comparison are meant as
						' UTC.
						maxUpdated = maxUpdated.Value.ToUniversalTime
					End If

					' Returns the later of the newest staged modification time and the stored
					' date. When nothing newer was staged and a real stored date exists, the
					' stored date is returned unchanged.
					If Not maxUpdated Is Nothing AndAlso maxUpdated > dt Then

						Return maxUpdated.Value

					ElseIf dt <> Nothing AndAlso dt > New Date(2001, 1, 1) Then

						Return dt

					End If

				End If

				' Reached in bulk mode when nothing newer was staged and no stored date past the
				' floor exists.
				Return New Date(2001, 1, 1)

			End Using
		End Using

	End Function

	''' <summary>
	''' Returns Invoices as UTC
	''' </summary>
	Public Shared Function GetInvoicesByDateModified(ByVal startDate As Date) As Dictionary(Of String, Intuit.Ipp.Data.Invoice)

		' Returns every invoice whose Metadata.LastUpdatedTime is strictly after startDate, paged
		' 500 at a time and de-duplicated by Id in the same way as ImportCustomers.
		Dim qboObjects As New Dictionary(Of String, Intuit.Ipp.Data.Invoice)(500)


		Dim startPos As Integer = 1
		Dim resultCount As Integer = 500
		' Formatting happens in two stages. This first Format inserts the date and passes the text
		' "StartPosition {0} MaxResults {1}" through as argument 0, leaving its placeholders for
		' the paging Format below. In the date pattern, T and Z are copied literally, so the clock
		' time is written as-is and is not converted.
		Dim queryStr = String.Format("select * from Invoice where Metadata.LastUpdatedTime > '{1}' {0}", "StartPosition {0} MaxResults {1}", startDate.ToString("yyyy-MM-ddTHH:mm:ssZ"))
		Dim query As String = String.Format(queryStr, startPos, resultCount)
		Dim services As QueryService(Of Intuit.Ipp.Data.Invoice) = MyQboModule.QboQueryService(Of Intuit.Ipp.Data.Invoice)("75")
		Dim readOnlyQboList = services.ExecuteIdsQuery(query)

		Do While readOnlyQboList.Count > 0

			Dim items = From i In readOnlyQboList Select i Where Not qboObjects.ContainsKey(i.Id)

			For Each qboObject In items
				qboObjects(qboObject.Id) = qboObject
			Next

			startPos += readOnlyQboList.Count

			query = String.Format(queryStr, startPos, resultCount)
			readOnlyQboList = services.ExecuteIdsQuery(query)

		Loop

		Return qboObjects


	End Function


	''' <summary>
	''' Writes one tmpTransactionsImport row per invoice, with TxnType 'Invoice' and IsPending 0. It
	''' returns the latest LastUpdatedTime seen, or Nothing for a null or empty dictionary. The SQL
	''' text is built once and the parameter list is reused, being cleared for each invoice.
	''' </summary>
	Private Function InsertTmpTransactionsImport(ByVal tmpdb As Database, ByVal qboObjects As Dictionary(Of String, Intuit.Ipp.Data.Invoice)) As Date?

		If qboObjects Is Nothing OrElse qboObjects.Count = 0 Then
			Return Nothing
		End If

		' A capacity of 8 matches the eight parameters added for each invoice.
		Dim params As New List(Of KeyValuePair(Of String, Object))(8)
		Dim sql1 As String = "TxnID,  TxnType,  [Number],  TxnDate,  DueDate,  SalesTaxTotal,  Subtotal,  BalanceRemaining,  AppliedAmount,  IsPending"
		Dim sql2 As String = " @TxnID, 'Invoice', @Number,  @TxnDate, @DueDate, @SalesTaxTotal, @Subtotal, @BalanceRemaining, @AppliedAmount,  0"
		Dim sql As String = String.Format("insert into tmpTransactionsImport ({0}) values({1});", sql1, sql2)
		Dim lastMod As Date?

		For Each inv In qboObjects.Values

			params.Clear()

			params.Add(New KeyValuePair(Of String, Object)("@TxnID", inv.Id))
			params.Add(New KeyValuePair(Of String, Object)("@Number", inv.DocNumber.ToHtmlDecodeStringOrDBNull))

			' Keeps a running maximum. Invoices without metadata or without a specified
			' LastUpdatedTime do not affect it.
			If Not inv.MetaData Is Nothing AndAlso inv.MetaData.LastUpdatedTimeSpecified Then
				If lastMod Is Nothing Then
					lastMod = inv.MetaData.LastUpdatedTime

				ElseIf inv.MetaData.LastUpdatedTime > lastMod.Value Then
					lastMod = inv.MetaData.LastUpdatedTime

				End If
			End If

			' Dates are passed as text from ToString, so their format follows the current culture.
			' A missing date is stored as DBNull.
			If inv.TxnDateSpecified Then
				params.Add(New KeyValuePair(Of String, Object)("@TxnDate", inv.TxnDate.ToString))
			Else
				params.Add(New KeyValuePair(Of String, Object)("@TxnDate", DBNull.Value))
			End If

			If inv.DueDateSpecified Then
				params.Add(New KeyValuePair(Of String, Object)("@DueDate", inv.DueDate.ToString))
			Else
				params.Add(New KeyValuePair(Of String, Object)("@DueDate", DBNull.Value))
			End If

			Dim saleTax As Decimal? = Nothing
			Dim total As Decimal? = Nothing

			' The derived amounts work as follows. Subtotal is TotalAmt minus TotalTax, or
			' TotalAmt when there is no tax detail, or 0 when there is no total. AppliedAmount is
			' TotalAmt minus Balance, or 0 if either is missing. For example, a total of 107.50
			' with tax 7.50 and a balance of 40.00 gives a Subtotal of 100.00, a BalanceRemaining
			' of 40.00 and an AppliedAmount of 67.50.
			If inv.TotalAmtSpecified Then
				total = inv.TotalAmt
			End If

			If Not inv.TxnTaxDetail Is Nothing AndAlso inv.TxnTaxDetail.TotalTaxSpecified Then
				saleTax = inv.TxnTaxDetail.TotalTax

				params.Add(New KeyValuePair(Of String, Object)("@SalesTaxTotal", saleTax.Value))

			Else
				params.Add(New KeyValuePair(Of String, Object)("@SalesTaxTotal", CDec(0)))

			End If

			If total IsNot Nothing Then
				If saleTax IsNot Nothing Then
					params.Add(New KeyValuePair(Of String, Object)("@Subtotal", total - saleTax))
				Else
					params.Add(New KeyValuePair(Of String, Object)("@Subtotal", total))
				End If
			Else
				params.Add(New KeyValuePair(Of String, Object)("@Subtotal", CDec(0)))
			End If

			Dim balRem As Decimal? = Nothing

			If inv.BalanceSpecified Then
				balRem = inv.Balance
				params.Add(New KeyValuePair(Of String, Object)("@BalanceRemaining", balRem))
			Else
				params.Add(New KeyValuePair(Of String, Object)("@BalanceRemaining", CDec(0)))
			End If

			If total IsNot Nothing AndAlso balRem IsNot Nothing Then
				params.Add(New KeyValuePair(Of String, Object)("@AppliedAmount", total - balRem))
			Else
				params.Add(New KeyValuePair(Of String, Object)("@AppliedAmount", CDec(0)))
			End If

			tmpdb.Execute_NonQuery_Fast(sql, params)


		Next

		Return lastMod

	End Function

	Private Sub UpdateSingleTxnNotFound(ByVal db As Database, ByVal txnId As String, ByVal inv As Intuit.Ipp.Data.Invoice)

		Using cmd As New SqlCommand("update dbo.tblHistory set TxnNotFound = @pv where IsNull(TxnType, N'') = N'Invoice' and TxnNotFound <> @pv and IsNull(TxnId, N'') = @pid;" _
								& " update dbo.tblBatchInvoice set TxnNotFound = @pv where IsNull(TxnType, N'') = N'Invoice' and TxnNotFound <> @pv and IsNull(TxnId, N'') = @pid;" _
								& " update dbo.tblContractHistory set TxnNotFound = @pv where IsNull(TxnType, N'') = N'Invoice' and TxnNotFound <> @pv and IsNull(TxnId, N'') = @pid;")

			cmd.Parameters.AddWithValue("@pid", txnId)

			' An invoice object with a blank Id counts as not found, the same as Nothing.
			If inv Is Nothing OrElse String.IsNullOrWhiteSpace(inv.Id) Then
				cmd.Parameters.AddWithValue("@pv", -1)
			Else
				cmd.Parameters.AddWithValue("@pv", 0)
			End If
			db.Execute_NonQuery_Fast(cmd, False)
		End Using

	End Sub

	''' <summary>
	''' Reads every non-empty Invoice TxnId from the three history tables and fetches those invoices
	''' in batches of up to 500 Ids per "id in (...)" query. Results are merged by Id, so duplicate
	''' Ids from the union all collapse into one entry. The method returns Nothing when no Ids
	''' exist.
	''' </summary>
	Public Function GetInvoicesByTxnQueryStr(ByVal db As Database) As Dictionary(Of String, Intuit.Ipp.Data.Invoice)

		Dim sbTxn As New StringBuilder(5000)
		Dim txnRdCnt As Integer = 0
		Dim txnRdCntTotal As Integer = 0
		Dim txnAppend As Boolean = False
		Dim qboObjects As Dictionary(Of String, Intuit.Ipp.Data.Invoice) = Nothing
		Dim qboRetrieveLimit As Integer = 500

		Using cmd As New SqlClient.SqlCommand("select TxnId from dbo.tblHistory where IsNull(TxnType, N'') = N'Invoice' and IsNull(TxnId, N'') <> '' union all" _
							& " select TxnId from dbo.tblBatchInvoice where IsNull(TxnType, N'') = N'Invoice' and IsNull(TxnId, N'') <> '' union all" _
							& " select TxnId from dbo.tblContractHistory where IsNull(TxnType, N'') = N'Invoice' and IsNull(TxnId, N'') <> '';")

			Using rdr = db.Execute_DataReader(cmd, CommandBehavior.Default)

				While rdr.Read
					txnRdCnt += 1
					txnRdCntTotal += 1

					If txnAppend Then
						' Single quotes inside an Id are escaped with a backslash before the Id is
						' placed inside the quoted list.
						sbTxn.AppendFormat(",'{0}'", rdr.GetString(0).Replace("'", "\'"))
					Else
						txnAppend = True
						sbTxn.AppendFormat("select * from Invoice where id in ('{0}'", rdr.GetString(0).Replace("'", "\'"))
					End If

					' After the 500th Id, the list is closed and sent, and the counter and
					' txnAppend are reset so the next Id starts a new query. For example, 1,200
					' Ids produce two full batches inside the loop and a final batch of 200 after
					' it. With exactly 1,000 Ids, txnRdCnt ends at 0 and no extra query is sent.
					If txnRdCnt >= qboRetrieveLimit Then
						txnRdCnt = 0
						txnAppend = False
						sbTxn.Append(")")
						' The first batch's dictionary is taken as-is. Later batches are copied
						' into it, and an Id that appears again overwrites the earlier entry.
						If qboObjects Is Nothing Then
							qboObjects = qboInvoiceOperations.GetInvoicesByQueryString(sbTxn.ToString)

						Else
							Dim qboObjects2 = qboInvoiceOperations.GetInvoicesByQueryString(sbTxn.ToString)

							For Each qboObject In qboObjects2.Values
								qboObjects(qboObject.Id) = qboObject
							Next

						End If
						sbTxn.Clear()
					End If
				End While

			End Using

		End Using

		' No Ids at all gives Nothing. A count that ended exactly on a batch boundary returns what
		' was already fetched.
		If txnRdCntTotal = 0 Then
			Return Nothing

		ElseIf txnRdCnt = 0 Then

			Return qboObjects

		End If

		' Closes and sends the last, partly filled batch.
		sbTxn.Append(")")

		If qboObjects Is Nothing Then
			qboObjects = qboInvoiceOperations.GetInvoicesByQueryString(sbTxn.ToString)

		Else
			Dim qboObjects2 = qboInvoiceOperations.GetInvoicesByQueryString(sbTxn.ToString)

			For Each qboObject In qboObjects2.Values
				qboObjects(qboObject.Id) = qboObject
			Next

		End If

		Return qboObjects


	End Function

	''' <summary>
	''' Stages the invoices returned by GetInvoicesByDateRange for the given range, writing header
	''' rows and then line rows.
	''' </summary>
	Public Sub ImportInvoices(ByVal tmpConnectionString As String, ByVal startDate As Date?, ByVal endDate As Date?)

		Using tmpdb = My.GetAccessTempDatabase(tmpConnectionString)
			Using db = My.Get_Database()


				' The flag must be set before any ImportInvoice call, because ImportInvoiceLine
				' reads it. Any nonzero setting counts as true.
				Me.IsAdvancedInventory = db.Execute_Scalar_Integer("select top 1 QBAdvancedInventory from tblSetup") <> 0

				' Both staging tables are emptied, so they hold only this run's headers and lines.
				tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
				tmpdb.Execute_NonQuery("delete from tmpTransactionsImportItems;")

				Dim qboObjects As Dictionary(Of String, Intuit.Ipp.Data.Invoice) = qboInvoiceOperations.GetInvoicesByDateRange(startDate, endDate)

				For Each inv In qboObjects.Values

					ImportInvoice(db, tmpdb, inv)

				Next

			End Using
		End Using


	End Sub

	''' <summary>
	''' Writes the header row and then one item row per qualifying line. Tax defaults to 0 when no
	''' tax detail is given, and the subtotal stays 0 when no total is given. For example, a total
	''' of 53.25 with tax 3.25 stores a Subtotal of 50.00 and a SalesTaxTotal of 3.25.
	''' </summary>
	Private Sub ImportInvoice(ByVal db As Database, ByVal tmpdb As Database, ByVal inv As Intuit.Ipp.Data.Invoice)


		Dim params As New List(Of KeyValuePair(Of String, Object))

		Dim sqlItems As String = "CListID, TxnID, TxnType, TxnDate, [Number], Subtotal, SalesTaxTotal"
		Dim sqlVals As String = "@CListID, @TxnID, 'Invoice', @TxnDate, @Number, @sub, @tax"

		params.Add(New KeyValuePair(Of String, Object)("@CListID", inv.CustomerRef.Value))
		params.Add(New KeyValuePair(Of String, Object)("@TxnID", inv.Id))
		params.Add(New KeyValuePair(Of String, Object)("@TxnDate", inv.TxnDate.ToString))
		params.Add(New KeyValuePair(Of String, Object)("@Number", inv.DocNumber.ToHtmlDecodeStringOrDBNull))

		Dim tax As Decimal
		If Not inv.TxnTaxDetail Is Nothing AndAlso inv.TxnTaxDetail.TotalTaxSpecified Then
			tax = inv.TxnTaxDetail.TotalTax
		End If

		Dim sub1 As Decimal
		If inv.TotalAmtSpecified Then
			sub1 = inv.TotalAmt - tax
		End If

		params.Add(New KeyValuePair(Of String, Object)("@sub", sub1))
		params.Add(New KeyValuePair(Of String, Object)("@tax", tax))

		Dim sql As String = String.Format("insert into tmpTransactionsImport ({0}) values({1});", sqlItems, sqlVals)
		tmpdb.Execute_NonQuery(sql, params)


		If inv.Line Is Nothing Then
			Return
		End If

		' Counts only the lines that are kept, so ItemOrder runs 1, 2, 3 without gaps. For
		' example, the lines [sales item, subtotal, sales item] get ItemOrder 1 and 2.
		Dim index As Integer = 0

		For Each detail2 As Intuit.Ipp.Data.Line In inv.Line

			' Skips any line that is not a SalesItemLineDetail or that has no detail object.
			If Not detail2.DetailTypeSpecified OrElse detail2.DetailType <> LineDetailTypeEnum.SalesItemLineDetail OrElse detail2.AnyIntuitObject Is Nothing Then
				Continue For
			End If

			' The DetailType check above makes this object the sales-item detail, and the
			' assignment converts it to that type.
			Dim detail As Intuit.Ipp.Data.SalesItemLineDetail = detail2.AnyIntuitObject

			' A line without an item reference is skipped and does not use up an ItemOrder number.
			If detail.ItemRef Is Nothing Then
				Continue For
			End If

			index += 1
			ImportInvoiceLine(db, tmpdb, inv, detail2, detail, index)

		Next


	End Sub

	''' <summary>
	''' Writes one tmpTransactionsImportItems row, with a new ItemID from GetAccessNewGuid for each
	''' line.
	''' </summary>
	Private Sub ImportInvoiceLine(ByVal db As Database, ByVal tmpdb As Database, ByVal inv As Intuit.Ipp.Data.Invoice, ByVal li As Intuit.Ipp.Data.Line, ByVal detail As Intuit.Ipp.Data.SalesItemLineDetail, ByVal itemOrder As Integer)

		Dim params As New List(Of KeyValuePair(Of String, Object))

		Dim sqlItems As String = "ItemID, TxnID, ItemRef, ItemDesc, ItemQuantity, ItemRate, ItemAmount, ItemSalesTaxCode, ItemOrder"
		Dim sqlVals As String = "@ItemID, @TxnID, @ItemRef, @ItemDesc, @ItemQuantity, @ItemRate, @ItemAmount, @ItemSalesTaxCode, @ItemOrder"

		params.Add(New KeyValuePair(Of String, Object)("@ItemID", My.GetAccessNewGuid))
		params.Add(New KeyValuePair(Of String, Object)("@TxnID", inv.Id))
		params.Add(New KeyValuePair(Of String, Object)("@ItemRef", detail.ItemRef.name))

		params.Add(New KeyValuePair(Of String, Object)("@ItemDesc", li.Description.ReplaceChr10.ToHtmlDecodeStringOrDBNull))

		Dim qty As Decimal

		' A missing quantity counts as 1.
		If detail.QtySpecified Then
			qty = detail.Qty
		Else
			qty = 1
		End If

		Dim amt As Decimal

		If li.AmountSpecified Then
			amt = li.Amount
		End If

		Dim rate As Decimal

		' The rate is the amount divided by the quantity, rounded to 2 places away from zero, and
		' the amount is then recomputed from it. A quantity of 3 with an amount of 10.00 gives a
		' rate of 3.33 and a stored amount of 9.99. A quantity of 2 with an amount of 0.25 gives a
		' rate of 0.13 and an amount of 0.26. A zero quantity, a zero amount or a missing
		' AnyIntuitObject leaves the rate at 0, and the amount then also becomes 0.
		If Not detail.AnyIntuitObject Is Nothing AndAlso qty <> 0 AndAlso amt <> 0 Then
			rate = Math.Round(amt / qty, 2, MidpointRounding.AwayFromZero)
		End If

		amt = Math.Round(qty * rate, 2, MidpointRounding.AwayFromZero)

		params.Add(New KeyValuePair(Of String, Object)("@ItemQuantity", qty))
		params.Add(New KeyValuePair(Of String, Object)("@ItemRate", rate))
		params.Add(New KeyValuePair(Of String, Object)("@ItemAmount", amt))

		' Only a tax code equal to NON, in any letter case, stores "Non". Every other code,
		' including a missing one, stores "Tax".
		If Not detail.TaxCodeRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.TaxCodeRef.Value) AndAlso detail.TaxCodeRef.Value.ToUpper = "NON" Then
			params.Add(New KeyValuePair(Of String, Object)("@ItemSalesTaxCode", "Non"))
		Else
			params.Add(New KeyValuePair(Of String, Object)("@ItemSalesTaxCode", "Tax"))
		End If

		params.Add(New KeyValuePair(Of String, Object)("@ItemOrder", itemOrder))

		' The class Id is resolved to a name in tblQBLists, with single quotes doubled because the
		' value is placed inside the SQL text. The ItemClass column is added only when a non-blank
		' name is found.
		If Not detail.ClassRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.ClassRef.Value) Then
			Dim qboType As String
			qboType = CShort(QB_LIST_TYPE.Cust_Class).ToString
			Dim tmpClass = db.Execute_Scalar_String(String.Format("select top 1 QBName from dbo.tblQBLists where ListType = {0} and QBListID = '{1}'", qboType, detail.ClassRef.Value.Replace("'", "''")))

			If Not String.IsNullOrWhiteSpace(tmpClass) Then
				sqlItems &= ", ItemClass"
				sqlVals &= ", @ItemClass"
				params.Add(New KeyValuePair(Of String, Object)("@ItemClass", tmpClass))
			End If
		End If

		' ItemSite is written only when the advanced-inventory flag is on and the line names a
		' site.
		If Me.IsAdvancedInventory AndAlso Not detail.InventorySiteRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.InventorySiteRef.name) Then
			sqlItems &= ", ItemSite"
			sqlVals &= ", @ItemSite"
			params.Add(New KeyValuePair(Of String, Object)("@ItemSite", detail.InventorySiteRef.name))
		End If

		Dim sql2 As String = String.Format("insert into tmpTransactionsImportItems ({0}) values({1});", sqlItems, sqlVals)
		tmpdb.Execute_NonQuery(sql2, params)


	End Sub


	''' <summary>
	''' Works the same way as ImportInvoices, but pages the estimates itself with an optional
	''' TxnDate filter on date parts only. The start date is inclusive, and the end date is made
	''' inclusive by comparing below the following day. For example, a start and end on the same day
	''' D become TxnDate &gt;= D AND TxnDate &lt; D+1, which matches just that day.
	''' </summary>
	Public Sub ImportEstimates(ByVal tmpConnectionString As String, ByVal startDate As Date?, ByVal endDate As Date?)

		Using tmpdb = My.GetAccessTempDatabase(tmpConnectionString)
			Using db = My.Get_Database()

				Me.IsAdvancedInventory = db.Execute_Scalar_Integer("select top 1 QBAdvancedInventory from tblSetup") <> 0

				tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
				tmpdb.Execute_NonQuery("delete from tmpTransactionsImportItems;")

				Dim qboObjects As New Dictionary(Of String, Intuit.Ipp.Data.Estimate)
				Dim qboObject As Intuit.Ipp.Data.Estimate

				Dim startPos As Integer = 1
				Dim resultCount As Integer = 500
				Dim queryStr As String

				If startDate.HasValue AndAlso endDate.HasValue Then
					queryStr = "select * from Estimate where TxnDate >= '{1}' AND TxnDate < '{2}' {0}"
					' As in GetInvoicesByDateModified, argument 0 passes the paging text through,
					' and its {0} and {1} are filled by the Format call below.
					queryStr = String.Format(queryStr, "StartPosition {0} MaxResults {1}", startDate.Value.Date.ToString("yyyy-MM-dd"), endDate.Value.Date.AddDays(1).ToString("yyyy-MM-dd"))

				ElseIf startDate.HasValue Then
					queryStr = "select * from Estimate where TxnDate >= '{1}' {0}"
					queryStr = String.Format(queryStr, "StartPosition {0} MaxResults {1}", startDate.Value.Date.ToString("yyyy-MM-dd"))

				ElseIf endDate.HasValue Then
					queryStr = "select * from Estimate where TxnDate < '{1}' {0}"
					queryStr = String.Format(queryStr, "StartPosition {0} MaxResults {1}", endDate.Value.Date.AddDays(1).ToString("yyyy-MM-dd"))

				Else
					' With no dates, the paging placeholders are used directly.
					queryStr = "select * from Estimate StartPosition {0} MaxResults {1}"

				End If

				Dim query As String = String.Format(queryStr, startPos, resultCount)
				Dim services As QueryService(Of Estimate) = MyQboModule.QboQueryService(Of Estimate)("75")
				Dim readOnlyQboList = services.ExecuteIdsQuery(query, QueryOperationType.query)

				Do While readOnlyQboList.Count > 0

					Dim items = From i In readOnlyQboList Select i Where Not qboObjects.ContainsKey(i.Id)

					For Each qboObject In items
						qboObjects(qboObject.Id) = qboObject
					Next

					startPos += readOnlyQboList.Count

					query = String.Format(queryStr, startPos, resultCount)
					readOnlyQboList = services.ExecuteIdsQuery(query, QueryOperationType.query)

				Loop


				For Each est In qboObjects.Values

					ImportEstimate(db, tmpdb, est)

				Next

			End Using
		End Using


	End Sub

	''' <summary>
	''' Writes an estimate header with TxnType 'Estimate' and no total or tax columns, then one item
	''' row for each sales-item line, numbered as in ImportInvoice.
	''' </summary>
	Private Sub ImportEstimate(ByVal db As Database, ByVal tmpdb As Database, ByVal est As Intuit.Ipp.Data.Estimate)

		Dim params As New List(Of KeyValuePair(Of String, Object))

		Dim sqlItems As String = "CListID, TxnID, TxnType, TxnDate, [Number]"
		Dim sqlVals As String = "@CListID, @TxnID, 'Estimate', @TxnDate, @Number"

		params.Add(New KeyValuePair(Of String, Object)("@CListID", est.CustomerRef.Value))
		params.Add(New KeyValuePair(Of String, Object)("@TxnID", est.Id))
		params.Add(New KeyValuePair(Of String, Object)("@TxnDate", est.TxnDate.ToString))
		params.Add(New KeyValuePair(Of String, Object)("@Number", est.DocNumber.ToHtmlDecodeStringOrDBNull))

		Dim sql As String = String.Format("insert into tmpTransactionsImport ({0}) values({1});", sqlItems, sqlVals)
		tmpdb.Execute_NonQuery(sql, params)


		If est.Line Is Nothing Then
			Return
		End If

		Dim index As Integer = 0

		For Each detail2 As Intuit.Ipp.Data.Line In est.Line

			If Not detail2.DetailTypeSpecified OrElse detail2.DetailType <> LineDetailTypeEnum.SalesItemLineDetail OrElse detail2.AnyIntuitObject Is Nothing Then
				Continue For
			End If

			Dim detail As Intuit.Ipp.Data.SalesItemLineDetail = detail2.AnyIntuitObject

			If detail.ItemRef Is Nothing Then
				Continue For
			End If

			index += 1
			ImportEstimateLine(db, tmpdb, est, detail2, detail, index)

		Next

	End Sub

	''' <summary>
	''' Follows the same quantity, rounding, tax-code, class and site rules as ImportInvoiceLine,
	''' applied to an estimate line.
	''' </summary>
	Private Sub ImportEstimateLine(ByVal db As Database, ByVal tmpdb As Database, ByVal est As Intuit.Ipp.Data.Estimate, ByVal li As Intuit.Ipp.Data.Line, ByVal detail As Intuit.Ipp.Data.SalesItemLineDetail, ByVal itemOrder As Integer)

		Dim params As New List(Of KeyValuePair(Of String, Object))

		Dim sqlItems As String = "ItemID, TxnID, ItemRef, ItemDesc, ItemQuantity, ItemRate, ItemAmount, ItemSalesTaxCode, ItemOrder"
		Dim sqlVals As String = "@ItemID, @TxnID, @ItemRef, @ItemDesc, @ItemQuantity, @ItemRate, @ItemAmount, @ItemSalesTaxCode, @ItemOrder"

		params.Add(New KeyValuePair(Of String, Object)("@ItemID", My.GetAccessNewGuid))
		params.Add(New KeyValuePair(Of String, Object)("@TxnID", est.Id))
		params.Add(New KeyValuePair(Of String, Object)("@ItemRef", detail.ItemRef.name))

		params.Add(New KeyValuePair(Of String, Object)("@ItemDesc", li.Description.ReplaceChr10.ToHtmlDecodeStringOrDBNull))

		Dim qty As Decimal

		If detail.QtySpecified Then
			qty = detail.Qty
		Else
			qty = 1
		End If

		Dim amt As Decimal

		If li.AmountSpecified Then
			amt = li.Amount
		End If

		Dim rate As Decimal

		If Not detail.AnyIntuitObject Is Nothing AndAlso qty <> 0 AndAlso amt <> 0 Then
			rate = Math.Round(amt / qty, 2, MidpointRounding.AwayFromZero)
		End If

		amt = Math.Round(qty * rate, 2, MidpointRounding.AwayFromZero)

		params.Add(New KeyValuePair(Of String, Object)("@ItemQuantity", qty))
		params.Add(New KeyValuePair(Of String, Object)("@ItemRate", rate))
		params.Add(New KeyValuePair(Of String, Object)("@ItemAmount", amt))

		If Not detail.TaxCodeRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.TaxCodeRef.Value) AndAlso detail.TaxCodeRef.Value.ToUpper = "NON" Then
			params.Add(New KeyValuePair(Of String, Object)("@ItemSalesTaxCode", "Non"))
		Else
			params.Add(New KeyValuePair(Of String, Object)("@ItemSalesTaxCode", "Tax"))
		End If

		params.Add(New KeyValuePair(Of String, Object)("@ItemOrder", itemOrder))

		If Not detail.ClassRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.ClassRef.Value) Then
			Dim qboType As String
			qboType = CShort(QB_LIST_TYPE.Cust_Class).ToString
			Dim tmpClass = db.Execute_Scalar_String(String.Format("select top 1 QBName from dbo.tblQBLists where ListType = {0} and QBListID = '{1}'", qboType, detail.ClassRef.Value.Replace("'", "''")))

			If Not String.IsNullOrWhiteSpace(tmpClass) Then
				sqlItems &= ", ItemClass"
				sqlVals &= ", @ItemClass"
				params.Add(New KeyValuePair(Of String, Object)("@ItemClass", tmpClass))
			End If
		End If

		If Me.IsAdvancedInventory AndAlso Not detail.InventorySiteRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.InventorySiteRef.name) Then
			sqlItems &= ", ItemSite"
			sqlVals &= ", @ItemSite"
			params.Add(New KeyValuePair(Of String, Object)("@ItemSite", detail.InventorySiteRef.name))
		End If

		Dim sql2 As String = String.Format("insert into tmpTransactionsImportItems ({0}) values({1});", sqlItems, sqlVals)
		tmpdb.Execute_NonQuery(sql2, params)


	End Sub


	''' <summary>
	''' Works the same way as ImportEstimates, but for sales receipts, which are staged with TxnType
	''' 'Sales Receipts'.
	''' </summary>
	Public Sub ImportSalesReceipts(ByVal tmpConnectionString As String, ByVal startDate As Date?, ByVal endDate As Date?)

		Using tmpdb = My.GetAccessTempDatabase(tmpConnectionString)
			Using db = My.Get_Database()

				Me.IsAdvancedInventory = db.Execute_Scalar_Integer("select top 1 QBAdvancedInventory from tblSetup") <> 0

				tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
				tmpdb.Execute_NonQuery("delete from tmpTransactionsImportItems;")

				Dim qboObjects As New Dictionary(Of String, Intuit.Ipp.Data.SalesReceipt)
				Dim qboObject As Intuit.Ipp.Data.SalesReceipt

				Dim startPos As Integer = 1
				Dim resultCount As Integer = 500
				Dim queryStr As String

				If startDate.HasValue AndAlso endDate.HasValue Then
					queryStr = "select * from SalesReceipt where TxnDate >= '{1}' AND TxnDate < '{2}' {0}"
					queryStr = String.Format(queryStr, "StartPosition {0} MaxResults {1}", startDate.Value.Date.ToString("yyyy-MM-dd"), endDate.Value.Date.AddDays(1).ToString("yyyy-MM-dd"))

				ElseIf startDate.HasValue Then
					queryStr = "select * from SalesReceipt where TxnDate >= '{1}' {0}"
					queryStr = String.Format(queryStr, "StartPosition {0} MaxResults {1}", startDate.Value.Date.ToString("yyyy-MM-dd"))

				ElseIf endDate.HasValue Then
					queryStr = "select * from SalesReceipt where TxnDate < '{1}' {0}"
					queryStr = String.Format(queryStr, "StartPosition {0} MaxResults {1}", endDate.Value.Date.AddDays(1).ToString("yyyy-MM-dd"))

				Else
					queryStr = "select * from SalesReceipt StartPosition {0} MaxResults {1}"

				End If

				Dim query As String = String.Format(queryStr, startPos, resultCount)
				Dim services As QueryService(Of SalesReceipt) = MyQboModule.QboQueryService(Of SalesReceipt)("75")
				Dim readOnlyQboList = services.ExecuteIdsQuery(query, QueryOperationType.query)

				Do While readOnlyQboList.Count > 0

					Dim items = From i In readOnlyQboList Select i Where Not qboObjects.ContainsKey(i.Id)

					For Each qboObject In items
						qboObjects(qboObject.Id) = qboObject
					Next

					startPos += readOnlyQboList.Count

					query = String.Format(queryStr, startPos, resultCount)
					readOnlyQboList = services.ExecuteIdsQuery(query, QueryOperationType.query)

				Loop

				For Each sr In qboObjects.Values

					ImportSalesReceipt(db, tmpdb, sr)

				Next

			End Using
		End Using


	End Sub

	Private Sub ImportSalesReceipt(ByVal db As Database, ByVal tmpdb As Database, ByVal sr As Intuit.Ipp.Data.SalesReceipt)

		Dim params As New List(Of KeyValuePair(Of String, Object))

		Dim sqlItems As String = "CListID, TxnID, TxnType, TxnDate, [Number]"
		Dim sqlVals As String = "@CListID, @TxnID, 'Sales Receipts', @TxnDate, @Number"

		' A receipt without a customer reference is skipped completely: neither a header row nor
		' any line rows are written for it.
		If sr.CustomerRef Is Nothing OrElse String.IsNullOrWhiteSpace(sr.CustomerRef.Value) Then
			Return
		End If

		params.Add(New KeyValuePair(Of String, Object)("@CListID", sr.CustomerRef.Value))
		params.Add(New KeyValuePair(Of String, Object)("@TxnID", sr.Id))
		params.Add(New KeyValuePair(Of String, Object)("@TxnDate", sr.TxnDate.ToString))
		params.Add(New KeyValuePair(Of String, Object)("@Number", sr.DocNumber.ToHtmlDecodeStringOrDBNull))

		Dim sql As String = String.Format("insert into tmpTransactionsImport ({0}) values({1});", sqlItems, sqlVals)
		tmpdb.Execute_NonQuery(sql, params)


		If sr.Line Is Nothing Then
			Return
		End If

		Dim index As Integer = 0

		For Each detail2 As Intuit.Ipp.Data.Line In sr.Line

			If Not detail2.DetailTypeSpecified OrElse detail2.DetailType <> LineDetailTypeEnum.SalesItemLineDetail OrElse detail2.AnyIntuitObject Is Nothing Then
				Continue For
			End If

			Dim detail As Intuit.Ipp.Data.SalesItemLineDetail = detail2.AnyIntuitObject

			If detail.ItemRef Is Nothing Then
				Continue For
			End If

			index += 1
			ImportSalesReceiptLine(db, tmpdb, sr, detail2, detail, index)

		Next

	End Sub

	''' <summary>
	''' Works like ImportInvoiceLine, with added handling for the line whose ItemRef.Value is
	''' "SHIPPING_ITEM_ID".
	''' </summary>
	Private Sub ImportSalesReceiptLine(ByVal db As Database, ByVal tmpdb As Database, ByVal sr As Intuit.Ipp.Data.SalesReceipt, ByVal li As Intuit.Ipp.Data.Line, ByVal detail As Intuit.Ipp.Data.SalesItemLineDetail, ByVal itemOrder As Integer)

		Dim params As New List(Of KeyValuePair(Of String, Object))

		Dim sqlItems As String = "ItemID, TxnID, ItemRef, ItemDesc, ItemQuantity, ItemRate, ItemAmount, ItemSalesTaxCode, ItemOrder"
		Dim sqlVals As String = "@ItemID, @TxnID, @ItemRef, @ItemDesc, @ItemQuantity, @ItemRate, @ItemAmount, @ItemSalesTaxCode, @ItemOrder"
		Dim isShip As Boolean

		If detail.ItemRef.Value = "SHIPPING_ITEM_ID" Then
			isShip = True
		End If

		params.Add(New KeyValuePair(Of String, Object)("@ItemID", My.GetAccessNewGuid))
		params.Add(New KeyValuePair(Of String, Object)("@TxnID", sr.Id))

		' When a shipping line has no item name or no description, "(shipping)" is stored in its
		' place.
		If isShip AndAlso detail.ItemRef.name Is Nothing Then
			params.Add(New KeyValuePair(Of String, Object)("@ItemRef", "(shipping)"))
		Else
			params.Add(New KeyValuePair(Of String, Object)("@ItemRef", detail.ItemRef.name))
		End If


		If isShip AndAlso li.Description Is Nothing Then
			params.Add(New KeyValuePair(Of String, Object)("@ItemDesc", "(shipping)"))

		Else
			params.Add(New KeyValuePair(Of String, Object)("@ItemDesc", li.Description.ReplaceChr10.ToHtmlDecodeStringOrDBNull))

		End If

		Dim qty As Decimal

		If detail.QtySpecified Then
			qty = detail.Qty
		Else
			qty = 1
		End If

		Dim amt As Decimal

		If li.AmountSpecified Then
			amt = li.Amount
		End If

		Dim rate As Decimal

		If Not detail.AnyIntuitObject Is Nothing AndAlso qty <> 0 AndAlso amt <> 0 Then
			rate = Math.Round(amt / qty, 2, MidpointRounding.AwayFromZero)
		End If

		' A zero rate with a quantity of 1 and a nonzero amount can arise here only when the
		' detail's AnyIntuitObject is Nothing. For shipping, the amount then becomes the rate, so
		' an amount of 12.00 is kept as a rate of 12.00 and an amount of 12.00 rather than
		' dropping to 0.
		If isShip AndAlso rate = 0 AndAlso qty = 1 AndAlso amt <> 0 Then
			rate = amt
		End If


		amt = Math.Round(qty * rate, 2, MidpointRounding.AwayFromZero)

		params.Add(New KeyValuePair(Of String, Object)("@ItemQuantity", qty))
		params.Add(New KeyValuePair(Of String, Object)("@ItemRate", rate))
		params.Add(New KeyValuePair(Of String, Object)("@ItemAmount", amt))

		' An explicit NON code, in any letter case, stores "Non". Otherwise, a shipping line
		' stores "NON" and every other line stores "Tax".
		If Not detail.TaxCodeRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.TaxCodeRef.Value) AndAlso detail.TaxCodeRef.Value.ToUpper = "NON" Then
			params.Add(New KeyValuePair(Of String, Object)("@ItemSalesTaxCode", "Non"))
		ElseIf isShip Then
			params.Add(New KeyValuePair(Of String, Object)("@ItemSalesTaxCode", "NON"))
		Else
			params.Add(New KeyValuePair(Of String, Object)("@ItemSalesTaxCode", "Tax"))
		End If

		params.Add(New KeyValuePair(Of String, Object)("@ItemOrder", itemOrder))

		If Not detail.ClassRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.ClassRef.Value) Then
			Dim qboType As String
			qboType = CShort(QB_LIST_TYPE.Cust_Class).ToString
			Dim tmpClass = db.Execute_Scalar_String(String.Format("select top 1 QBName from dbo.tblQBLists where ListType = {0} and QBListID = '{1}'", qboType, detail.ClassRef.Value.Replace("'", "''")))

			If Not String.IsNullOrWhiteSpace(tmpClass) Then
				sqlItems &= ", ItemClass"
				sqlVals &= ", @ItemClass"
				params.Add(New KeyValuePair(Of String, Object)("@ItemClass", tmpClass))
			End If
		End If

		If Me.IsAdvancedInventory AndAlso Not detail.InventorySiteRef Is Nothing AndAlso Not String.IsNullOrWhiteSpace(detail.InventorySiteRef.name) Then
			sqlItems &= ", ItemSite"
			sqlVals &= ", @ItemSite"
			params.Add(New KeyValuePair(Of String, Object)("@ItemSite", detail.InventorySiteRef.name))
		End If

		Dim sql2 As String = String.Format("insert into tmpTransactionsImportItems ({0}) values({1});", sqlItems, sqlVals)
		tmpdb.Execute_NonQuery(sql2, params)

	End Sub

	''' <summary>
	''' Pages through the customers' Id and Notes and prepends each non-blank note, stamped with the
	''' local time, to the matching tblCustomer row. The column written depends on that row's
	''' RecordType. Both commands and their parameters are created once and reused for every
	''' customer, with only the values and cmd2's text changing.
	''' </summary>
	Public Sub AppendAdditionalNotes()

		Using db = My.Get_Database()
			Using cmd As New SqlClient.SqlCommand("select RecordType from dbo.tblCustomer where CListID = @id")

				Using cmd2 As New SqlCommand

					Dim paramId As SqlParameter = cmd.Parameters.Add("@id", SqlDbType.NVarChar, 255)
					Dim paramId2 As SqlParameter = cmd2.Parameters.Add("@id", SqlDbType.NVarChar, 255)
					Dim paramNote As SqlParameter = cmd2.Parameters.Add("@note", SqlDbType.NVarChar, -1)

					' Holds the Ids already handled, so a customer repeated across pages is
					' processed once.
					Dim importedCusts As New HashSet(Of String)
					Dim qboCust As Intuit.Ipp.Data.Customer

					Dim startPos As Integer = 1
					Dim resultCount As Integer = 500
					Dim queryStr = "select Id, Notes from Customer StartPosition {0} MaxResults {1}"
					Dim query As String = String.Format(queryStr, startPos, resultCount)
					Dim services As QueryService(Of Customer) = MyQboModule.QboQueryService(Of Customer)("75")
					Dim readOnlyQboList = services.ExecuteIdsQuery(query, QueryOperationType.query)

					Do While readOnlyQboList.Count > 0

						Dim items = From i In readOnlyQboList Select i Where Not importedCusts.Contains(i.Id)

						For Each qboCust In items

							importedCusts.Add(qboCust.Id)

							If Not String.IsNullOrWhiteSpace(qboCust.Notes) Then

								paramId.Value = qboCust.Id

								' Reads the customer's RecordType through the lookup command.
								Dim cnt = db.Execute_Scalar_Integer(cmd)

								' RecordType 0 or 1 writes to CNote, and 2 writes to
								' CJobInstructions. Any other value skips the customer, whose Id
								' is still recorded as handled.
								Select Case cnt
									Case 0, 1
										' The new note goes in front of the existing text, so the
										' newest entry appears first.
										cmd2.CommandText = "update dbo.tblCustomer set CNote = @note + IsNull(CNote, '') where CListID = @id"
									Case 2
										cmd2.CommandText = "update dbo.tblCustomer set CJobInstructions = @note + IsNull(CJobInstructions, '') where CListID = @id"
									Case Else
										Continue For
								End Select

								paramId2.Value = qboCust.Id
								' Produces "<current local time> - <notes with ReplaceChr10
								' applied>" followed by two CRLFs, which separate it from the
								' earlier text. The time format follows the current culture.
								paramNote.Value = String.Format("{1} - {2}{0}{0}", vbCrLf, Date.Now.ToString, qboCust.Notes.ReplaceChr10)
								db.Execute_NonQuery(cmd2)

							End If

						Next

						startPos += readOnlyQboList.Count

						query = String.Format(queryStr, startPos, resultCount)
						readOnlyQboList = services.ExecuteIdsQuery(query, QueryOperationType.query)

					Loop

				End Using
			End Using
		End Using


	End Sub

End Class
