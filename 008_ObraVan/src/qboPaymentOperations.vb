Imports System.Collections.ObjectModel
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.DataService
Imports MiroRia.Data
Imports SSEncrypt
Imports ObraVan.MyQbo
Imports ObraVan.QBConversion
Imports SSSettings.Settings

''' <summary>
''' Pushes customer payments to QBO: card refunds as expenses linked to credit memos, voids, new
''' payments and payment changes.
''' </summary>
Public Class qboPaymentOperations

#Region "Refunds"

    ''' <summary>
    ''' Records a card refund as a purchase against pmtAcctListId, then links it to the credit memo.
    ''' </summary>
    Public Sub RefundQBCreditCard(paymentId As String, custListId As String, creditMemoTxnId As String, pmtAcctListId As String, arAcctListId As String)
        Try

            Dim exAmt As Decimal

            '   1. Create a "refund" record in QBO.  This will essentially be a "purchase" transaction
            '   1a. Credit Card (Liability Account)
            Dim cPurch As New Purchase
            cPurch.AccountRef.ObjectOrNew.Value = pmtAcctListId
            '   1b. If we processed the transaction through QBCC we would have a payment method list ID
            '       otherwise, we'll leave the purchase as cash.
            cPurch.PaymentType = PaymentTypeEnum.Cash
            ' The SDK sends value-type fields only when their matching Specified flag is True.
            cPurch.PaymentTypeSpecified = True
            Dim sql1 As String = "select top 1 p.PmtAmount, q.QBListID from dbo.tblPayment p " &
                                "join dbo.tblCustomer c on p.CustomerId = c.CustomerId " &
                                "left join dbo.tblQBLists q on p.PmtMethod = q.QBName and q.ListType = {1} " &
                                "where p.Id = '{0}'"

            ' A null payment id becomes an empty string. Single quotes are doubled to keep the
            ' literal intact.
            sql1 = String.Format(sql1, If(paymentId, "").Replace("'", "''"), CType(QB_LIST_TYPE.Payment_Method, Short).ToString)

            Using cn As Database = Get_Database(),
                r1 As IDataReader = cn.Execute_DataReader(sql1, CommandBehavior.Default)

                If r1.Read Then
                    Dim pmtMethod As String = Nothing
                    If Not r1.IsDBNull(1) Then pmtMethod = r1.GetString(1)
                    If Not String.IsNullOrWhiteSpace(pmtMethod) Then cPurch.PaymentMethodRef.ObjectOrNew.Value = pmtMethod

                    Dim lineItem As New Line,
                        lnList As New List(Of Line)

                    lineItem.DetailType = LineDetailTypeEnum.AccountBasedExpenseLineDetail
                    lineItem.DetailTypeSpecified = True

                    ' If no payment row is read, exAmt stays zero and the purchase is added with
                    ' no lines.
                    exAmt = r1.GetDecimal(0)

                    lineItem.Amount = exAmt
                    lineItem.AmountSpecified = True
                    Dim actBasDet As New AccountBasedExpenseLineDetail
                    actBasDet.CustomerRef.ObjectOrNew.Value = custListId ' This may not be needed...
                    actBasDet.AccountRef.ObjectOrNew.Value = arAcctListId

                    lineItem.AnyIntuitObject = actBasDet
                    lnList.Add(lineItem)

                    cPurch.Line = lnList.ToArray
                End If
            End Using

            Dim expense = QboDataService("75").Add(cPurch)

            ' Now make a payment with both the expense and the credit memo listed, in order to create a link
            ' between the Expense transaction and the CreditMemo
            LinkExpenseToMemo(custListId, exAmt, expense.Id, creditMemoTxnId)

        Catch ex As Exception
            ' Rethrows with the original stack trace.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Links a newly created Expense transaction to the CreditMemo.
    ''' Selling Enterprise inverts the refund transaction.  To do this, Selling
    ''' Enterprise issues a credit memo to the customer, issues a refund to the customer
    ''' for the same amount and increases their AR Balance to accommodate.  In order to 
    ''' maintain the integrity of the Balance you first credit the customer for the original
    ''' amount, then CREDIT the customer the same amount (you actually reverse this later, in the receive
    ''' payment screen).  In Selling Enterprise there is no way to refund a payment, it's essentially a 
    ''' wash transaction.
    ''' </summary>
    ''' <param name="custRef"></param>
    ''' <param name="pmtAmt"></param>
    ''' <param name="expenseId"></param>
    ''' <param name="memoId"></param>
    Private Sub LinkExpenseToMemo(custRef As String, pmtAmt As Decimal, expenseId As String, memoId As String)
        Dim cPayment As New Payment
        cPayment.CustomerRef.ObjectOrNew.Value = custRef
        ' The two lines carry the same amount and offset each other. The payment only links the
        ' expense to the credit memo.
        cPayment.TotalAmt = 0
        cPayment.TotalAmtSpecified = True

        ' Create an expense line
        Dim lnList As New List(Of Line)

        lnList.Add(CreateLineWithTxn(pmtAmt, "Expense", expenseId))
        lnList.Add(CreateLineWithTxn(pmtAmt, "CreditMemo", memoId))

        cPayment.Line = lnList.ToArray

        QboDataService("75").Add(cPayment)

    End Sub

    ''' <summary>
    ''' Builds one payment line of pmtAmt that points at a single transaction of the given type.
    ''' </summary>
    Private Function CreateLineWithTxn(pmtAmt As Decimal, txnType As String, txnId As String) As Intuit.Ipp.Data.Line

        Dim li As New Intuit.Ipp.Data.Line
        Dim currTxn As New LinkedTxn

        ' Create the collection of LineItems in the receipt payload and add Line Items to it
        Dim lnList As New List(Of LinkedTxn)

        li.Amount = pmtAmt
        li.AmountSpecified = True

        currTxn.TxnType = txnType
        currTxn.TxnId = txnId

        lnList.Add(currTxn)
        li.LinkedTxn = lnList.ToArray

        Return li

    End Function

#End Region

    ''' <summary>
    ''' Completely void this Payment in QBO
    ''' </summary>
    ''' <param name="txnId"></param>
    Public Sub VoidQBPayment(txnId As String)

        ' Get the object
        Dim op As DataService = QboDataService("75")

        Dim voidPmt As Payment = op.FindById(New Payment With {.Id = txnId})

        ' When the payment is not found, nothing is sent.
        If voidPmt IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(voidPmt.Id) Then
            Dim voidBatch As Batch = QboDataService("75").CreateNewBatch

            ' The "void" option makes this batch update void the payment instead of changing its
            ' fields.
            Dim batchAdditionalInfo As New List(Of String) From {"void"}
            ' Each batch item needs a unique id; a new Guid gives one.
            voidBatch.Add(voidPmt, Guid.NewGuid.ToString, OperationEnum.update, batchAdditionalInfo)
            voidBatch.Execute()
        End If

    End Sub


    ''' <summary>
    ''' On return, txnId holds the Id QBO assigned to the new payment.
    ''' </summary>
    Public Sub SendPayment(iAdd As Interop.QBFC16.IReceivePaymentAdd, ByRef txnId As String)

        Using cn As Database = Get_Database()
            Dim pRec As New Payment,
                success As Boolean

            'Map pRec.
            '  a. CustomerRef
            pRec.CustomerRef.ObjectOrNew.Value = iAdd.CustomerRef.ListID.GetValue
            '  b. TxnDate - optional
            pRec.TxnDateSpecified = QBDateToObject(iAdd.TxnDate, pRec.TxnDate)
            '  c. PaymentMethodRef lookup the QBO List ID based on the PaymentMEthod name saved in the local table.
            If iAdd.PaymentMethodRef IsNot Nothing AndAlso iAdd.PaymentMethodRef.FullName.IsSet AndAlso Not String.IsNullOrWhiteSpace(iAdd.PaymentMethodRef.FullName.GetValue) Then
                Dim sql As String = "select top 1 QBListID from dbo.tblQBLists where ListType = {0} and QBName = '{1}'"
                Dim QBType As String = CType(QB_LIST_TYPE.Payment_Method, Short).ToString
                Dim PymntMethod As String = cn.Execute_Scalar_String(String.Format(sql, QBType, iAdd.PaymentMethodRef.FullName.GetValue.Replace("'", "''")))
                pRec.PaymentMethodRef.ObjectOrNew.Value = PymntMethod
            End If

            '  d. TotalAmt
            pRec.TotalAmtSpecified = QBAmountToObject(iAdd.TotalAmount, pRec.TotalAmt)
            '  e. ReferenceNumber (to use to link to receipt)
            QBStringToObject(iAdd.RefNumber, pRec.PaymentRefNum)
            '  f. Memo
            QBStringToObject(iAdd.Memo, pRec.PrivateNote)

            If iAdd.ORApplyPayment IsNot Nothing Then
                If iAdd.ORApplyPayment.AppliedToTxnAddList IsNot Nothing Then
                    If iAdd.ORApplyPayment.AppliedToTxnAddList.Count > 0 Then
                        ' Only the first applied-to entry is used. An entry without a payment
                        ' amount builds no line.
                        If iAdd.ORApplyPayment.AppliedToTxnAddList.GetAt(0) IsNot Nothing Then
                            Dim applyTo As Interop.QBFC16.IAppliedToTxnAdd = iAdd.ORApplyPayment.AppliedToTxnAddList.GetAt(0)
                            If applyTo.TxnID IsNot Nothing AndAlso applyTo.TxnID.IsSet Then
                                Dim applyTxnId As String = applyTo.TxnID.GetValue
                                If Not String.IsNullOrWhiteSpace(applyTxnId) Then
                                    Dim lineItem As New Line
                                    lineItem.AmountSpecified = QBAmountToObject(applyTo.PaymentAmount, lineItem.Amount)
                                    If lineItem.AmountSpecified Then
                                        Dim lnList As New List(Of LinkedTxn)
                                        lnList.Add(New LinkedTxn With {.TxnId = applyTxnId, .TxnType = "Invoice"})
                                        lineItem.LinkedTxn = lnList.ToArray

                                        Dim ln2 As New List(Of Line)
                                        ln2.Add(lineItem)
                                        pRec.Line = ln2.ToArray

                                        success = True

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Auto-apply runs only when no explicit invoice line was built above.
            If Not success Then
                Dim IsAutoApply As Boolean
                If iAdd.ORApplyPayment IsNot Nothing Then
                    If iAdd.ORApplyPayment.IsAutoApply IsNot Nothing Then
                        If iAdd.ORApplyPayment.IsAutoApply.IsSet Then
                            IsAutoApply = iAdd.ORApplyPayment.IsAutoApply.ToBoolean
                        End If
                    End If
                End If

                If IsAutoApply Then

                    ' Start Auto Apply code
                    Dim distinctInvoiced As New Dictionary(Of String, Invoice)

                    Dim offset As Integer = 1, blockSize As Integer = 500

                    ' Still not sure how to handle unapplied amounts...
                    Dim sql As String = $"select * from Invoice where CustomerRef = '{pRec.CustomerRef.Value}' and Balance > '0.0' StartPosition {{0}} MaxResults {{1}}", q = String.Format(sql, offset, blockSize)

                    Dim qSvc As Intuit.Ipp.QueryFilter.QueryService(Of Invoice) = QboQueryService(Of Invoice)("75"),
                        found As ReadOnlyCollection(Of Invoice) = qSvc.ExecuteIdsQuery(q)
                    Do While found.Count > 0
                        ' Set values in distinctInvoices if it's not already there
                        For Each itm In (From i In found Where Not distinctInvoiced.ContainsKey(i.Id) Select i)
                            distinctInvoiced(itm.Id) = itm
                        Next

                        ' The offset moves by the rows actually returned, e.g. 1, then 501, then
                        ' 1001; the loop ends on the first empty page.
                        offset += found.Count
                        q = String.Format(sql, offset, blockSize)
                        found = qSvc.ExecuteIdsQuery(q)

                    Loop

                    If distinctInvoiced.Count > 0 Then
                        Dim ln2 As New List(Of Line)
                        ' This is zero when the source gave no total amount.
                        Dim amountLeft As Decimal = pRec.TotalAmt
                        ' Oldest invoices are paid first.
                        For Each inv In (From entry In distinctInvoiced.Values Order By entry.TxnDate)
                            ' Strictly greater: the invoice is paid in full and the loop moves on.
                            ' Equal or smaller: the rest goes on this invoice and the loop stops.
                            ' For example, a total of 150 against balances of 100 and 80 gives
                            ' lines of 100 and 50.
                            If amountLeft > inv.Balance Then
                                Dim li As New Line With {.Amount = inv.Balance, .AmountSpecified = True}
                                amountLeft -= inv.Balance
                                Dim lnList As New List(Of LinkedTxn)
                                lnList.Add(New LinkedTxn With {.TxnId = inv.Id, .TxnType = "Invoice"})
                                li.LinkedTxn = lnList.ToArray
                                ln2.Add(li)
                            Else
                                Dim li As New Line With {.Amount = amountLeft, .AmountSpecified = True}
                                Dim lnList As New List(Of LinkedTxn)
                                lnList.Add(New LinkedTxn With {.TxnId = inv.Id, .TxnType = "Invoice"})
                                li.LinkedTxn = lnList.ToArray
                                ln2.Add(li)
                                Exit For
                            End If
                        Next
                        ' Any amount left over after the last open invoice gets no line.
                        pRec.Line = ln2.ToArray
                    End If
                End If
            End If

            ' The payment is added even when it has no lines.
            Dim added = QboDataService("75").Add(pRec)
            txnId = added.Id

        End Using

    End Sub


    Public Sub ModifyPayment(iMod As Interop.QBFC16.IReceivePaymentMod)
        ' FindById takes an entity with only the Id set.
        Dim targ = QboDataService("75").FindById(New Payment With {.Id = iMod.TxnID.GetValue})
        If targ Is Nothing Then
            Throw New Exception($"Unable to load QBO Payment Id: {iMod.TxnID.GetValue}")
        End If

        'Map mod to targ.
        Dim success As Boolean

        If iMod.AppliedToTxnModList IsNot Nothing Then
            If iMod.AppliedToTxnModList.Count > 0 Then
                If iMod.AppliedToTxnModList.GetAt(0) IsNot Nothing Then
                    Dim applyTo As Interop.QBFC16.IAppliedToTxnMod = iMod.AppliedToTxnModList.GetAt(0)
                    If applyTo.TxnID IsNot Nothing AndAlso applyTo.TxnID.IsSet Then
                        Dim applyTxnId As String = applyTo.TxnID.GetValue
                        If Not String.IsNullOrWhiteSpace(applyTxnId) Then
                            Dim lineItem As New Line
                            lineItem.AmountSpecified = QBAmountToObject(applyTo.PaymentAmount, lineItem.Amount)
                            If lineItem.AmountSpecified Then
                                Dim lnList As New List(Of LinkedTxn)
                                lnList.Add(New LinkedTxn With {.TxnId = applyTxnId, .TxnType = "Invoice"})
                                lineItem.LinkedTxn = lnList.ToArray

                                Dim ln2 As New List(Of Line)
                                ln2.Add(lineItem)
                                ' This replaces all existing lines, so earlier invoice
                                ' applications on the payment are dropped.
                                targ.Line = ln2.ToArray

                                success = True

                            End If
                        End If
                    End If
                End If
            End If
        End If

        If success Then
            QboDataService("75").Update(targ)
        Else
            ' No update is sent unless a usable first applied-to entry with an amount exists.
            Throw New Exception($"Unexpected values in the payment mod object for Payment Id: {targ.Id}")
        End If
    End Sub

End Class
