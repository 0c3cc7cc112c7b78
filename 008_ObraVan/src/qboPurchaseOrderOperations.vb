Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports Intuit.Ipp.Data
Imports MiroRia.Data

''' <summary>
''' Purchase orders in QuickBooks Online: added and modified from the local order items
''' (tblPurchaseOrderItem), and imported into the front end's temporary import tables.
''' </summary>
Public Class qboPurchaseOrderOperations

    ''' <summary>
    ''' Loads the order's current stored state by id; ModifyPurchaseOrder builds its update on top
    ''' of it.
    ''' </summary>
    Public Function GetPurchaseOrderEntity(id As String) As PurchaseOrder
        Return QboDataService("75").FindById(New PurchaseOrder With {.Id = id})
    End Function

    ''' <summary>
    ''' Adds the order with the items poItemIds names, in their sort order, and writes the new
    ''' transaction and line ids onto those items. txnId and editSequence come back to the caller.
    ''' </summary>
    Public Sub AddPurchaseOrder(ByRef poItemIds() As String, iAdd As Interop.QBFC16.IPurchaseOrderAdd, ByRef txnId As String, ByRef editSequence As String)
        Using db As Database = Get_Database()
            Dim po As New PurchaseOrder
            ' The vendor is resolved first. An unknown vendor name throws before anything is built
            ' or sent.
            po.VendorRef.ObjectOrNew.Value = VendorId(iAdd.VendorRef)
            Header(db, po, iAdd.RefNumber, iAdd.TxnDate, iAdd.ExpectedDate, iAdd.DueDate, iAdd.ClassRef, iAdd.Memo, iAdd.VendorMsg, iAdd.ShipAddress)
            ' ItemLines fills rowIds in step with the lines it returns, so index i in both refers
            ' to the same tblPurchaseOrderItem row.
            Dim rowIds As List(Of Guid) = Nothing
            po.Line = ItemLines(db, poItemIds, rowIds)
            Dim added As PurchaseOrder = QboDataService("75").Add(po)
            ' Line ids exist only on the entity the service returns, so the write-back must follow
            ' Add and use its result rather than po.
            WriteLineIds(db, added, rowIds)
            txnId = added.Id
            ' The SyncToken is handed back as the edit sequence that a later ModifyPurchaseOrder
            ' sends in iMod.
            editSequence = added.SyncToken
        End Using
    End Sub

    ''' <summary>
    ''' Replaces the order's header and lines. The order must still be at iMod's edit sequence.
    ''' </summary>
    Public Sub ModifyPurchaseOrder(ByRef poItemIds() As String, iMod As Interop.QBFC16.IPurchaseOrderMod)
        Using db As Database = Get_Database()
            ' Starting from the stored order keeps the fields that Header and ItemLines don't set,
            ' such as an existing ship address.
            Dim po As PurchaseOrder = GetPurchaseOrderEntity(iMod.TxnID.GetValue)
            If po Is Nothing Then Throw New Exception($"Unable to load QBO purchase order Id: {iMod.TxnID.GetValue}")
            ' The caller's edit sequence replaces the current SyncToken; QuickBooks Online rejects
            ' an update whose SyncToken is no longer current, so a change made elsewhere since
            ' that sequence makes Update fail.
            If iMod.EditSequence.IsSet Then po.SyncToken = iMod.EditSequence.GetValue
            ' The vendor is replaced only when the request names one by id or name; otherwise the
            ' stored vendor stays.
            If iMod.VendorRef IsNot Nothing AndAlso (iMod.VendorRef.ListID.IsSet OrElse iMod.VendorRef.FullName.IsSet) Then po.VendorRef.ObjectOrNew.Value = VendorId(iMod.VendorRef)
            Header(db, po, iMod.RefNumber, iMod.TxnDate, iMod.ExpectedDate, iMod.DueDate, iMod.ClassRef, iMod.Memo, iMod.VendorMsg, iMod.ShipAddress)
            Dim rowIds As List(Of Guid) = Nothing
            ' The line list is rebuilt from poItemIds alone, so stored lines whose items are not
            ' passed are dropped by the update.
            po.Line = ItemLines(db, poItemIds, rowIds)
            ' The update's returned order supplies the line ids written back to the local items.
            WriteLineIds(db, QboDataService("75").Update(po), rowIds)
        End Using
    End Sub

    ''' <summary>
    ''' Orders changed since fromModifiedDate (all when Nothing), or with justTxnId only txnId,
    ''' into tmpTransactionsImport and tmpTransactionsImportItems.
    ''' </summary>
    Public Sub ImportPurchaseOrders(tmpConnectionString As String, fromModifiedDate As Date?, txnId As String, justTxnId As Boolean)
        ' Both temporary tables are emptied first, so after the call they hold only this run's
        ' orders.
        Using db As Database = Get_Database(), tmpdb As Database = GetAccessTempDatabase(tmpConnectionString)
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImportItems;")
            For Each po In QueryTransactions(Of PurchaseOrder)("PurchaseOrder", fromModifiedDate, txnId, justTxnId)
                ImportTransaction(db, tmpdb, "PurchaseOrder", po.Id, po.VendorRef, po.TxnDate, po.DocNumber, po.Line)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Local orders (changed since fromModifiedDate) that QuickBooks Online no longer has go to
    ''' tmpTransactionsImport as "DeletedPurchaseOrder".
    ''' </summary>
    Public Sub ImportDeletedPurchaseOrders(tmpConnectionString As String, fromModifiedDate As Date?)
        ' Only the header table is cleared, since deleted entries are written without items.
        Using db As Database = Get_Database(), tmpdb As Database = GetAccessTempDatabase(tmpConnectionString)
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
            ' The check runs one single-id query per local TxnID, and counts zero results as
            ' deleted.
            ImportDeleted(db, tmpdb, "tblPurchaseOrder", "PurchaseOrder", fromModifiedDate,
                          Function(id) QueryTransactions(Of PurchaseOrder)("PurchaseOrder", Nothing, id, True).Count > 0)
        End Using
    End Sub

    ''' <summary>
    ''' The vendor's open orders, for receiving their items into inventory.
    ''' </summary>
    Public Sub GetPOsForReceiveInventory(tmpConnectionString As String, vendorName As String)
        Using db As Database = Get_Database(), tmpdb As Database = GetAccessTempDatabase(tmpConnectionString)
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImport;")
            tmpdb.Execute_NonQuery("delete from tmpTransactionsImportItems;")
            ' Quotes in the name are escaped with a backslash for the query text. An unknown
            ' vendor returns with both tables already emptied.
            Dim vendor As Vendor = GetSingleQBOObjectByQueryStr(Of Vendor)($"select Id from Vendor where DisplayName = '{vendorName?.Replace("'", "\'")}'")
            If vendor Is Nothing Then Return
            ' Only orders with POStatus Open are imported, paged through QueryAll.
            For Each po In QueryAll(Of PurchaseOrder)($"select * from PurchaseOrder where VendorRef = '{vendor.Id}' and POStatus = 'Open'")
                ImportTransaction(db, tmpdb, "PurchaseOrder", po.Id, po.VendorRef, po.TxnDate, po.DocNumber, po.Line)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Header serves both add and modify. Each date's Specified flag is the result of its
    ''' conversion.
    ''' </summary>
    Private Sub Header(db As Database, po As PurchaseOrder, refNumber As Interop.QBFC16.IQBStringType, txnDate As Interop.QBFC16.IQBDateType,
                       expectedDate As Interop.QBFC16.IQBDateType, dueDate As Interop.QBFC16.IQBDateType, classRef As Interop.QBFC16.IQBBaseRef,
                       memo As Interop.QBFC16.IQBStringType, vendorMsg As Interop.QBFC16.IQBStringType, shipAddress As Interop.QBFC16.IAddress)
        QBStringToObject(refNumber, po.DocNumber)
        po.TxnDateSpecified = QBDateToObject(txnDate, po.TxnDate)
        po.ExpectedDateSpecified = QBDateToObject(expectedDate, po.ExpectedDate)
        po.DueDateSpecified = QBDateToObject(dueDate, po.DueDate)
        ' A class is set only with per-transaction class tracking and only when the name resolves
        ' in tblQBLists.
        If ClassTrackingPerTxn AndAlso classRef IsNot Nothing AndAlso classRef.FullName.IsSet Then
            Dim classId As String = qboEstimateOperations.ListId(db, QB_LIST_TYPE.Cust_Class, classRef.FullName.GetValue)
            If Not String.IsNullOrWhiteSpace(classId) Then po.ClassRef.ObjectOrNew.Value = classId
        End If
        QBStringToObject(memo, po.PrivateNote)
        ' The request's Memo goes to PrivateNote, and VendorMsg goes to the order's Memo.
        QBStringToObject(vendorMsg, po.Memo)
        If shipAddress IsNot Nothing Then
            Dim tricked As Boolean = False
            ' On modify an existing ship address object is reused, so parts the request leaves
            ' unset keep their stored values.
            If po.ShipAddr Is Nothing Then po.ShipAddr = New PhysicalAddress
            If QBStringToObject(shipAddress.Addr1, po.ShipAddr.Line1) AndAlso Not tricked Then TrickIntuit(tricked, po.ShipAddr.Line1)
            If QBStringToObject(shipAddress.Addr2, po.ShipAddr.Line2) AndAlso Not tricked Then TrickIntuit(tricked, po.ShipAddr.Line2)
            QBStringToObject(shipAddress.City, po.ShipAddr.City)
            QBStringToObject(shipAddress.State, po.ShipAddr.CountrySubDivisionCode)
            QBStringToObject(shipAddress.PostalCode, po.ShipAddr.PostalCode)
        End If
    End Sub

    ''' <summary>
    ''' Item-based expense lines from tblPurchaseOrderItem rows; rowIds comes back in line order.
    ''' </summary>
    Private Function ItemLines(db As Database, poItemIds() As String, ByRef rowIds As List(Of Guid)) As Line()
        ' Column positions must match what ExpenseItemLines reads. The constant 1 in the last slot
        ' means purchase order lines are never marked Billable, because that needs a 0.
        Return ExpenseItemLines(db, "select POItemID, POItemRef, POItemDesc, POItemQuantity, POItemRate, POItemAmount, POItemClass, CListID, 1 " &
                                    "from dbo.tblPurchaseOrderItem where POItemID = @id", poItemIds, rowIds)
    End Function

    Private Sub WriteLineIds(db As Database, po As PurchaseOrder, rowIds As List(Of Guid))
        ' The new TxnID and line id are written to each item row, pairing lines and rowIds by
        ' position.
        WriteExpenseLineIds(db, "update dbo.tblPurchaseOrderItem set TxnID = @t, TxnLineID = @l where POItemID = @id", po.Id, po.Line, rowIds)
    End Sub

    ''' <summary>
    ''' Lines from item rows read one by one in the order of ids: id, item, description, quantity,
    ''' rate, amount, class, customer, billable flag.
    ''' </summary>
    Friend Shared Function ExpenseItemLines(db As Database, sql As String, ids() As String, ByRef rowIds As List(Of Guid)) As Line()
        ' rowIds is recreated on each call, so it holds only the rows that produced lines here.
        rowIds = New List(Of Guid)
        Dim lines As New List(Of Line)
        ' A Nothing array is treated as empty, which yields no lines.
        For Each id In If(ids, New String() {})
            Dim g As Guid
            ' Ids that aren't GUIDs, and ids whose row is missing, are skipped without touching
            ' rowIds, which keeps rowIds aligned with lines.
            If Not Guid.TryParse(id, g) Then Continue For
            Using cmd As New SqlCommand(sql)
                cmd.Parameters.AddWithValue("@id", g)
                Using rdr As IDataReader = db.Execute_DataReader(cmd)
                    ' Continue For leaves both Using blocks, disposing the reader and command
                    ' before the next id.
                    If Not rdr.Read Then Continue For
                    Dim detail As New ItemBasedExpenseLineDetail
                    Using itemCmd As New SqlCommand("select top 1 ListId from dbo.tblItemList where FullName = @n")
                        itemCmd.Parameters.AddWithValue("@n", If(rdr.IsDBNull(1), String.Empty, rdr.GetString(1)))
                        Dim itemId As String = db.Execute_Scalar_String(itemCmd)
                        ' An item with no QuickBooks Online id throws, aborting the whole send
                        ' before any service call.
                        If String.IsNullOrWhiteSpace(itemId) Then Throw New Exception($"Item '{rdr(1)}' has no QuickBooks Online id.")
                        detail.ItemRef.ObjectOrNew.Value = itemId
                    End Using
                    If Not rdr.IsDBNull(3) Then
                        detail.Qty = Convert.ToDecimal(rdr(3))
                        detail.QtySpecified = True
                    End If
                    ' With ItemElementName set to UnitPrice, AnyIntuitObject holds the unit price;
                    ' a null rate becomes 0.
                    detail.AnyIntuitObject = If(rdr.IsDBNull(4), 0D, Convert.ToDecimal(rdr(4)))
                    detail.ItemElementName = ItemChoiceType.UnitPrice
                    ' Per-line class needs per-line tracking; this is independent of the header's
                    ' per-transaction class.
                    If ClassTrackingPerTxnLine AndAlso Not rdr.IsDBNull(6) Then
                        Dim classId As String = qboEstimateOperations.ListId(db, QB_LIST_TYPE.Cust_Class, rdr.GetString(6))
                        If Not String.IsNullOrWhiteSpace(classId) Then detail.ClassRef.ObjectOrNew.Value = classId
                    End If
                    ' A line gets a customer only for a non-blank column 7. It is then marked
                    ' Billable only when column 8 is 0; 1 or null leaves the status unsent.
                    If Not rdr.IsDBNull(7) AndAlso Not String.IsNullOrWhiteSpace(rdr.GetString(7)) Then
                        detail.CustomerRef.ObjectOrNew.Value = rdr.GetString(7)
                        If Not rdr.IsDBNull(8) AndAlso Convert.ToInt32(rdr(8)) = 0 Then
                            detail.BillableStatus = BillableStatusEnum.Billable
                            detail.BillableStatusSpecified = True
                        End If
                    End If
                    ' The amount is taken from the row rather than computed from quantity and
                    ' rate; a null amount becomes 0.
                    lines.Add(New Line With {
                        .Description = If(rdr.IsDBNull(2), Nothing, rdr.GetString(2)),
                        .Amount = If(rdr.IsDBNull(5), 0D, Convert.ToDecimal(rdr(5))), .AmountSpecified = True,
                        .DetailType = LineDetailTypeEnum.ItemBasedExpenseLineDetail, .DetailTypeSpecified = True,
                        .AnyIntuitObject = detail})
                    rowIds.Add(g)
                End Using
            End Using
        Next
        Return lines.ToArray
    End Function

    Friend Shared Sub WriteExpenseLineIds(db As Database, sql As String, txnId As String, lines() As Line, rowIds As List(Of Guid))
        If lines Is Nothing Then Return
        ' The loop runs to the shorter of the two lists, so a returned order with fewer lines than
        ' rows leaves the extra rows unchanged.
        For i As Integer = 0 To Math.Min(lines.Length, rowIds.Count) - 1
            Using cmd As New SqlCommand(sql)
                cmd.Parameters.AddWithValue("@t", txnId)
                cmd.Parameters.AddWithValue("@l", lines(i).Id)
                cmd.Parameters.AddWithValue("@id", rowIds(i))
                db.Execute_NonQuery(cmd)
            End Using
        Next
    End Sub

    ''' <summary>
    ''' The vendor's QuickBooks Online id: the ref's ListID, or the vendor of that display name.
    ''' </summary>
    Friend Shared Function VendorId(vendorRef As Interop.QBFC16.IQBBaseRef) As String
        ' A non-blank ListID is used as is. Only without one is the vendor looked up by display
        ' name.
        If vendorRef.ListID.IsSet AndAlso Not String.IsNullOrWhiteSpace(vendorRef.ListID.GetValue) Then Return vendorRef.ListID.GetValue
        Dim name As String = vendorRef.FullName.GetValue
        Dim vendor As Vendor = GetSingleQBOObjectByQueryStr(Of Vendor)($"select Id from Vendor where DisplayName = '{name?.Replace("'", "\'")}'")
        If vendor Is Nothing Then Throw New Exception($"No QuickBooks Online vendor is named '{name}'.")
        Return vendor.Id
    End Function

    Friend Shared Function QueryTransactions(Of T)(entity As String, fromModifiedDate As Date?, txnId As String, justTxnId As Boolean) As List(Of T)
        ' justTxnId wins over the date filter; the id has its quotes escaped for the query text.
        If justTxnId Then Return QueryAll(Of T)($"select * from {entity} where Id = '{txnId?.Replace("'", "\'")}'")
        ' The date is written in the format yyyy-MM-ddTHH:mm:ss with no offset, so the comparison
        ' uses that wall-clock time.
        If fromModifiedDate.HasValue Then Return QueryAll(Of T)($"select * from {entity} where Metadata.LastUpdatedTime >= '{fromModifiedDate.Value:yyyy-MM-ddTHH:mm:ss}'")
        Return QueryAll(Of T)($"select * from {entity}")
    End Function

    Friend Shared Function QueryAll(Of T)(query As String) As List(Of T)
        Dim service = QboQueryService(Of T)("75")
        Dim all As New List(Of T)
        ' Pages are 500 rows, and StartPosition is 1-based. With 1200 matches, pages start at 1,
        ' 501 and 1001. The third page returns 200, which is under 500, so the loop stops. With
        ' exactly 1000 matches, a third query returns 0 rows and ends the loop.
        Dim startPos As Integer = 1
        Do
            Dim page As ReadOnlyCollection(Of T) = service.ExecuteIdsQuery($"{query} StartPosition {startPos} MaxResults 500")
            all.AddRange(page)
            If page.Count < 500 Then Exit Do
            startPos += page.Count
        Loop
        Return all
    End Function

    ''' <summary>
    ''' One transaction and its item lines into the temporary import tables, as the invoice and
    ''' estimate imports write them.
    ''' </summary>
    Friend Shared Sub ImportTransaction(db As Database, tmpdb As Database, txnType As String, txnId As String, entityRef As ReferenceType,
                                        txnDate As Date, docNumber As String, lines() As Line)
        ' A missing document number becomes DBNull, after HTML decoding when present.
        Dim params As New List(Of KeyValuePair(Of String, Object)) From {
            New KeyValuePair(Of String, Object)("@CListID", entityRef.ValueToStringOrEmpty),
            New KeyValuePair(Of String, Object)("@TxnID", txnId),
            New KeyValuePair(Of String, Object)("@TxnType", txnType),
            New KeyValuePair(Of String, Object)("@TxnDate", txnDate.ToString),
            New KeyValuePair(Of String, Object)("@Number", docNumber.ToHtmlDecodeStringOrDBNull)}
        ' The header row is written even for an order without lines.
        tmpdb.Execute_NonQuery("insert into tmpTransactionsImport (CListID, TxnID, TxnType, TxnDate, [Number]) values (@CListID, @TxnID, @TxnType, @TxnDate, @Number);", params)
        If lines Is Nothing Then Return
        Dim order As Integer = 0
        For Each li In lines
            Dim detail As ItemBasedExpenseLineDetail = TryCast(li.AnyIntuitObject, ItemBasedExpenseLineDetail)
            ' Only item-based expense lines with an item are imported. The order counter rises
            ' only for these, so ItemOrder runs 1, 2, 3 with no gaps.
            If detail Is Nothing OrElse detail.ItemRef Is Nothing Then Continue For
            order += 1
            ' An unspecified quantity counts as 1.
            Dim qty As Decimal = If(detail.QtySpecified, detail.Qty, 1D)
            ' The rate is the line's decimal unit price when it has one. Otherwise it is amount
            ' divided by quantity: an amount of 150 with quantity 3 gives 50. A zero quantity
            ' gives 0.
            Dim rate As Decimal = If(TypeOf detail.AnyIntuitObject Is Decimal, CDec(detail.AnyIntuitObject), If(qty <> 0D, li.Amount / qty, 0D))
            ' The ref's name is used when present; otherwise the name is found in tblItemList by
            ' the QuickBooks Online item id.
            Dim itemName As String = detail.ItemRef.name
            If String.IsNullOrWhiteSpace(itemName) Then
                Using cmd As New SqlCommand("select top 1 FullName from dbo.tblItemList where ListId = @id")
                    cmd.Parameters.AddWithValue("@id", detail.ItemRef.Value)
                    itemName = db.Execute_Scalar_String(cmd)
                End Using
            End If
            ' The stored amount is the line's own amount when specified, otherwise quantity times
            ' rate rounded to 2 places, such as 2 × 7.5 giving 15.00.
            tmpdb.Execute_NonQuery("insert into tmpTransactionsImportItems (ItemID, TxnID, TxnLineID, ItemRef, ItemDesc, ItemQuantity, ItemRate, ItemAmount, ItemOrder) " &
                                   "values (@ItemID, @TxnID, @TxnLineID, @ItemRef, @ItemDesc, @ItemQuantity, @ItemRate, @ItemAmount, @ItemOrder);",
                New List(Of KeyValuePair(Of String, Object)) From {
                    New KeyValuePair(Of String, Object)("@ItemID", GetAccessNewGuid),
                    New KeyValuePair(Of String, Object)("@TxnID", txnId),
                    New KeyValuePair(Of String, Object)("@TxnLineID", li.Id),
                    New KeyValuePair(Of String, Object)("@ItemRef", itemName.ToStringOrDBNull),
                    New KeyValuePair(Of String, Object)("@ItemDesc", li.Description.ToHtmlDecodeStringOrDBNull),
                    New KeyValuePair(Of String, Object)("@ItemQuantity", qty),
                    New KeyValuePair(Of String, Object)("@ItemRate", rate),
                    New KeyValuePair(Of String, Object)("@ItemAmount", If(li.AmountSpecified, li.Amount, Math.Round(qty * rate, 2))),
                    New KeyValuePair(Of String, Object)("@ItemOrder", order)})
        Next
    End Sub

    ''' <summary>
    ''' Local transactions of table (with a TxnID, changed since fromModifiedDate) for which exists
    ''' says No go to tmpTransactionsImport with TxnType "Deleted" + txnType.
    ''' </summary>
    Friend Shared Sub ImportDeleted(db As Database, tmpdb As Database, table As String, txnType As String, fromModifiedDate As Date?, exists As Func(Of String, Boolean))
        Dim local As New List(Of String)
        ' Only rows with a non-empty TxnID are checked. A null @from disables the date filter, so
        ' every such row is checked.
        Using cmd As New SqlCommand($"select TxnID from dbo.{table} where IsNull(TxnID, '') <> '' and (@from is null or TimeModified >= @from)")
            cmd.Parameters.AddWithValue("@from", If(fromModifiedDate.HasValue, CObj(fromModifiedDate.Value), DBNull.Value))
            Using rdr As IDataReader = db.Execute_DataReader(cmd)
                While rdr.Read
                    local.Add(rdr.GetString(0))
                End While
            End Using
        End Using
        For Each id In local
            ' exists is called once per local id; each id it rejects becomes one header row with
            ' no items.
            If exists(id) Then Continue For
            tmpdb.Execute_NonQuery("insert into tmpTransactionsImport (TxnID, TxnType) values (@TxnID, @TxnType);",
                New List(Of KeyValuePair(Of String, Object)) From {
                    New KeyValuePair(Of String, Object)("@TxnID", id),
                    New KeyValuePair(Of String, Object)("@TxnType", "Deleted" & txnType)})
        Next
    End Sub

End Class
