Imports System.Data.SqlClient
Imports Intuit.Ipp.Data
Imports MiroRia.Data

''' <summary>
''' Vendor bills in QuickBooks Online: added and modified from the local bill items
''' (tblBillItem), imported into the front end's temporary import tables, and their billable
''' expense lines for invoicing.
''' </summary>
Public Class qboBillOperations

    Private Const BillItemSql As String = "select BItemID, BItemRef, BItemDesc, BItemQuantity, BItemRate, BItemAmount, BItemClass, CListID, BillableStatus " &
                                          "from dbo.tblBillItem where BItemID = @id"

    ''' <summary>
    ''' Looks the bill up by its QuickBooks Online Id through the data service, sending an otherwise
    ''' empty Bill as the probe; ModifyBill and UpdateBillableItemsStatus treat a Nothing result as
    ''' a bill that wasn't found.
    ''' </summary>
    Public Function GetBill(id As String) As Bill
        Return QboDataService("75").FindById(New Bill With {.Id = id})
    End Function

    ''' <summary>
    ''' Adds the bill with the items billItemIds names and writes the new transaction and line ids
    ''' onto those items. A GlobalTaxCalc of -1 leaves the company's default.
    ''' </summary>
    Public Sub AddBill(ByRef billItemIds() As String, iAdd As Interop.QBFC16.IBillAdd, ByRef txnId As String, ByRef editSequence As String, GlobalTaxCalc As Integer)
        ' The vendor and header go onto the new bill before its lines. The bill is added once, and
        ' only then are ids written back, because the line ids exist only on the copy the service
        ' returns.
        Using db As Database = Get_Database()
            Dim bill As New Bill
            bill.VendorRef.ObjectOrNew.Value = qboPurchaseOrderOperations.VendorId(iAdd.VendorRef)
            Header(db, bill, iAdd.RefNumber, iAdd.TxnDate, iAdd.DueDate, iAdd.TermsRef, iAdd.APAccountRef, iAdd.Memo, GlobalTaxCalc)
            Dim rowIds As List(Of Guid) = Nothing
            ' ExpenseItemLines runs BillItemSql once for each id in billItemIds to build the
            ' lines. The rowIds it hands back are later paired with the returned lines, so that
            ' WriteExpenseLineIds knows which tblBillItem row each line came from.
            bill.Line = qboPurchaseOrderOperations.ExpenseItemLines(db, BillItemSql, billItemIds, rowIds)
            ' The written-back TxnID, TxnLineID and SyncToken come from the added bill rather than
            ' the one that was sent.
            Dim added As Bill = QboDataService("75").Add(bill)
            qboPurchaseOrderOperations.WriteExpenseLineIds(db, "update dbo.tblBillItem set TxnID = @t, TxnLineID = @l where BItemID = @id", added.Id, added.Line, rowIds)
            txnId = added.Id
            ' The caller keeps this SyncToken as the edit sequence. ModifyBill later puts it back
            ' onto the bill through iMod.EditSequence.
            editSequence = added.SyncToken
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the bill's header and lines. The bill must still be at iMod's edit sequence.
    ''' </summary>
    Public Sub ModifyBill(ByRef billItemIds() As String, iMod As Interop.QBFC16.IBillMod, GlobalTaxCalc As Integer)
        Using db As Database = Get_Database()
            ' The stored bill is loaded first, so any field that Header and the vendor step leave
            ' untouched is sent back as loaded.
            Dim bill As Bill = GetBill(iMod.TxnID.GetValue)
            If bill Is Nothing Then Throw New Exception($"Unable to load QBO bill Id: {iMod.TxnID.GetValue}")
            ' When iMod carries no edit sequence, the SyncToken that GetBill just read is used
            ' instead.
            If iMod.EditSequence.IsSet Then bill.SyncToken = iMod.EditSequence.GetValue
            ' The vendor changes only when iMod names one by ListID or FullName; otherwise the
            ' loaded vendor stays.
            If iMod.VendorRef IsNot Nothing AndAlso (iMod.VendorRef.ListID.IsSet OrElse iMod.VendorRef.FullName.IsSet) Then bill.VendorRef.ObjectOrNew.Value = qboPurchaseOrderOperations.VendorId(iMod.VendorRef)
            Header(db, bill, iMod.RefNumber, iMod.TxnDate, iMod.DueDate, iMod.TermsRef, iMod.APAccountRef, iMod.Memo, GlobalTaxCalc)
            Dim rowIds As List(Of Guid) = Nothing
            ' The whole line list is rebuilt from billItemIds, so any stored line whose item isn't
            ' listed is left out of the bill that is sent.
            bill.Line = qboPurchaseOrderOperations.ExpenseItemLines(db, BillItemSql, billItemIds, rowIds)
            Dim updated As Bill = QboDataService("75").Update(bill)
            qboPurchaseOrderOperations.WriteExpenseLineIds(db, "update dbo.tblBillItem set TxnID = @t, TxnLineID = @l where BItemID = @id", updated.Id, updated.Line, rowIds)
        End Using
    End Sub

    ''' <summary>
    ''' The fromModifiedDate, txnId and justTxnId arguments pass unchanged to QueryTransactions, and
    ''' each bill it returns is imported with all of its lines.
    ''' </summary>
    Public Sub ImportBills(tmpConnectionString As String, fromModifiedDate As Date?, txnId As String, justTxnId As Boolean)
        Using db As Database = Get_Database(), tmpdb As Database = GetAccessTempDatabase(tmpConnectionString)
            ' Both temporary tables are emptied first, so the front end reads only this run's
            ' rows.
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImportItems;")
            For Each bill In qboPurchaseOrderOperations.QueryTransactions(Of Bill)("Bill", fromModifiedDate, txnId, justTxnId)
                qboPurchaseOrderOperations.ImportTransaction(db, tmpdb, "Bill", bill.Id, bill.VendorRef, bill.TxnDate, bill.DocNumber, bill.Line)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Only tmpTransactionsImport is cleared here. The callback tells ImportDeleted whether an id
    ''' still exists in QuickBooks Online, by querying that one id and checking for any result.
    ''' </summary>
    Public Sub ImportDeletedBills(tmpConnectionString As String, fromModifiedDate As Date?)
        Using db As Database = Get_Database(), tmpdb As Database = GetAccessTempDatabase(tmpConnectionString)
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
            qboPurchaseOrderOperations.ImportDeleted(db, tmpdb, "tblBill", "Bill", fromModifiedDate,
                Function(id) qboPurchaseOrderOperations.QueryTransactions(Of Bill)("Bill", Nothing, id, True).Count > 0)
        End Using
    End Sub

    ''' <summary>
    ''' The bill lines still billable to the customer listId (and its jobs' lines that name it),
    ''' into tmpTransactionsImportItems with their bill's TxnID and line id.
    ''' </summary>
    Public Sub GetBillableItems(tmpConnectionString As String, listId As String)
        Using db As Database = Get_Database(), tmpdb As Database = GetAccessTempDatabase(tmpConnectionString)
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImportItems;")
            ' Every bill is read, and the filtering happens line by line on the client side.
            For Each bill In qboPurchaseOrderOperations.QueryAll(Of Bill)("select * from Bill")
                If bill.Line Is Nothing Then Continue For
                ' A line qualifies only when its detail is item-based, its status is specified and
                ' equals Billable, and its CustomerRef value equals listId exactly.
                Dim billable = (From li In bill.Line
                                Let d = TryCast(li.AnyIntuitObject, ItemBasedExpenseLineDetail)
                                Where d IsNot Nothing AndAlso d.BillableStatusSpecified AndAlso d.BillableStatus = BillableStatusEnum.Billable AndAlso
                                      d.CustomerRef IsNot Nothing AndAlso d.CustomerRef.Value = listId
                                Select li).ToArray
                ' Bills with no qualifying line are skipped. The rest are imported with just their
                ' qualifying lines, not the whole bill.
                If billable.Length = 0 Then Continue For
                qboPurchaseOrderOperations.ImportTransaction(db, tmpdb, "Bill", bill.Id, bill.VendorRef, bill.TxnDate, bill.DocNumber, billable)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Each bill modification in the request set marks the bill's billable lines as billed, once
    ''' they have gone onto an invoice.
    ''' </summary>
    Public Sub UpdateBillableItemsStatus(iRequestSet As Interop.QBFC16.IMsgSetRequest)
        ' One data service serves every update in the loop.
        Dim ds = QboDataService("75")
        For i As Integer = 0 To iRequestSet.RequestList.Count - 1
            Dim billMod As Interop.QBFC16.IBillMod = TryCast(iRequestSet.RequestList.GetAt(i).Detail, Interop.QBFC16.IBillMod)
            ' Requests that aren't bill modifications, or that carry no TxnID, are skipped.
            If billMod Is Nothing OrElse Not billMod.TxnID.IsSet Then Continue For
            Dim bill As Bill = GetBill(billMod.TxnID.GetValue)
            If bill Is Nothing OrElse bill.Line Is Nothing Then Continue For
            Dim changed As Boolean = False
            ' Every item-based line still marked Billable becomes HasBeenBilled, whatever customer
            ' it names. Lines with other detail types keep their status.
            For Each li In bill.Line
                Dim d As ItemBasedExpenseLineDetail = TryCast(li.AnyIntuitObject, ItemBasedExpenseLineDetail)
                If d IsNot Nothing AndAlso d.BillableStatusSpecified AndAlso d.BillableStatus = BillableStatusEnum.Billable Then
                    d.BillableStatus = BillableStatusEnum.HasBeenBilled
                    changed = True
                End If
            Next
            ' The bill is written only when at least one line changed, using the SyncToken that
            ' GetBill just read.
            If changed Then ds.Update(bill)
        Next
    End Sub

    Private Sub Header(db As Database, bill As Bill, refNumber As Interop.QBFC16.IQBStringType, txnDate As Interop.QBFC16.IQBDateType, dueDate As Interop.QBFC16.IQBDateType,
                       termsRef As Interop.QBFC16.IQBBaseRef, apAccountRef As Interop.QBFC16.IQBBaseRef, memo As Interop.QBFC16.IQBStringType, globalTaxCalc As Integer)
        QBStringToObject(refNumber, bill.DocNumber)
        bill.TxnDateSpecified = QBDateToObject(txnDate, bill.TxnDate)
        bill.DueDateSpecified = QBDateToObject(dueDate, bill.DueDate)
        ' Terms are matched by FullName in the local list. A blank id leaves the bill's terms as
        ' they were.
        If termsRef IsNot Nothing AndAlso termsRef.FullName.IsSet Then
            Dim termsId As String = qboEstimateOperations.ListId(db, QB_LIST_TYPE.Terms_Ref, termsRef.FullName.GetValue)
            If Not String.IsNullOrWhiteSpace(termsId) Then bill.SalesTermRef.ObjectOrNew.Value = termsId
        End If
        ' The AP account is taken only from ListID; a FullName alone is ignored.
        If apAccountRef IsNot Nothing AndAlso apAccountRef.ListID.IsSet Then bill.APAccountRef.ObjectOrNew.Value = apAccountRef.ListID.GetValue
        QBStringToObject(memo, bill.PrivateNote)
        ' Any value of 0 or above is converted and flagged as specified. A negative value leaves
        ' both the field and its flag as they were, so a modified bill keeps the setting it was
        ' loaded with.
        If globalTaxCalc >= 0 Then
            bill.GlobalTaxCalculation = IntToGlobalTaxCalculation(globalTaxCalc)
            bill.GlobalTaxCalculationSpecified = True
        End If
    End Sub

End Class
