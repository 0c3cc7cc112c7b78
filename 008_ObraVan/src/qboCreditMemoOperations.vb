Imports System.Data.SqlClient
Imports Intuit.Ipp.Data

''' <summary>
''' Credit memos in QuickBooks Online: sent and modified like invoices, with negated amounts, and
''' written for a refunded payment.
''' </summary>
Public Class qboCreditMemoOperations

    Public Sub SendCreditMemo(customerId As String, pisBatch As Boolean, pJobBillType As Integer, ByRef data(,) As String, iAdd As Interop.QBFC16.ICreditMemoAdd,
                              batchStartDate As Date, batchEndDate As Date)
        Using db As MiroRia.Data.Database = Get_Database()
            Dim su As New Setup(db)
            ' IsCA is shared state read later by ReadCustomer and RefundQBPayment, so it must be
            ' set before ReadCustomer runs.
            IsCA = su.IsCA
            su.IsCreditMemo = True
            su.IsBatch = pisBatch
            su.JobBillType = pJobBillType
            su.CustomerIdStr = customerId
            su.BatchStartDate = batchStartDate
            su.BatchEndDate = batchEndDate
            Dim memo As New CreditMemo
            ' The customer row supplies the email, the CA tax calculation and SchedDate. The
            ' memo's CustomerRef, however, comes from iAdd's ListID and not from customerId.
            ReadCustomer(db, su, customerId, memo)
            memo.CustomerRef.ObjectOrNew.Value = iAdd.CustomerRef.ListID.GetValue
            Header(db, su, memo, iAdd.RefNumber, iAdd.TxnDate, iAdd.BillAddress, iAdd.ShipAddress, iAdd.ItemSalesTaxRef, iAdd.ClassRef, iAdd.Memo, iAdd.IsToBePrinted)
            Dim applyTad As Boolean
            ' The lines come from the invoice item query built for su. GetLineList reports through
            ' applyTad whether tax should be applied after the discount.
            Using cmd As SqlCommand = New qboInvoiceOperations().GetInvoiceItemsCmd(su)
                memo.Line = QboLineOperations.GetLineList(cmd, su, applyTad).ToArray
            End Using
            ' Only a True result sets the flag; otherwise ApplyTaxAfterDiscount stays unspecified.
            If applyTad Then
                memo.ApplyTaxAfterDiscount = True
                memo.ApplyTaxAfterDiscountSpecified = True
            End If
            ' The memo returned by Add feeds FillReturnData, so data carries the new Id and the
            ' amounts the service computed.
            FillReturnData(db, data, QboDataService("75").Add(memo))
        End Using
    End Sub

    ''' <summary>
    ''' The header changes of iMod and every line again from the local items of the history row.
    ''' </summary>
    Public Sub ModifyCreditMemo(tableId As Guid, tableName As String, ByRef data(,) As String, iMod As Interop.QBFC16.ICreditMemoMod)
        Using db As MiroRia.Data.Database = Get_Database()
            Dim su As New Setup(db)
            IsCA = su.IsCA
            su.IsCreditMemo = True
            su.HistoryTableId = tableId
            su.HistoryTableName = tableName
            ' Only tblBatchInvoice marks a batch. Table names other than the three handled by
            ' UpdateHistoryCreditMemoTxnLineIds fail there, but only after the memo has been
            ' updated.
            If tableName = "tblBatchInvoice" Then su.IsBatch = True
            ' The stored memo is loaded, so its SyncToken and every field Header doesn't overwrite
            ' go back as loaded.
            Dim memo As CreditMemo = GetCreditMemo(iMod.TxnID.GetValue)
            If memo Is Nothing Then Throw New Exception($"Unable to load QBO credit memo Id: {iMod.TxnID.GetValue}, history Id: {tableId}, table name: {tableName}")
            Header(db, su, memo, iMod.RefNumber, iMod.TxnDate, iMod.BillAddress, iMod.ShipAddress, iMod.ItemSalesTaxRef, iMod.ClassRef, iMod.Memo, iMod.IsToBePrinted)
            Dim applyTad As Boolean
            Using cmd As SqlCommand = New qboInvoiceOperations().GetModifyInvoiceItemsCmd(su)
                memo.Line = QboLineOperations.GetLineList(cmd, su, applyTad).ToArray
            End Using
            If applyTad Then
                memo.ApplyTaxAfterDiscount = True
                memo.ApplyTaxAfterDiscountSpecified = True
            End If
            ' The memo is updated before the local line ids are written.
            ' UpdateHistoryCreditMemoTxnLineIds reads it again by readBack.Id.
            Dim readBack As CreditMemo = QboDataService("75").Update(memo)
            FillReturnData(db, data, readBack)
            UpdateHistoryCreditMemoTxnLineIds(readBack.Id, tableId, tableName)
        End Using
    End Sub

    ''' <summary>
    ''' Copies the memo's line ids onto the local item rows, paired by position as for invoices.
    ''' </summary>
    Public Sub UpdateHistoryCreditMemoTxnLineIds(memoId As String, historyId As Guid, tableName As String)
        Dim memo As CreditMemo = GetCreditMemo(memoId)
        If memo Is Nothing Then Throw New Exception($"Unable to load QBO credit memo Id: {memoId}, history Id: {historyId}, table name: {tableName}")
        ' When the memo has no lines, the local rows keep their TxnLineId values.
        If memo.Line Is Nothing OrElse memo.Line.Length = 0 Then Return
        Dim lineIds As New List(Of String)
        ' Line ids are flattened in memo order. Description and sales lines add their own id; a
        ' group line adds its own id and then those of its description and sales sub-lines. For
        ' example, lines A (sales), G (group holding S1 and S2) and D (description) give A, G, S1,
        ' S2, D. Lines with any other detail type contribute nothing.
        For Each line In memo.Line
            If line Is Nothing OrElse Not line.DetailTypeSpecified Then Continue For
            Select Case line.DetailType
                Case LineDetailTypeEnum.DescriptionOnly, LineDetailTypeEnum.SalesItemLineDetail
                    lineIds.Add(line.Id)
                Case LineDetailTypeEnum.GroupLineDetail
                    lineIds.Add(line.Id)
                    Dim gl As GroupLineDetail = TryCast(line.AnyIntuitObject, GroupLineDetail)
                    If gl IsNot Nothing AndAlso gl.Line IsNot Nothing Then
                        lineIds.AddRange(From sub1 In gl.Line Where sub1 IsNot Nothing AndAlso sub1.DetailTypeSpecified AndAlso
                                              (sub1.DetailType = LineDetailTypeEnum.DescriptionOnly OrElse sub1.DetailType = LineDetailTypeEnum.SalesItemLineDetail) Select sub1.Id)
                    End If
            End Select
        Next
        ' Each table name picks a query that lists its local item rows in the order they are
        ' paired with lineIds, plus the update that stores TxnLineId.
        Dim sql, updateSql As String
        Select Case tableName
            Case "tblHistory"
                sql = "select Id from dbo.tblHistoryItem where HistoryId = @hid order by JItemSortOrder;"
                updateSql = "update dbo.tblHistoryItem set TxnLineId = @tid where Id = @id;"
            Case "tblContractHistory"
                sql = "select Id from dbo.tblContractHistoryItem where ContractHistoryId = @hid order by JItemSortOrder;"
                updateSql = "update dbo.tblContractHistoryItem set TxnLineId = @tid where Id = @id;"
            Case "tblBatchInvoice"
                ' A batch lists the items of every history in the batch. They are ordered by
                ' completion date (or the scheduled start when it is null), then start, history,
                ' description, item sort order and item ref.
                sql = "select j.Id from dbo.tblBatchInvoice bi join dbo.tblBatchInvoiceHistory bih on bi.BatchInvoiceId = bih.BatchInvoiceId " &
                      "join dbo.tblHistory h on bih.HistoryId = h.HistoryId join dbo.tblHistoryItem j on h.HistoryId = j.HistoryId " &
                      "where bi.BatchInvoiceId = @hid " &
                      "order by IsNull(h.CompleteDate, h.ScheduledStart), h.CompleteStart, h.HistoryId, h.CJobDesc, j.JItemSortOrder, j.JItemRef;"
                updateSql = "update dbo.tblHistoryItem set TxnLineId = @tid where Id = @id;"
            Case Else
                Throw New Exception($"Unexpected tableName: '{tableName}'")
        End Select
        Using db As MiroRia.Data.Database = Get_Database()
            Dim rowIds As New List(Of Guid)
            Using cmd As New SqlCommand(sql)
                cmd.Parameters.AddWithValue("@hid", historyId)
                Using rdr As IDataReader = db.Execute_DataReader(cmd)
                    While rdr.Read
                        rowIds.Add(rdr.GetGuid(0))
                    End While
                End Using
            End Using
            ' A count mismatch is only logged, and the pairing still goes ahead.
            If rowIds.Count <> lineIds.Count Then
                EventLog.LogApplicationEvent($"UpdateHistoryCreditMemoTxnLineIds mismatched item count. QBO credit memo Id: {memoId}, history Id: {historyId}, table name: {tableName}, memo items: {lineIds.Count}, db items: {rowIds.Count}")
            End If
            ' Only the first Min(rows, ids) pairs are written. For example, 5 rows and 4 line ids
            ' update rows 1 to 4, and row 5 keeps its old TxnLineId.
            For i As Integer = 0 To Math.Min(rowIds.Count, lineIds.Count) - 1
                Using cmd As New SqlCommand(updateSql)
                    cmd.Parameters.AddWithValue("@tid", lineIds(i))
                    cmd.Parameters.AddWithValue("@id", rowIds(i))
                    db.Execute_NonQuery(cmd)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A refunded payment becomes a credit memo of the payment's amount on the payment item, for
    ''' the customer and date that iAdd gives.
    ''' </summary>
    Public Sub RefundQBPayment(paymentId As String, iAdd As Interop.QBFC16.ICreditMemoAdd, ByRef txnId As String)
        ' txnId is cleared first, so it stays empty if anything throws before Add returns.
        txnId = String.Empty
        Using db As MiroRia.Data.Database = Get_Database()
            Dim amount As Decimal
            Using cmd As New SqlCommand("select top 1 PmtAmount from dbo.tblPayment where Id = @id")
                cmd.Parameters.AddWithValue("@id", If(paymentId, String.Empty))
                amount = db.Execute_Scalar_Decimal(cmd)
            End Using
            ' A zero amount from the lookup stops the refund before anything is sent.
            If amount = 0D Then Throw New Exception($"Payment '{paymentId}' has no amount to refund.")
            Dim memo As New CreditMemo
            memo.CustomerRef.ObjectOrNew.Value = iAdd.CustomerRef.ListID.GetValue
            memo.TxnDateSpecified = QBDateToObject(iAdd.TxnDate, memo.TxnDate)
            QBStringToObject(iAdd.RefNumber, memo.DocNumber)
            QBStringToObject(iAdd.Memo, memo.PrivateNote)
            Dim detail As New SalesItemLineDetail
            ' The first Payment-type item by FullName is used. When there is none, ItemRef stays
            ' unset.
            Dim paymentItem As String = db.Execute_Scalar_String($"select top 1 ListId from dbo.tblItemList where ListType = {CShort(QB_ITEM_TYPE.Payment_Type)} order by FullName")
            If Not String.IsNullOrWhiteSpace(paymentItem) Then detail.ItemRef.ObjectOrNew.Value = paymentItem
            detail.Qty = 1D
            detail.QtySpecified = True
            ' Both the unit price and the line amount take the absolute value, with Qty 1. A
            ' stored -125.50 therefore credits 125.50 on both.
            detail.AnyIntuitObject = Math.Abs(amount)
            detail.ItemElementName = ItemChoiceType.UnitPrice
            ' Outside CA the line carries the tax code "NON"; in CA the code's value is set to
            ' Nothing.
            detail.TaxCodeRef.ObjectOrNew.Value = If(IsCA, Nothing, "NON")
            memo.Line = {New Line With {.Amount = Math.Abs(amount), .AmountSpecified = True, .Description = "Payment refund",
                                        .DetailType = LineDetailTypeEnum.SalesItemLineDetail, .DetailTypeSpecified = True, .AnyIntuitObject = detail}}
            txnId = QboDataService("75").Add(memo).Id
        End Using
    End Sub

    Friend Shared Function GetCreditMemo(id As String) As CreditMemo
        Return QboDataService("75").FindById(New CreditMemo With {.Id = id})
    End Function

    Private Sub ReadCustomer(db As MiroRia.Data.Database, su As Setup, customerId As String, memo As CreditMemo)
        Using cmd As New SqlCommand("select CEMail, GlobalTaxCalc, SchedDate from dbo.tblCustomer where CustomerId = @cid")
            cmd.Parameters.AddWithValue("@cid", If(customerId, String.Empty))
            Using rdr As IDataReader = db.Execute_DataReader(cmd)
                ' Only the first customer row is read, and each column is applied only when it
                ' isn't null.
                If rdr.Read Then
                    If Not rdr.IsDBNull(0) AndAlso Not String.IsNullOrWhiteSpace(rdr(0).ToString) Then
                        ' Only the first parsed address (Item1) goes on the memo.
                        memo.BillEmail.ObjectOrNew.Address = ParsedEmailAddresses(rdr(0).ToString).Item1
                    End If
                    ' The tax calculation is read only for CA. TaxExcluded also loads the CA tax
                    ' rates into the shared CATaxRates.
                    If IsCA AndAlso Not rdr.IsDBNull(1) Then
                        su.CAGlobalTaxCalculation = IntToGlobalTaxCalculation(rdr(1))
                        memo.GlobalTaxCalculation = su.CAGlobalTaxCalculation
                        memo.GlobalTaxCalculationSpecified = True
                        If su.CAGlobalTaxCalculation = GlobalTaxCalculationEnum.TaxExcluded Then CATaxRates = GetCATaxRates(db)
                    End If
                    If Not rdr.IsDBNull(2) Then su.SchedDate = rdr.GetDateTime(2)
                End If
            End Using
        End Using
    End Sub

    Private Sub Header(db As MiroRia.Data.Database, su As Setup, memo As CreditMemo, refNumber As Interop.QBFC16.IQBStringType, txnDate As Interop.QBFC16.IQBDateType,
                       billAddress As Interop.QBFC16.IAddress, shipAddress As Interop.QBFC16.IAddress, taxRef As Interop.QBFC16.IQBBaseRef,
                       classRef As Interop.QBFC16.IQBBaseRef, memoText As Interop.QBFC16.IQBStringType, toBePrinted As Interop.QBFC16.IQBBoolType)
        QBStringToObject(refNumber, memo.DocNumber)
        memo.TxnDateSpecified = QBDateToObject(txnDate, memo.TxnDate)
        ' tricked lets TrickIntuit run at most once per address, on the first of Line1 or Line2
        ' for which QBStringToObject returns True.
        Dim tricked As Boolean = False
        If billAddress IsNot Nothing Then
            If memo.BillAddr Is Nothing Then memo.BillAddr = New PhysicalAddress
            If QBStringToObject(billAddress.Addr1, memo.BillAddr.Line1) AndAlso Not tricked Then TrickIntuit(tricked, memo.BillAddr.Line1)
            If QBStringToObject(billAddress.Addr2, memo.BillAddr.Line2) AndAlso Not tricked Then TrickIntuit(tricked, memo.BillAddr.Line2)
            QBStringToObject(billAddress.City, memo.BillAddr.City)
            QBStringToObject(billAddress.State, memo.BillAddr.CountrySubDivisionCode)
            QBStringToObject(billAddress.PostalCode, memo.BillAddr.PostalCode)
        End If
        ' With the office-address setting on, the office address replaces the ship address
        ' entirely, and iMod's ship address is ignored.
        If su.UseOfficeAddressOnInvoice Then
            Dim addr As PhysicalAddress = Nothing
            PopulateOfficeAddress(addr, su)
            memo.ShipAddr = addr
        ElseIf shipAddress IsNot Nothing Then
            ' tricked is reset so the ship address gets its own TrickIntuit call.
            tricked = False
            If memo.ShipAddr Is Nothing Then memo.ShipAddr = New PhysicalAddress
            If QBStringToObject(shipAddress.Addr1, memo.ShipAddr.Line1) AndAlso Not tricked Then TrickIntuit(tricked, memo.ShipAddr.Line1)
            If QBStringToObject(shipAddress.Addr2, memo.ShipAddr.Line2) AndAlso Not tricked Then TrickIntuit(tricked, memo.ShipAddr.Line2)
            QBStringToObject(shipAddress.City, memo.ShipAddr.City)
            QBStringToObject(shipAddress.State, memo.ShipAddr.CountrySubDivisionCode)
            QBStringToObject(shipAddress.PostalCode, memo.ShipAddr.PostalCode)
        End If
        ' With partner tax enabled, the tax detail is cleared. Otherwise a non-blank tax name
        ' picks the first matching tax code id from tblSalesTax, replacing any earlier tax detail.
        If PartnerTaxEnabled Then
            memo.TxnTaxDetail = Nothing
        ElseIf taxRef IsNot Nothing AndAlso taxRef.FullName.IsSet AndAlso Not String.IsNullOrWhiteSpace(taxRef.FullName.GetValue) Then
            Using cmd As New SqlCommand("select top 1 CQboTaxRefId from dbo.tblSalesTax where CItemSalesTaxRef = @n")
                cmd.Parameters.AddWithValue("@n", taxRef.FullName.GetValue)
                memo.TxnTaxDetail = New TxnTaxDetail
                memo.TxnTaxDetail.TxnTaxCodeRef.ObjectOrNew.Value = db.Execute_Scalar_String(cmd)
            End Using
        End If
        ' The class is set only when per-transaction class tracking is on and the FullName lookup
        ' returns a non-blank id.
        If ClassTrackingPerTxn AndAlso classRef IsNot Nothing AndAlso classRef.FullName.IsSet Then
            Dim classId As String = qboEstimateOperations.ListId(db, QB_LIST_TYPE.Cust_Class, classRef.FullName.GetValue)
            If Not String.IsNullOrWhiteSpace(classId) Then memo.ClassRef.ObjectOrNew.Value = classId
        End If
        QBStringToObject(memoText, memo.PrivateNote)
        ' The print status is always sent: NeedToPrint only when toBePrinted is set and True,
        ' otherwise NotSet. A modification therefore overwrites the earlier status.
        memo.PrintStatusSpecified = True
        memo.PrintStatus = If(toBePrinted IsNot Nothing AndAlso toBePrinted.IsSet AndAlso toBePrinted.GetValue, PrintStatusEnum.NeedToPrint, PrintStatusEnum.NotSet)
    End Sub

    ''' <summary>
    ''' The same name/value pairs the invoice returns to the front end.
    ''' </summary>
    Private Sub FillReturnData(db As MiroRia.Data.Database, ByRef data(,) As String, memo As CreditMemo)
        ' data becomes a 5-by-2 array of name/value pairs. Subtotal is TotalAmt less the tax, with
        ' a missing total counted as 0; for example, a total of 107 with 7 tax gives "100".
        ReDim data(4, 1)
        Dim taxAmt As Decimal
        Dim taxName As String = String.Empty
        If memo.TxnTaxDetail IsNot Nothing Then
            If memo.TxnTaxDetail.TotalTaxSpecified Then taxAmt = memo.TxnTaxDetail.TotalTax
            If memo.TxnTaxDetail.TxnTaxCodeRef IsNot Nothing Then taxName = GetSalesTaxRef(db, memo.TxnTaxDetail.TxnTaxCodeRef.Value)
        End If
        data(0, 0) = "TxnID"
        data(0, 1) = memo.Id
        data(1, 0) = "TxnNumber"
        data(1, 1) = memo.DocNumber.ToStringOrEmpty
        data(2, 0) = "Subtotal"
        data(2, 1) = (If(memo.TotalAmtSpecified, memo.TotalAmt, 0D) - taxAmt).ToString
        data(3, 0) = "SalesTaxAmount"
        data(3, 1) = taxAmt.ToString
        data(4, 0) = "SalesTaxRef"
        data(4, 1) = taxName
    End Sub

End Class
