Imports System.Data.SqlClient
Imports Intuit.Ipp.Data

''' <summary>
''' Sends the front end's estimates to QuickBooks Online: the header from the QBFC request, the
''' lines from the customer's job items.
''' </summary>
Public Class qboEstimateOperations

    ''' <summary>
    ''' The estimate goes to the customer's QuickBooks Online id in iAdd.CustomerRef; its lines are
    ''' the job items of customerId that print on the work order.
    ''' </summary>
    Public Function SendEstimate(customerId As String, iAdd As Interop.QBFC16.IEstimateAdd) As Estimate
        ' The connection stays open for the whole method. Setup reads its settings through it, and
        ' the line query at the end reuses it. Both su.CustomerIdStr and su.CAGlobalTaxCalculation
        ' are set on su before su goes to GetInvoiceItemsCmd and GetLineList, so the lines are
        ' built for this customer and this tax setting.
        Using db As MiroRia.Data.Database = Get_Database()
            Dim su As New Setup(db)
            ' IsCA is set before the customer row is read, because the tax branch below depends on
            ' it; CATaxRates is loaded only in the tax-excluded case of that branch.
            IsCA = su.IsCA
            su.CustomerIdStr = customerId
            Dim est As New Estimate
            ' The customer ref is copied straight from the QBFC ListID with no local lookup, so
            ' the request must already carry the QuickBooks Online customer id.
            est.CustomerRef.ObjectOrNew.Value = iAdd.CustomerRef.ListID.GetValue
            QBStringToObject(iAdd.RefNumber, est.DocNumber)
            ' QBDateToObject's result becomes the Specified flag, so a date left unset in the
            ' request leaves TxnDate unsent.
            est.TxnDateSpecified = QBDateToObject(iAdd.TxnDate, est.TxnDate)

            Using cmd As New SqlCommand("select CEMail, GlobalTaxCalc from dbo.tblCustomer where CustomerId = @cid")
                ' A Nothing customerId becomes an empty string. That matches no customer row, so
                ' Read fails and the email and tax settings below are skipped.
                cmd.Parameters.AddWithValue("@cid", If(customerId, String.Empty))
                Using rdr As IDataReader = db.Execute_DataReader(cmd)
                    If rdr.Read Then
                        If Not rdr.IsDBNull(0) AndAlso Not String.IsNullOrWhiteSpace(rdr(0).ToString) Then
                            ' Only Item1 of the parsed addresses becomes the bill email.
                            est.BillEmail.ObjectOrNew.Address = ParsedEmailAddresses(rdr(0).ToString).Item1
                            ' EmailStatus is set only when there is a usable address and the
                            ' request asks for emailing; the flag without an address leaves it
                            ' unspecified.
                            If iAdd.IsToBeEmailed.IsSet AndAlso iAdd.IsToBeEmailed.GetValue Then
                                est.EmailStatus = EmailStatusEnum.NeedToSend
                                est.EmailStatusSpecified = True
                            End If
                        End If
                        If IsCA AndAlso Not rdr.IsDBNull(1) Then
                            ' The converted value is kept on su as well as the estimate, so the
                            ' line building later sees the same global tax setting.
                            su.CAGlobalTaxCalculation = IntToGlobalTaxCalculation(rdr(1))
                            est.GlobalTaxCalculation = su.CAGlobalTaxCalculation
                            est.GlobalTaxCalculationSpecified = True
                            If su.CAGlobalTaxCalculation = GlobalTaxCalculationEnum.TaxExcluded Then CATaxRates = GetCATaxRates(db)
                        End If
                    End If
                End Using
            End Using

            ' The same flag guards both address lines, so TrickIntuit is reached at most once per
            ' address, and only for a line that QBStringToObject reports as set. It is reset
            ' before the ship address so that address is judged on its own.
            Dim tricked As Boolean = False
            If iAdd.BillAddress IsNot Nothing Then
                est.BillAddr = New PhysicalAddress
                If QBStringToObject(iAdd.BillAddress.Addr1, est.BillAddr.Line1) AndAlso Not tricked Then TrickIntuit(tricked, est.BillAddr.Line1)
                If QBStringToObject(iAdd.BillAddress.Addr2, est.BillAddr.Line2) AndAlso Not tricked Then TrickIntuit(tricked, est.BillAddr.Line2)
                QBStringToObject(iAdd.BillAddress.City, est.BillAddr.City)
                QBStringToObject(iAdd.BillAddress.State, est.BillAddr.CountrySubDivisionCode)
                QBStringToObject(iAdd.BillAddress.PostalCode, est.BillAddr.PostalCode)
            End If
            If iAdd.ShipAddress IsNot Nothing Then
                tricked = False
                est.ShipAddr = New PhysicalAddress
                If QBStringToObject(iAdd.ShipAddress.Addr1, est.ShipAddr.Line1) AndAlso Not tricked Then TrickIntuit(tricked, est.ShipAddr.Line1)
                If QBStringToObject(iAdd.ShipAddress.Addr2, est.ShipAddr.Line2) AndAlso Not tricked Then TrickIntuit(tricked, est.ShipAddr.Line2)
                QBStringToObject(iAdd.ShipAddress.City, est.ShipAddr.City)
                QBStringToObject(iAdd.ShipAddress.State, est.ShipAddr.CountrySubDivisionCode)
                QBStringToObject(iAdd.ShipAddress.PostalCode, est.ShipAddr.PostalCode)
            End If

            ' The tax code is looked up in tblSalesTax by the QBFC tax item's full name.
            ' TxnTaxDetail is created before the lookup, so an unmatched name still produces a
            ' detail carrying the scalar's result.
            If iAdd.ItemSalesTaxRef IsNot Nothing AndAlso iAdd.ItemSalesTaxRef.FullName.IsSet AndAlso Not String.IsNullOrWhiteSpace(iAdd.ItemSalesTaxRef.FullName.GetValue) Then
                Using cmd As New SqlCommand("select top 1 CQboTaxRefId from dbo.tblSalesTax where CItemSalesTaxRef = @n")
                    cmd.Parameters.AddWithValue("@n", iAdd.ItemSalesTaxRef.FullName.GetValue)
                    est.TxnTaxDetail = New TxnTaxDetail
                    est.TxnTaxDetail.TxnTaxCodeRef.ObjectOrNew.Value = db.Execute_Scalar_String(cmd)
                End Using
            End If
            ' A class is sent only when tracking per transaction is on; a class name with no
            ' tblQBLists entry is silently dropped rather than failing the send.
            If ClassTrackingPerTxn AndAlso iAdd.ClassRef IsNot Nothing AndAlso iAdd.ClassRef.FullName.IsSet Then
                Dim classId As String = ListId(db, QB_LIST_TYPE.Cust_Class, iAdd.ClassRef.FullName.GetValue)
                If Not String.IsNullOrWhiteSpace(classId) Then est.ClassRef.ObjectOrNew.Value = classId
            End If
            If iAdd.TermsRef IsNot Nothing AndAlso iAdd.TermsRef.FullName.IsSet Then
                Dim termsId As String = ListId(db, QB_LIST_TYPE.Terms_Ref, iAdd.TermsRef.FullName.GetValue)
                If Not String.IsNullOrWhiteSpace(termsId) Then est.SalesTermRef.ObjectOrNew.Value = termsId
            End If
            ' The request's DueDate becomes the estimate's expiration date, again with the
            ' Specified flag from the conversion.
            est.ExpirationDateSpecified = QBDateToObject(iAdd.DueDate, est.ExpirationDate)
            QBStringToObject(iAdd.Memo, est.PrivateNote)
            ' The customer memo comes from the setup's estimate message, not the request, cut to
            ' its first 1000 characters.
            If Not String.IsNullOrWhiteSpace(su.MsgCustomerEstimate) Then est.CustomerMemo.ObjectOrNew.Value = Left(su.MsgCustomerEstimate, 1000)

            Dim applyTad As Boolean
            ' The invoice item query is reused, so estimate lines come from the same job items and
            ' the same line builder as invoices. GetLineList reports through applyTad whether tax
            ' must follow discount.
            Using cmd As SqlCommand = New qboInvoiceOperations().GetInvoiceItemsCmd(su)
                est.Line = QboLineOperations.GetLineList(cmd, su, applyTad).ToArray
            End Using
            ' The flag is only ever set to True; otherwise it stays unspecified and the service
            ' default applies.
            If applyTad Then
                est.ApplyTaxAfterDiscount = True
                est.ApplyTaxAfterDiscountSpecified = True
            End If
            ' Add's returned estimate, carrying the new Id, is the function result. The connection
            ' is disposed only after the call.
            Return QboDataService("75").Add(est)
        End Using
    End Function

    ''' <summary>
    ''' The QuickBooks Online id of a local list entry (tblQBLists) by type and name.
    ''' </summary>
    Friend Shared Function ListId(db As MiroRia.Data.Database, listType As QB_LIST_TYPE, name As String) As String
        ' With top 1, duplicate names resolve to an arbitrary matching row. Callers treat a blank
        ' result as no match.
        Using cmd As New SqlCommand("select top 1 QBListID from dbo.tblQBLists where ListType = @t and QBName = @n")
            ' The enum is passed as a Short to match the ListType column.
            cmd.Parameters.AddWithValue("@t", CShort(listType))
            cmd.Parameters.AddWithValue("@n", If(name, String.Empty))
            Return db.Execute_Scalar_String(cmd)
        End Using
    End Function

End Class
