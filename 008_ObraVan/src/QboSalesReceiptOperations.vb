' Copies sales receipts between QuickBooks Desktop QBFC add requests and QuickBooks Online through
' the Intuit data service, and can fetch or void an online receipt. Fetching builds a SalesReceipt
' that carries only the Id and passes it to FindById. Voiding fetches first and sends a one-item
' batch only when a receipt with a non-blank Id comes back. SendReceipt maps header fields,
' addresses, an optional class and the item lines from an ISalesReceiptAdd into a new
' SalesReceipt, turning names into list ids through local database tables, then adds it and
' returns the new Id through txnId. Each service call asks MyQboModule.QboDataService for a
' service, passing a label that names the calling method.
Imports Intuit.Ipp.Data

Public Class qboSalesReceiptOperations

    ''' <summary>
    ''' Shared, so VoidSalesReceipt can call it without an instance; the FindById result is returned
    ''' unchecked.
    ''' </summary>
    Public Shared Function GetSingleSalesReceiptById(ByVal txnId As String) As SalesReceipt
        Dim qbo As Intuit.Ipp.DataService.DataService = MyQbo.MyQboModule.QboDataService("SalesReceiptOperations.vb-GetSingleSalesReceiptById")
        Dim salesReceipt As New SalesReceipt
        salesReceipt.Id = txnId
        Return qbo.FindById(salesReceipt)
    End Function

    ''' <summary>
    ''' A Nothing result or a blank Id ends the call quietly, with no batch sent and no error
    ''' raised.
    ''' </summary>
    Public Sub VoidSalesReceipt(ByVal txnId As String)
        Dim rcpt As SalesReceipt = GetSingleSalesReceiptById(txnId)
        If rcpt IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(rcpt.Id) Then
            Dim qbo As Intuit.Ipp.DataService.DataService = MyQbo.MyQboModule.QboDataService("SalesReceiptOperations.vb-VoidSalesReceipt")
            Dim batchItemRequest As Intuit.Ipp.DataService.Batch = qbo.CreateNewBatch
            Dim listOperation As List(Of String) = New List(Of String) From {"void"}
            ' A fresh Guid gives the single batch item its own id for this request.
            Dim txnBatchId As String = Guid.NewGuid.ToString
            ' The receipt goes in as an update, with "void" passed in the options list; the batch
            ' result is not read after Execute.
            batchItemRequest.Add(rcpt, txnBatchId, OperationEnum.update, listOperation)
            batchItemRequest.Execute()
        End If
    End Sub

    Public Sub SendReceipt(iAdd As Interop.QBFC16.ISalesReceiptAdd, ByRef txnId As String)
        ' Cleared before any work, so the caller's variable is empty if a lookup or the Add
        ' throws.
        txnId = String.Empty
        ' The Using block disposes the database connection on every exit, including exceptions.
        Using db As MiroRia.Data.Database = My.Get_Database

            Dim qboRcpt As New SalesReceipt

            ' The customer ListID is used as-is, with no table lookup, unlike the payment method,
            ' class and items below.
            qboRcpt.CustomerRef.ObjectOrNew.Value = iAdd.CustomerRef.ListID.GetValue

            ' The Boolean result becomes TxnDateSpecified, so an unset desktop date leaves the
            ' online date unsent.
            qboRcpt.TxnDateSpecified = QBConversion.QBConversion.QBDateToObject(iAdd.TxnDate, qboRcpt.TxnDate) 'param ByRef so cant wrap in function

            ' Holds the list type code as text for the payment method query and, later, the class
            ' query.
            Dim sl As String
            If iAdd.PaymentMethodRef IsNot Nothing AndAlso iAdd.PaymentMethodRef.FullName.IsSet AndAlso Not String.IsNullOrWhiteSpace(iAdd.PaymentMethodRef.FullName.GetValue) Then
                sl = CShort(QB_LIST_TYPE.Payment_Method).ToString
                ' Single quotes are doubled so the name can sit inside the SQL literal. Top 1
                ' takes the first row when names repeat. As with the class and item lookups, an
                ' empty result leaves PaymentMethodRef unset.
                Dim paymentMethodListId As String = db.Execute_Scalar_String(String.Format("select top 1 QBListID from dbo.tblQBLists where ListType = {0} and QBName = '{1}'", sl, iAdd.PaymentMethodRef.FullName.GetValue.Replace("'", "''")))
                If Not String.IsNullOrWhiteSpace(paymentMethodListId) Then
                    qboRcpt.PaymentMethodRef.ObjectOrNew.Value = paymentMethodListId
                End If
            End If

            ' The check number goes to PaymentRefNum and, next, the memo to PrivateNote.
            QBConversion.QBConversion.QBStringToObject(iAdd.CheckNumber, qboRcpt.PaymentRefNum)

            QBConversion.QBConversion.QBStringToObject(iAdd.Memo, qboRcpt.PrivateNote)

            ' Shared by both address blocks but reset to False at the start of each.
            Dim isTrickedIntuit As Boolean
            If iAdd.BillAddress IsNot Nothing Then

                ' BillAddr is created only when absent, so fields copied earlier would be kept.
                If qboRcpt.BillAddr Is Nothing Then qboRcpt.BillAddr = New PhysicalAddress

                isTrickedIntuit = False

                ' TrickIntuit runs only for a line the copy reports as set and while the flag is
                ' still False; whether a later line also gets it depends on what TrickIntuit does
                ' with the flag.
                If QBConversion.QBConversion.QBStringToObject(iAdd.BillAddress.Addr1, qboRcpt.BillAddr.Line1) AndAlso Not isTrickedIntuit Then Call QboCommonOperations.QboCommonOperations.TrickIntuit(isTrickedIntuit, qboRcpt.BillAddr.Line1)

                If QBConversion.QBConversion.QBStringToObject(iAdd.BillAddress.Addr2, qboRcpt.BillAddr.Line2) AndAlso Not isTrickedIntuit Then Call QboCommonOperations.QboCommonOperations.TrickIntuit(isTrickedIntuit, qboRcpt.BillAddr.Line2)

                If QBConversion.QBConversion.QBStringToObject(iAdd.BillAddress.Addr3, qboRcpt.BillAddr.Line3) AndAlso Not isTrickedIntuit Then Call QboCommonOperations.QboCommonOperations.TrickIntuit(isTrickedIntuit, qboRcpt.BillAddr.Line3)

                If QBConversion.QBConversion.QBStringToObject(iAdd.BillAddress.Addr4, qboRcpt.BillAddr.Line4) AndAlso Not isTrickedIntuit Then Call QboCommonOperations.QboCommonOperations.TrickIntuit(isTrickedIntuit, qboRcpt.BillAddr.Line4)

                QBConversion.QBConversion.QBStringToObject(iAdd.BillAddress.City, qboRcpt.BillAddr.City)
                ' The desktop State field goes to CountrySubDivisionCode; City, State and
                ' PostalCode never go through TrickIntuit.
                QBConversion.QBConversion.QBStringToObject(iAdd.BillAddress.State, qboRcpt.BillAddr.CountrySubDivisionCode)
                QBConversion.QBConversion.QBStringToObject(iAdd.BillAddress.PostalCode, qboRcpt.BillAddr.PostalCode)
            End If

            If iAdd.ShipAddress IsNot Nothing Then

                ' Resetting here keeps the billing block's result from stopping the call for
                ' shipping lines.
                isTrickedIntuit = False

                If qboRcpt.ShipAddr Is Nothing Then qboRcpt.ShipAddr = New PhysicalAddress

                If QBConversion.QBConversion.QBStringToObject(iAdd.ShipAddress.Addr1, qboRcpt.ShipAddr.Line1) AndAlso Not isTrickedIntuit Then Call QboCommonOperations.QboCommonOperations.TrickIntuit(isTrickedIntuit, qboRcpt.ShipAddr.Line1)
                If QBConversion.QBConversion.QBStringToObject(iAdd.ShipAddress.Addr2, qboRcpt.ShipAddr.Line2) AndAlso Not isTrickedIntuit Then Call QboCommonOperations.QboCommonOperations.TrickIntuit(isTrickedIntuit, qboRcpt.ShipAddr.Line2)
                If QBConversion.QBConversion.QBStringToObject(iAdd.ShipAddress.Addr3, qboRcpt.ShipAddr.Line3) AndAlso Not isTrickedIntuit Then Call QboCommonOperations.QboCommonOperations.TrickIntuit(isTrickedIntuit, qboRcpt.ShipAddr.Line3)
                If QBConversion.QBConversion.QBStringToObject(iAdd.ShipAddress.Addr4, qboRcpt.ShipAddr.Line4) AndAlso Not isTrickedIntuit Then Call QboCommonOperations.QboCommonOperations.TrickIntuit(isTrickedIntuit, qboRcpt.ShipAddr.Line4)

                QBConversion.QBConversion.QBStringToObject(iAdd.ShipAddress.City, qboRcpt.ShipAddr.City)
                QBConversion.QBConversion.QBStringToObject(iAdd.ShipAddress.State, qboRcpt.ShipAddr.CountrySubDivisionCode)
                QBConversion.QBConversion.QBStringToObject(iAdd.ShipAddress.PostalCode, qboRcpt.ShipAddr.PostalCode)
            End If

            ' The class is sent only when per-transaction class tracking is on; otherwise ClassRef
            ' stays unset even if the desktop request names one.
            If MyQbo.MyQboModule.ClassTrackingPerTxn Then
                If iAdd.ClassRef IsNot Nothing AndAlso iAdd.ClassRef.FullName.IsSet AndAlso Not String.IsNullOrWhiteSpace(iAdd.ClassRef.FullName.GetValue) Then
                    sl = CShort(QB_LIST_TYPE.Cust_Class).ToString
                    ' Same lookup shape as the payment method, but through
                    ' Execute_Scalar_String_Fast.
                    Dim classListId As String = db.Execute_Scalar_String_Fast(String.Format("select top 1 QBListID from dbo.tblQBLists where ListType = {0} and QBName = '{1}'", sl, iAdd.ClassRef.FullName.GetValue.Replace("'", "''")))
                    If Not String.IsNullOrWhiteSpace(classListId) Then
                        qboRcpt.ClassRef.ObjectOrNew.Value = classListId
                    End If
                End If
            End If

            'qbo holds all lines in one Line array on the header
            If iAdd.ORSalesReceiptLineAddList IsNot Nothing AndAlso iAdd.ORSalesReceiptLineAddList.Count > 0 Then
                ' Each QBFC line is copied to its own Line.
                Dim lines As New List(Of Line)
                For i As Integer = 0 To iAdd.ORSalesReceiptLineAddList.Count - 1
                    Dim lineAdd = iAdd.ORSalesReceiptLineAddList.GetAt(i)
                    ' Nothing entries, and entries with no SalesReceiptLineAdd, are skipped, so
                    ' the output can hold fewer lines than the input.
                    If lineAdd Is Nothing OrElse lineAdd.SalesReceiptLineAdd Is Nothing Then Continue For
                    Dim lineItem As New Line
                    Dim detail As New SalesItemLineDetail
                    With lineAdd.SalesReceiptLineAdd

                        ' Every copied line is typed as a sales item line; the Specified flag is
                        ' needed for the type to be sent.
                        lineItem.DetailType = LineDetailTypeEnum.SalesItemLineDetail
                        lineItem.DetailTypeSpecified = True

                        If .ItemRef IsNot Nothing AndAlso .ItemRef.FullName.IsSet AndAlso Not String.IsNullOrWhiteSpace(.ItemRef.FullName.GetValue) Then
                            ' Items are found by FullName in tblItemList, a different table from
                            ' the class and payment method lookups.
                            Dim itemListId As String = db.Execute_Scalar_String_Fast(String.Format("select top 1 ListId from dbo.tblItemList where FullName = '{0}'", .ItemRef.FullName.GetValue.Replace("'", "''")))
                            If Not String.IsNullOrWhiteSpace(itemListId) Then
                                detail.ItemRef.ObjectOrNew.Value = itemListId
                            End If
                        End If

                        QBConversion.QBConversion.QBStringToObject(.Desc, lineItem.Description)
                        ' Each Specified flag takes the conversion's Boolean result, so an unset
                        ' quantity or amount is left out of the request.
                        detail.QtySpecified = QBConversion.QBConversion.QBQuanToObject(.Quantity, detail.Qty)
                        lineItem.AmountSpecified = QBConversion.QBConversion.QBAmountToObject(.Amount, lineItem.Amount)

                        ' The item detail reaches the line only through AnyIntuitObject.
                        lineItem.AnyIntuitObject = detail

                        lines.Add(lineItem)

                    End With
                Next
                ' If every entry was skipped, Line stays unset rather than an empty array.
                If lines.Count > 0 Then qboRcpt.Line = lines.ToArray
            End If

            ' A new service is requested for the Add, and the Id the service assigns is returned
            ' to the caller through txnId.
            Dim added As SalesReceipt = MyQbo.MyQboModule.QboDataService("SalesReceiptOperations.vb-SendReceipt").Add(qboRcpt)
            txnId = added.Id

        End Using
    End Sub

End Class
