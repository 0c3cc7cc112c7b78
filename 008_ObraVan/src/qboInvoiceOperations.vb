' Creates, modifies, voids and queries invoices in QuickBooks Online through the Intuit IPP data
' and query services, using local SQL Server customer, contract and history tables as the source.
' The send paths read a header row, fill the invoice header from a QBFC add request, build the
' lines from an item query, add the invoice and write a name/value summary into the caller's
' array. The modify path loads the existing invoice, applies the QBFC mod request, replaces its
' lines, updates it, and then copies the resulting line Ids onto local history items by position.
' The AST path adds a throwaway zero-amount invoice to learn which tax code the service assigns,
' maps that code to a local sales tax reference and deletes the invoice. Shared LastInvoice holds
' the invoice most recently written, so a following load of the same Id skips a fetch, and
' LastTaxItems limits tax item list refreshes to one per 12 hours.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports Intuit.Ipp.Core
Imports Intuit.Ipp.Data
Imports Intuit.Ipp.DataService
Imports Intuit.Ipp.Exception
Imports Intuit.Ipp.QueryFilter

''' <summary>
''' The instance methods declare no fields of their own; the state they carry between calls is
''' LastTaxItems, LastInvoice, IsCA and CATaxRates, and IsCA is refreshed from a new Setup at each
''' entry point that builds an invoice.
''' </summary>
Public Class qboInvoiceOperations


    ''' <summary>
    ''' Hours that must pass before GetTaxItemsIfDue reloads the tax item list.
    ''' </summary>
    Private Const TaxItemsRefreshHours As Integer = 12

    ''' <summary>
    ''' Starts as Nothing, which for Date is the minimum value, so the first GetTaxItemsIfDue call
    ''' in the process always refreshes; ASTGetItem sets it back to Nothing to force a refresh. It
    ''' is shared by all instances.
    ''' </summary>
    Private Shared LastTaxItems As Date = Nothing

    ''' <summary>
    ''' Cleared at the start of each send or modify and set to the service's read-back at the end,
    ''' so a call that throws leaves Nothing here rather than an older invoice.
    ''' </summary>
    Private Shared Property LastInvoice As Intuit.Ipp.Data.Invoice


    ''' <summary>
    ''' Pages through the Invoice query and collects the results keyed by Id. Both dates are
    ''' optional and only their date parts count; with neither given every invoice is returned. The
    ''' result is empty, not Nothing, when no invoice matches.
    ''' </summary>
    Public Shared Function GetInvoicesByDateRange(startDate As Date?, endDate As Date?) As Dictionary(Of String, Intuit.Ipp.Data.Invoice)

    ' Return a Dictionary with the QB Invoice key QBID
    ' Test Key: 9100002830CB2.

      Dim rev As New Dictionary(Of String, Intuit.Ipp.Data.Invoice)(500)

    ' QBO only allows up to 1000 max results.  Represents the "pages" of the results.
      Dim CurrentCount As Integer = 1
      Dim MaxResults As Integer = 500

    ' Set up the query request.
      Dim baseQuery As String
      ' The end bound is exclusive on the day after endDate, so everything dated on endDate is
      ' included: an endDate on the 5th gives TxnDate < the 6th.
      If startDate.HasValue AndAlso endDate.HasValue Then
          baseQuery = "select * from Invoice where TxnDate >= '{1}' AND TxnDate < '{2}' {0}"
          Dim sp As String = "StartPosition {0} MaxResults {1}"
          Dim strStart As String = startDate.Value.Date.ToString("yyyy-MM-dd")
          Dim strEnd As String = endDate.Value.Date.AddDays(1).ToString("yyyy-MM-dd")
          ' The paging text is passed as an argument, so its {0} and {1} survive this Format and
          ' are filled per page by the later Format calls.
          baseQuery = String.Format(baseQuery, sp, strStart, strEnd)
      ElseIf startDate.HasValue Then
          baseQuery = "select * from Invoice where TxnDate >= '{1}' {0}"
          Dim sp As String = "StartPosition {0} MaxResults {1}"
          Dim strStart As String = startDate.Value.Date.ToString("yyyy-MM-dd")
          baseQuery = String.Format(baseQuery, sp, strStart)
      ElseIf endDate.HasValue Then
          baseQuery = "select * from Invoice where TxnDate < '{1}' {0}"
          Dim sp As String = "StartPosition {0} MaxResults {1}"
          Dim strEnd As String = endDate.Value.Date.AddDays(1).ToString("yyyy-MM-dd")
          baseQuery = String.Format(baseQuery, sp, strEnd)
      Else
          ' With no filter the template holds the paging placeholders directly and needs only the
          ' per-page Format.
          baseQuery = "select * from Invoice StartPosition {0} MaxResults {1}"
      End If

      ' StartPosition is 1-based, so the first request asks for rows 1 through 500.
      Dim query As String = String.Format(baseQuery, CurrentCount, MaxResults)

    ' Returns the invoices.
      Dim QueryService As QueryService(Of Invoice) = MyQboModule.QboQueryService(Of Invoice)("75")
      ' Each ExecuteIdsQuery call fetches one page; the loop below ends only when a page comes
      ' back empty, which costs one extra request after the last page with data.
      Dim invoices As ReadOnlyCollection(Of Invoice) = QueryService.ExecuteIdsQuery(query)

      While invoices.Count > 0

            ' An Id already stored keeps its first copy, so a record returned on two pages is
            ' counted once.
            Dim Invs = From i In invoices Select i Where rev.ContainsKey(i.Id) = False            ' Limit table growth.

            For Each Inv As ipp.data.Invoice In Invs
                rev(Inv.Id) = Inv
            Next

        ' Increase the CurrentCount and re-query.
        CurrentCount += invoices.Count
        ' The start moves by the actual page size: a 500-row page starting at 1 gives 501 next; a
        ' short page of 120 starting at 501 gives 621.
        query = String.Format(baseQuery, CurrentCount, MaxResults)
        invoices = QueryService.ExecuteIdsQuery(query)

      End While

      Return rev

    End Function

    ''' <summary>
    ''' Runs a caller-supplied select with the same paging and de-duplication as
    ''' GetInvoicesByDateRange. The query must not carry its own StartPosition or MaxResults, since
    ''' that clause is appended, and must contain no braces, because it becomes a String.Format
    ''' template. A blank query returns Nothing rather than an empty dictionary.
    ''' </summary>
    Public Shared Function GetInvoicesByQueryString(query As String) As Dictionary(Of String, Intuit.Ipp.Data.Invoice)

        If String.IsNullOrWhiteSpace(query) Then Return Nothing

        ' Return a Dictionary with the QB Invoice key QBID
        ' Test Key: 9100002830CB2.

        Dim rev As New Dictionary(Of String, Intuit.Ipp.Data.Invoice)(500)

        ' QBO only allows up to 1000 max results.  Represents the "pages" of the results.
        Dim CurrentCount As Integer = 1
        Dim MaxResults As Integer = 500

        ' Query text followed by the paging clause; the placeholders are filled once per page
        ' below.
        Dim baseQuery As String = String.Format("{0} {1}", query, "StartPosition {0} MaxResults {1}")

        Dim query1 As String = String.Format(baseQuery, CurrentCount, MaxResults)

        ' Returns the invoices.
        Dim QueryService As QueryService(Of Invoice) = MyQboModule.QboQueryService(Of Invoice)("75")
        Dim invoices As ReadOnlyCollection(Of Invoice) = QueryService.ExecuteIdsQuery(query1)

        While invoices.Count > 0

            Dim Invs = From i In invoices Select i Where rev.ContainsKey(i.Id) = False           ' Limit table growth.

            For Each Inv As ipp.data.Invoice In Invs
                rev(Inv.Id) = Inv
            Next

            ' Increase the CurrentCount and re-query.
            CurrentCount += invoices.Count
            query1 = String.Format(baseQuery, CurrentCount, MaxResults)
            invoices = QueryService.ExecuteIdsQuery(query1)

        End While

        Return rev

    End Function

    ''' <summary>
    ''' Always fetches from the data service, unlike LoadInvoice, which can answer from LastInvoice.
    ''' </summary>
    Public Shared Function GetSingleInvoiceById(invoiceId As String) As Invoice

        Dim dataService As DataService = QboDataService("75")
        Dim invoice As New Invoice()
        invoice.Id = invoiceId
        Return dataService.FindById(invoice)

    End Function

    ''' <summary>
    ''' The void is sent only when the lookup yields an invoice with a non-blank Id; otherwise
    ''' nothing happens and no error is raised.
    ''' </summary>
    Public Sub VoidInvoice(txnId As String)

        Dim invoice As ipp.data.Invoice = GetSingleInvoiceById(txnId)
        If Not invoice Is Nothing AndAlso Not String.IsNullOrWhiteSpace(invoice.Id) Then
            Dim QBService As DataService = MyQboModule.QboDataService("75")
            QBService.Void(invoice)
        End If

    End Sub

    ''' <summary>
    ''' Finds one AST tax item using a sample customer and the office address, then writes that item
    ''' and the Confirmed status onto every active, non-deleted customer. Every failure surfaces as
    ''' an exception, so the only value returned is True; infoMsg carries any message ASTGetItem
    ''' leaves, such as a failed delete of the test invoice.
    ''' </summary>
    Public Function ASTUpdateAllWithHomeOffice(ByRef infoMsg As String) As Boolean

        Dim cid As Guid = Nothing
        Dim astItemStatus As Integer = -1
        Dim taxItem As String = String.Empty

        Using db As Data.Database = Get_Database()

            ' The sample is the first active customer by RecordType, newest creation time first
            ' among ties; it uses the same active filter as the bulk update below.
            Using cmd As New SqlCommand("select top 1 CustomerId from dbo.tblCustomer where [Deleted] = 0 and CIsActive <> 0 order by RecordType, CCreateDateTime desc;")

                ' Set before anything runs so the long timeout also covers the bulk update later
                ' issued through the same command.
                db.CommandTimeoutSeconds = 1800
                db.OverrideCommandTimeout = True

                Using rdr As IDataReader = db.Execute_DataReader(cmd)
                    If rdr IsNot Nothing AndAlso rdr.Read() Then
                        cid = rdr.GetGuid(0)
                    Else
                        ' With no active customer there is nothing to sample, and the method stops
                        ' before any service call.
                        Throw New Exception("Unexpected result reading sample customer from database.")
                    End If
                End Using

                ' overrideUseOffice True makes the test invoice ship to the office address instead
                ' of this customer's ship address.
                taxItem = ASTGetItem(cid.ToString(), astItemStatus, infoMsg, True)
                ' A status other than 1 or a blank item aborts the update; infoMsg is used as the
                ' error text when ASTGetItem supplied one.
                If astItemStatus <> 1 OrElse String.IsNullOrWhiteSpace(taxItem) Then
                    If Not String.IsNullOrWhiteSpace(infoMsg) Then
                        Throw New Exception(infoMsg)
                    Else
                        Throw New Exception("Unexpected result from ASTGetItem.")
                    End If
                End If

                ' Same command object, new text. Triggers are disabled around a single transaction
                ' and re-enabled on both success and failure; on failure any open transaction is
                ' rolled back and the original message, severity and state are raised again so
                ' Execute_NonQuery_Fast sees the error.
                cmd.CommandText =
                    " begin try " &
                    " set nocount on " &
                    " ;disable trigger all on dbo.tblCustomer; " &
                    " begin transaction " &
                    "    update dbo.tblCustomer set CItemSalesTaxRef = @taxref, ASTItemStatus = @ast " &
                        "where [Deleted] = 0 and CIsActive <> 0; " &
                    " commit transaction " &
                    " ;enable trigger all on dbo.tblCustomer; " &
                    " end try begin catch " &
                    " ;enable trigger all on dbo.tblCustomer; " &
                    " if @@TRANCOUNT > 0 rollback transaction; " &
                    " declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int; " &
                    " select @ErrorMessage = ERROR_MESSAGE(), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE(); " &
                    " raiserror(@ErrorMessage, @ErrorSeverity, @ErrorState); " &
                    " end catch "

                cmd.Parameters.AddWithValue("@taxref", taxItem)
                ' Every updated customer gets this status and the tax item found above,
                ' overwriting any previous values.
                cmd.Parameters.AddWithValue("@ast", AutomatedSalesTaxItemStatus.Confirmed)

                db.Execute_NonQuery_Fast(cmd)

                Return True

            End Using

        End Using

    End Function

    ''' <summary>
    ''' Adds a temporary invoice for one customer, reads the tax code the service assigned, maps it
    ''' to a local sales tax reference and deletes the invoice. astItemStatus is set to Confirmed
    ''' only when an item is found and otherwise keeps the caller's value; infoMsg is cleared and
    ''' may end up holding a delete failure. Missing data raises SSException.
    ''' </summary>
    Public Function ASTGetItem(customerId As String, ByRef astItemStatus As Integer, ByRef infoMsg As String, Optional overrideUseOffice As Boolean = False) As String

        ' Refreshing first keeps the tax list that GetSalesTaxRef reads no more than 12 hours old
        ' before the first lookup.
        GetTaxItemsIfDue()
        Dim invoice As ipp.data.Invoice = Nothing
        Dim taxItem As String = String.Empty
        Dim cname As String = String.Empty

        Dim ds As DataService = QboDataService("75")
        infoMsg = String.Empty

        Using db As Data.Database = Get_Database()

            Using cmd As New SqlClient.SqlCommand("uspASTInvoice")

                cmd.CommandType = CommandType.StoredProcedure
                ' A new Setup per call, so the office-address override below affects only this
                ' invoice.
                Dim su As New Setup(db)
                IsCA = su.IsCA
                If overrideUseOffice Then su.UseOfficeAddressOnInvoice = True

                cmd.Parameters.AddWithValue("@custId", customerId)

                ' uspASTInvoice yields two result sets: a customer row (CName, CListID, TaxRefId
                ' and the bill and ship address columns), then an item row (ListId, ClassRefId).
                Using rdr As IDataReader = db.Execute_DataReader(cmd)

                    Dim dataRd As New DataReaderHelper(DirectCast(rdr, SqlDataReader))
                    Dim qboItem As New ipp.data.Invoice

                    If dataRd.Read Then
                        ASTCommon(dataRd, su, qboItem, cname)
                    Else
                        Throw New SSException("Unexpected result reading tblCustomer record for an AST test invoice.")
                    End If

                    ' A missing or empty second result set means there is no item to put on the
                    ' test invoice.
                    If dataRd.NextResult AndAlso dataRd.Read() Then
                        invoice = ASTFinish(dataRd, ds, qboItem)
                        If Not invoice Is Nothing AndAlso invoice.TxnTaxDetail IsNot Nothing AndAlso
                                invoice.TxnTaxDetail.TxnTaxCodeRef IsNot Nothing AndAlso
                                Not String.IsNullOrWhiteSpace(invoice.TxnTaxDetail.TxnTaxCodeRef.Value) Then
                            ' The tax code comes from the invoice as stored by the service, not
                            ' from the one sent, so it reflects the service's own tax choice.
                            taxItem = GetSalesTaxRef(db, invoice.TxnTaxDetail.TxnTaxCodeRef.Value)
                            If String.IsNullOrWhiteSpace(taxItem) Then
                                ' Second chance, refresh tax items.
                                System.Threading.Thread.Sleep(1000)
                                ' Nothing is the minimum Date, so the elapsed hours far exceed 12
                                ' and the next GetTaxItemsIfDue call reloads regardless of the
                                ' last refresh.
                                LastTaxItems = Nothing
                                GetTaxItemsIfDue()
                                taxItem = GetSalesTaxRef(db, invoice.TxnTaxDetail.TxnTaxCodeRef.Value)
                            End If
                        Else
                            ' An invoice created without the expected tax detail is removed before
                            ' the throw; a failure of that delete is dropped here.
                            If invoice IsNot Nothing Then DeleteASTInvoice(ds, invoice)
                            Throw New SSException("AST test invoice is missing or it is missing expected tax information.  Please try again.")
                        End If
                    Else
                        Throw New SSException("No appropriate items are available for an AST test invoice.  Please run Get Lists from the menu.  If needed, set up a usable service item in QuickBooks first.")
                    End If

                End Using    ' rdr

            End Using    ' cmd

        End Using    ' db

        ' Guards the delete below, which needs the created invoice.
        If invoice Is Nothing Then Throw New SSException("Unexpected result creating AST test invoice.")

        ' Always want to delete the test invoice if possible.
        Dim deleteException As Exception = Nothing
        ' The delete runs after the database objects are released; its failure is passed through
        ' QboError and wrapped with the customer name for the message.
        Dim ex As Exception = DeleteASTInvoice(ds, invoice)
        If Not ex Is Nothing Then
            deleteException = QboError(ex)
            ' Message layout: customer name in quotes, a line break, then the underlying error
            ' text.
            deleteException = New SSException(String.Format("Error deleting AST test invoice for customer '{1}'{0}{2}", vbCrLf, cname, deleteException.Message))
        End If

        ' Sanity checking.
        If String.IsNullOrWhiteSpace(taxItem) Then
            ' With no item found, a delete failure is thrown in preference to the generic message,
            ' so a stray test invoice is reported.
            If deleteException Is Nothing Then Throw New SSException("AST test invoice tax item is not available.  Please save the current customer/job, run Get Lists from the menu, and try again.  Thank you.")
            Throw deleteException
        Else
            ' Confirmed is written only on this success path.
            astItemStatus = AutomatedSalesTaxItemStatus.Confirmed
        End If

        ' A found item with a failed delete still succeeds; the delete error only reaches the
        ' caller through infoMsg.
        If deleteException IsNot Nothing Then infoMsg = deleteException.Message
        Return taxItem

    End Function

    ''' <summary>
    ''' Returns the exception instead of throwing it, so the caller decides whether a failed delete
    ''' is fatal; Nothing means the delete succeeded.
    ''' </summary>
    Private Function DeleteASTInvoice(ds As DataService, inv As Invoice) As Exception
        Try
            ds.Delete(inv)
            Return Nothing
        Catch ex As Exception
            Return ex
        End Try
    End Function

    ''' <summary>
    ''' Fills the test invoice header from the customer row and returns the customer name through
    ''' cname for error messages. A blank TaxRefId throws here, before anything is sent to the
    ''' service.
    ''' </summary>
    Private Sub ASTCommon(dr As DataReaderHelper, su As Setup, qboItem As Invoice, ByRef cname As String)

        cname = dr.GetStringOrEmpty("CName")
        qboItem.CustomerRef.ObjectOrNew.Value = dr("CListID")
        qboItem.CustomerMemo.ObjectOrNew.Value = "Test invoice to retrieve AST tax item."
        qboItem.PrivateNote = "Test invoice to retrieve AST tax item."
        ' Transaction date is the current time; TxnDateSpecified must be set or the date is not
        ' sent.
        qboItem.TxnDate = Now
        qboItem.TxnDateSpecified = True

        If qboItem.TxnTaxDetail Is Nothing Then qboItem.TxnTaxDetail = New TxnTaxDetail
        qboItem.TxnTaxDetail.TxnTaxCodeRef.ObjectOrNew.Value = dr("TaxRefId")
        If String.IsNullOrWhiteSpace(qboItem.TxnTaxDetail.TxnTaxCodeRef.Value) Then
            Throw New Exception("No appropriate tax items are available for an AST test invoice.  Please run Get Lists from the menu.  If needed, set up a usable tax item in QuickBooks first.")
        End If

        If qboItem.BillAddr Is Nothing Then qboItem.BillAddr = New PhysicalAddress
        qboItem.BillAddr.Line1 = dr.GetStringOrNothing("CBAddr1")
        qboItem.BillAddr.Line2 = dr.GetStringOrNothing("CBAddr2")
        qboItem.BillAddr.Line3 = dr.GetStringOrNothing("CBAddr3")
        qboItem.BillAddr.Line4 = dr.GetStringOrNothing("CBAddr4")
        qboItem.BillAddr.City = dr.GetStringOrNothing("CBCity")
        qboItem.BillAddr.CountrySubDivisionCode = dr.GetStringOrNothing("CBState")
        qboItem.BillAddr.PostalCode = dr.GetStringOrNothing("CBPostalCode")

        ' With the office setting, ShipAddr is replaced by the address PopulateOfficeAddress
        ' builds and the customer's ship columns are ignored.
        If su.UseOfficeAddressOnInvoice = True Then
            Dim addr As PhysicalAddress = Nothing
            PopulateOfficeAddress(addr, su)
            qboItem.ShipAddr = addr
        Else
            If qboItem.ShipAddr Is Nothing Then qboItem.ShipAddr = New PhysicalAddress
            qboItem.ShipAddr.Line1 = dr.GetStringOrNothing("CSAddr1")
            qboItem.ShipAddr.Line2 = dr.GetStringOrNothing("CSAddr2")
            qboItem.ShipAddr.Line3 = dr.GetStringOrNothing("CSAddr3")
            qboItem.ShipAddr.Line4 = dr.GetStringOrNothing("CSAddr4")
            qboItem.ShipAddr.City = dr.GetStringOrNothing("CSCity")
            qboItem.ShipAddr.CountrySubDivisionCode = dr.GetStringOrNothing("CSState")
            qboItem.ShipAddr.PostalCode = dr.GetStringOrNothing("CSPostalCode")
        End If

    End Sub

    ' Final step for the concrete classes.
    Private Function ASTFinish(dr As DataReaderHelper, ds As DataService, qboItem As Invoice) As ipp.data.Invoice

        ' One sales line, quantity 1 at unit price 0, so the invoice carries no charge; ASTGetItem
        ' relies on the added invoice coming back with TxnTaxDetail filled in.
        Dim line As New Intuit.Ipp.Data.Line
        line.DetailType = LineDetailTypeEnum.SalesItemLineDetail
        line.DetailTypeSpecified = True
        line.Amount = 0.0D
        line.AmountSpecified = True
        line.Description = "Test invoice item"

        Dim salesItemLineDetail As New SalesItemLineDetail()
        salesItemLineDetail.ItemRef.ObjectOrNew.Value = dr("ListId")
        salesItemLineDetail.Qty = 1D
        salesItemLineDetail.QtySpecified = True
        ' The unit price goes into the choice field AnyIntuitObject, and ItemElementName tells the
        ' serializer which choice it holds.
        salesItemLineDetail.AnyIntuitObject = 0.0D
        salesItemLineDetail.ItemElementName = ItemChoiceType.UnitPrice
        salesItemLineDetail.TaxCodeRef.ObjectOrNew.Value = "TAX"  ' Some companies (like those with locations) have a tax group 'TAX'.  I have no choice but to hope every company has one.  Using the same code for the customer itself megahangs when trying to get the sales tax, at least on the vax emulator with CA companies.
        ' A blank class leaves ClassRef unset on the line.
        Dim classRef As String = dr("ClassRefId")
        If Not String.IsNullOrWhiteSpace(classRef) Then salesItemLineDetail.ClassRef.ObjectOrNew.Value = classRef
        line.AnyIntuitObject = salesItemLineDetail

        Dim lineList As New List(Of Line)
        lineList.Add(line)
        qboItem.Line = lineList.ToArray

        ' Add returns the invoice as stored, with its Id and tax detail; ASTGetItem inspects and
        ' later deletes this returned object, not qboItem.
        Return ds.Add(qboItem)

    End Function


    ''' <summary>
    ''' Reloads the tax item list through qboListConstructor when at least TaxItemsRefreshHours have
    ''' passed since the last load.
    ''' </summary>
    Private Sub GetTaxItemsIfDue()

        ' Example: a refresh 11.5 hours ago returns here; one 12 or more hours ago, or none yet,
        ' reloads.
        If (Now - LastTaxItems).TotalHours < TaxItemsRefreshHours Then Return

        Dim cons As New ObraVan.QuickBooks.qboListConstructor
        cons.GetTaxItems()
        ' Set only after GetTaxItems returns, so if it throws the time is unchanged and the next
        ' call retries.
        LastTaxItems = Now

    End Sub


    ''' <summary>
    ''' Creates an invoice for a contract and writes its summary into data. Setup is marked as a
    ''' contract, which later makes CommonFinish take its lines from the contract's items.
    ''' </summary>
    Public Sub SendContractInvoice(contractId As String, iAdd As QBFC16.IInvoiceAdd, compJobsDesc As String, ByRef data(,) As String)

        Using db As Data.Database = Get_Database()

            ' Use less memory.
            LastInvoice = Nothing

            Dim su As New Setup(db)
            IsCA = su.IsCA
            su.IsContract = True
            su.ContractIdStr = contractId
            su.ContractCompJobsDesc = compJobsDesc
            Dim qboInvoice As New Invoice

            Using cmd As New SqlCommand("select c.CEMail, c.GlobalTaxCalc, t.MonthsBetweenBills, t.ContractLengthMonths " &
                                        "from dbo.tblContract t " &
                                        "join dbo.tblCustomer c on t.CustomerId = c.CustomerId " &
                                        "where t.Id = @cid")
                ' A Nothing contractId is sent as an empty string so the parameter always carries
                ' a value.
                cmd.Parameters.AddWithValue("@cid", If(contractId, String.Empty))

                Using rdr As IDataReader = db.Execute_DataReader(cmd)

                    If rdr.Read Then
                        ' CommonReader reads e-mail from column 0 and the tax calculation from
                        ' column 1, which this select order supplies.
                        CommonReader(db, su, rdr, iAdd, qboInvoice)
                        If Not String.IsNullOrWhiteSpace(su.MsgCustomerInvoice) Then _
                            qboInvoice.CustomerMemo.ObjectOrNew.Value = Left(su.MsgCustomerInvoice, 1000)
                        ' GetInt16 needs these columns to be smallint and not null; these values
                        ' are set after CommonReader.
                        su.MonthsBetweenBills = rdr.GetInt16(2)
                        su.ContractLengthMonths = rdr.GetInt16(3)
                    End If

                End Using    ' rdr

            End Using    ' cmd

            ' Order matters: CommonReader has already filled e-mail and tax fields, Common adds
            ' header fields from iAdd, then CommonFinish adds the lines and creates the invoice.
            Common(db, su, iAdd, qboInvoice)
            Dim readBack As Invoice = CommonFinish(su, qboInvoice)

            ' readBack is the created invoice, so data gets the Id and number the service
            ' assigned.
            FillReturnData(db, data, readBack)

            ' Use less memory.
            LastInvoice = readBack

        End Using    ' db

    End Sub

    ''' <summary>
    ''' Rebuilds data as rows of name (column 0) and value (column 1). Rows 0 to 4 are always
    ''' present, and row 5 holds the due date only when the invoice has one; ReDim discards whatever
    ''' data held before.
    ''' </summary>
    Private Sub FillReturnData(db As Data.Database, ByRef data(,) As String, ByVal inv As Invoice)

        If inv.DueDateSpecified Then
            ReDim data(5, 1)
            data(5, 0) = "TxnDueDate"
            data(5, 1) = inv.DueDate.ToShortDateString
        Else
            ReDim data(4, 1)
        End If

        data(0, 0) = "TxnID"
        data(0, 1) = inv.Id

        data(1, 0) = "TxnNumber"
        ' DocNumber can be Nothing; the helper turns it into an empty string.
        data(1, 1) = inv.DocNumber.ToStringOrEmpty

        Dim taxAmt As Decimal
        Dim taxName As String = String.Empty

        If inv.TxnTaxDetail IsNot Nothing Then
            ' Tax counts only when TotalTax is flagged as specified; otherwise it stays 0.
            If inv.TxnTaxDetail.TotalTaxSpecified Then taxAmt = inv.TxnTaxDetail.TotalTax

            ' In QBO, it appears at one time this was a simple name.
            If Not inv.TxnTaxDetail.TxnTaxCodeRef Is Nothing Then _
                    taxName = GetSalesTaxRef(db, inv.TxnTaxDetail.TxnTaxCodeRef.Value)
        End If

        Dim subtotal As Decimal
        ' Example: TotalAmt 108.25 with tax 8.25 gives Subtotal 100.00; an unspecified TotalAmt
        ' leaves Subtotal at 0 whatever the tax.
        If inv.TotalAmtSpecified Then subtotal = inv.TotalAmt - taxAmt

        data(2, 0) = "Subtotal"
        data(2, 1) = subtotal.ToString

        data(3, 0) = "SalesTaxAmount"
        data(3, 1) = taxAmt.ToString

        data(4, 0) = "SalesTaxRef"
        data(4, 1) = taxName

    End Sub

    ''' <summary>
    ''' Applies a QBFC mod request to an existing invoice, rebuilds its lines from the local history
    ''' named by tableName and tableId, updates it, fills data and then links the new line Ids to
    ''' the local items. The same tableName picks the queries here, in GetModifyInvoiceItemsCmd and
    ''' in UpdateHistoryInvoiceTxnLineIds.
    ''' </summary>
    Public Sub ModifyInvoice(tableId As Guid, tableName As String, ByRef data(,) As String, iMod As QBFC16.IInvoiceMod)

        Using db As Data.Database = Get_Database()

            ' Use less memory.
            LastInvoice = Nothing

            Dim su As New Setup(db)
            IsCA = su.IsCA
            su.HistoryTableId = tableId
            su.HistoryTableName = tableName
            ' LoadInvoice is used, so an invoice just written by this class comes from the cache
            ' instead of a fetch.
            Dim inv As Invoice = LoadInvoice(iMod.TxnID.GetValue)
            If inv Is Nothing Then Throw New Exception(String.Format("Unable to load QBO invoice Id: {0}, history Id: {1}, table name: {2}",
                                                                      iMod.TxnID.GetValue, tableId.ToString, tableName))

            Dim history As String = Nothing
            ' Only these three table names are accepted; anything else throws before any query
            ' runs.
            Select Case tableName
                Case "tblHistory"
                    history = "select cast(datediff(day, 0, IsNull(CompleteDate, ScheduledStart)) as datetime) ServiceDate, GlobalTaxCalc from dbo.tblHistory where HistoryId = @pid;"
                Case "tblBatchInvoice"
                    ' A batch can join several histories and return several rows; only the first
                    ' row read sets the service date and tax calculation.
                    su.IsBatch = True
                    history = "select cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime) ServiceDate, h.GlobalTaxCalc from dbo.tblBatchInvoice bi " &
                              "join dbo.tblBatchInvoiceHistory bih on bi.BatchInvoiceId = bih.BatchInvoiceId " &
                              "join dbo.tblHistory h on bih.HistoryId = h.HistoryId " &
                              "where bi.BatchInvoiceId = @pid;"
                Case "tblContractHistory"
                    ' Contract history has no service date; the NULL leaves su.SchedDate
                    ' unchanged.
                    history = "select NULL ServiceDate, c.GlobalTaxCalc from dbo.tblContractHistory ch " &
                              "join dbo.tblContract ct on ch.ContractId = ct.Id " &
                              "join dbo.tblCustomer c on ct.CustomerId = c.CustomerId " &
                              "where ch.Id = @pid;"
                Case Else
                    Throw New Exception(String.Format("Unexpected value for tableName: '{0}'", tableName))
            End Select

            Using cmd As New SqlCommand(history)
                cmd.Parameters.AddWithValue("@pid", tableId)
                Using rdr As IDataReader = db.Execute_DataReader(cmd)
                    If rdr.Read Then
                        If Not rdr.IsDBNull(0) Then su.SchedDate = rdr.GetDateTime(0)
                        ' The tax calculation is applied only for CA companies and only when the
                        ' column is not null.
                        If IsCA AndAlso Not rdr.IsDBNull(1) Then
                            su.CAGlobalTaxCalculation = IntToGlobalTaxCalculation(rdr(1))
                            inv.GlobalTaxCalculation = su.CAGlobalTaxCalculation
                            inv.GlobalTaxCalculationSpecified = True

                            ' If we are quickly changing the tax status, it is possible that these are not yet fresh.
                            If su.CAGlobalTaxCalculation = GlobalTaxCalculationEnum.TaxExcluded Then CATaxRates = GetCATaxRates(db)
                        End If
                    End If
                End Using
            End Using

            ' Header changes are made on the loaded invoice, so fields the request does not touch
            ' keep their stored values.
            ModifyCommon(db, su, inv, iMod)
            ' Update returns the stored invoice with its line Ids; caching it lets
            ' UpdateHistoryInvoiceTxnLineIds load it through LoadInvoice without another fetch.
            Dim readBack As Invoice = ModifyCommonFinish(su, inv)

            FillReturnData(db, data, readBack)

            ' Use less memory.
            LastInvoice = readBack

            ' The lines are allocated via server side import and this proc.  The only connection allows us to match
            ' a specific posted history item with a QBO line item.
            UpdateHistoryInvoiceTxnLineIds(readBack.Id, tableId, tableName)

        End Using

    End Sub

    ''' <summary>
    ''' Applies the mod request to the loaded invoice. Unlike Common, it clears terms and class when
    ''' the request lacks them, drops tax detail when partner tax is on, and replaces tax detail
    ''' instead of setting the code on the existing one.
    ''' </summary>
    Private Sub ModifyCommon(db As Data.Database, su As Setup, qboItem As Invoice, iMod As QBFC16.IInvoiceMod)

        ' Nothing converts to False for a Boolean.
        Dim shipException As Boolean = Nothing

        ' If Partner Tax is enabled there is no sense in saving this, for QB anal retentive purposes.
        If PartnerTaxEnabled Then
            ' With partner tax on, the update carries no tax detail at all.
            qboItem.TxnTaxDetail = Nothing
        ElseIf Not iMod.ItemSalesTaxRef Is Nothing AndAlso iMod.ItemSalesTaxRef.FullName.IsSet AndAlso
               Not String.IsNullOrWhiteSpace(iMod.ItemSalesTaxRef.FullName.GetValue) Then

            ' Maps the QuickBooks sales tax item name to its stored tax code Id; apostrophes are
            ' doubled so the name fits the SQL string literal.
            Dim taxRefId As String = db.Execute_Scalar_String_Fast("select top 1 CQboTaxRefId from dbo.tblSalesTax where CItemSalesTaxRef = '" &
                                                                   iMod.ItemSalesTaxRef.FullName.GetValue.Replace("'", "''") & "'")
            ' A new TxnTaxDetail drops any values the loaded invoice had, such as totals, and
            ' sends only the code.
            qboItem.TxnTaxDetail = New TxnTaxDetail()
            qboItem.TxnTaxDetail.TxnTaxCodeRef.ObjectOrNew.Value = taxRefId

        End If

        ' These methods will only overwrite when the corresponding iMod (QB) item is valid.
        qboItem.TxnDateSpecified = QBDateToObject(iMod.TxnDate, qboItem.TxnDate)
        QBStringToObject(iMod.RefNumber, qboItem.DocNumber)

        If Not iMod.TermsRef Is Nothing AndAlso iMod.TermsRef.FullName.IsSet AndAlso
               Not String.IsNullOrWhiteSpace(iMod.TermsRef.FullName.GetValue) Then
            ' The list type enum value is placed in the query as a number.
            Dim pListType As String = CShort(QB_LIST_TYPE.Terms_Ref).ToString
            Dim termsListId As String = db.Execute_Scalar_String_Fast("select top 1 QBListID from dbo.tblQBLists where ListType = " & pListType &
                                                                      " and QBName = '" & iMod.TermsRef.FullName.GetValue.Replace("'", "''") & "'")
            qboItem.SalesTermRef.ObjectOrNew.Value = termsListId
        Else
            ' A request without terms removes the terms from the invoice.
            qboItem.SalesTermRef = Nothing
        End If

        qboItem.DueDateSpecified = QBDateToObject(iMod.DueDate, qboItem.DueDate)

        If ClassTrackingPerTxn AndAlso iMod.ClassRef IsNot Nothing AndAlso iMod.ClassRef.FullName.IsSet AndAlso
                Not String.IsNullOrWhiteSpace(iMod.ClassRef.FullName.GetValue) Then
            Dim pListType As String = CShort(QB_LIST_TYPE.Cust_Class).ToString
            Dim classListId As String = db.Execute_Scalar_String_Fast("select top 1 QBListID from dbo.tblQBLists where ListType = " & pListType &
                                                                      " and QBName = '" & iMod.ClassRef.FullName.GetValue.Replace("'", "''") & "'")
            ' A blank lookup result leaves the class the loaded invoice already had.
            If Not String.IsNullOrWhiteSpace(classListId) Then qboItem.ClassRef.ObjectOrNew.Value = classListId
        Else
            ' Class is removed when class tracking per transaction is off or the request names no
            ' class.
            qboItem.ClassRef = Nothing
        End If

        ' Print status is always sent: NeedToPrint only when the request explicitly sets it True,
        ' otherwise NotSet.
        qboItem.PrintStatusSpecified = True
        If iMod.IsToBePrinted.IsSet AndAlso iMod.IsToBePrinted.GetValue Then
            qboItem.PrintStatus = PrintStatusEnum.NeedToPrint
        Else
            qboItem.PrintStatus = PrintStatusEnum.NotSet
        End If

        ' Is Set is broken in the QBFC dll.  iMod.BillAddress.Addr1.isSet can return True when there is no content.
        If iMod.BillAddress IsNot Nothing Then
            If qboItem.BillAddr Is Nothing Then qboItem.BillAddr = New PhysicalAddress
            ' For each line that is copied, TrickIntuit is called until shipException becomes
            ' True; after that the remaining lines are only copied.
            If QBStringToObject(iMod.BillAddress.Addr1, qboItem.BillAddr.Line1) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.BillAddr.Line1)
            If QBStringToObject(iMod.BillAddress.Addr2, qboItem.BillAddr.Line2) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.BillAddr.Line2)
            If QBStringToObject(iMod.BillAddress.Addr3, qboItem.BillAddr.Line3) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.BillAddr.Line3)
            If QBStringToObject(iMod.BillAddress.Addr4, qboItem.BillAddr.Line4) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.BillAddr.Line4)
            QBStringToObject(iMod.BillAddress.City, qboItem.BillAddr.City)
            QBStringToObject(iMod.BillAddress.State, qboItem.BillAddr.CountrySubDivisionCode)
            QBStringToObject(iMod.BillAddress.PostalCode, qboItem.BillAddr.PostalCode)
        End If

        ' The office setting overrides any ship address in the request.
        If su.UseOfficeAddressOnInvoice = True Then
            Dim addr As PhysicalAddress = Nothing  ' Will be instantiated in our method.
            PopulateOfficeAddress(addr, su)
            qboItem.ShipAddr = addr
        Else
            If iMod.ShipAddress IsNot Nothing Then

                ' Reset so the ship address gets its own TrickIntuit pass, whatever happened with
                ' the bill address.
                shipException = False
                If qboItem.ShipAddr Is Nothing Then qboItem.ShipAddr = New PhysicalAddress
                If QBStringToObject(iMod.ShipAddress.Addr1, qboItem.ShipAddr.Line1) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.ShipAddr.Line1)
                If QBStringToObject(iMod.ShipAddress.Addr2, qboItem.ShipAddr.Line2) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.ShipAddr.Line2)
                If QBStringToObject(iMod.ShipAddress.Addr3, qboItem.ShipAddr.Line3) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.ShipAddr.Line3)
                If QBStringToObject(iMod.ShipAddress.Addr4, qboItem.ShipAddr.Line4) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.ShipAddr.Line4)
                QBStringToObject(iMod.ShipAddress.City, qboItem.ShipAddr.City)
                QBStringToObject(iMod.ShipAddress.State, qboItem.ShipAddr.CountrySubDivisionCode)
                QBStringToObject(iMod.ShipAddress.PostalCode, qboItem.ShipAddr.PostalCode)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Replaces the invoice's whole line list with lines built from the local items, then updates
    ''' it. ApplyTaxAfterDiscount is only ever set to True here, so when the line builder does not
    ''' ask for it the loaded invoice keeps its previous value.
    ''' </summary>
    Private Function ModifyCommonFinish(setups As Setup, qboItem As Invoice) As Intuit.Ipp.Data.Invoice

        Dim lineList As List(Of Line) = Nothing
        Dim applyDiscBeforeTax As Boolean
        Using cmd As SqlClient.SqlCommand = GetModifyInvoiceItemsCmd(setups)
            ' applyDiscBeforeTax stays False unless GetLineList sets it.
            lineList = QboLineOperations.GetLineList(cmd, setups, applyDiscBeforeTax)
        End Using

        If applyDiscBeforeTax Then
            qboItem.ApplyTaxAfterDiscount = True
            qboItem.ApplyTaxAfterDiscountSpecified = True
        End If

        qboItem.Line = lineList.ToArray
        Return QboDataService("75").Update(qboItem)

    End Function

    ''' <summary>
    ''' Creates an invoice for a customer's job or for a batch of its histories between the batch
    ''' dates, then fills data. pisBatch and pJobBillType decide which item query CommonFinish runs.
    ''' </summary>
    Public Sub SendInvoice(customerId As String, pisBatch As Boolean, pJobBillType As Integer, ByRef data(,) As String, iAdd As QBFC16.IInvoiceAdd,
                           batchStartDate As Date, batchEndDate As Date)

        Using db As Data.Database = Get_Database()

            ' Use less memory.
            LastInvoice = Nothing

            Dim su As New Setup(db)
            IsCA = su.IsCA
            su.IsBatch = pisBatch
            su.JobBillType = pJobBillType
            su.CustomerIdStr = customerId
            su.BatchStartDate = batchStartDate
            su.BatchEndDate = batchEndDate
            Dim qboInvoice As New Invoice

            ' no utf-8 in tblCustomer.
            Using cmd As New SqlCommand("select CEMail, GlobalTaxCalc, CJobInstructions, SchedDate from dbo.tblCustomer where CustomerId = @cid")
                ' A Nothing customerId is sent as an empty string so the parameter always carries
                ' a value.
                cmd.Parameters.AddWithValue("@cid", If(customerId, String.Empty))

                Using rdr As IDataReader = db.Execute_DataReader(cmd)
                    If rdr.Read Then
                        ' Column order matches CommonReader: e-mail first, tax calculation second.
                        CommonReader(db, su, rdr, iAdd, qboInvoice)

                        ' Now get the last used memo... if requested.
                        If su.UseCustomerMemo AndAlso Not rdr.IsDBNull(2) AndAlso Not String.IsNullOrWhiteSpace(rdr(2).ToString) Then
                            ' Job instructions win when the setup asks for them and they are
                            ' non-blank; otherwise the setup's invoice message is used. Either is
                            ' cut to 1000 characters.
                            qboInvoice.CustomerMemo.ObjectOrNew.Value = Left(rdr(2).ToString, 1000)
                        ElseIf Not String.IsNullOrWhiteSpace(su.MsgCustomerInvoice) Then
                            qboInvoice.CustomerMemo.ObjectOrNew.Value = Left(su.MsgCustomerInvoice, 1000)
                        End If

                        ' History trumps customer sched write off.
                        If Not rdr.IsDBNull(3) Then su.SchedDate = rdr.GetDateTime(3)
                    End If

                End Using    ' rdr

            End Using    ' cmd

            ' Header fields from iAdd are applied after CommonReader, and lines are built last.
            Common(db, su, iAdd, qboInvoice)

            ' No need to look up missing items for the WO PDF, but needed for the actual database history generation.
            Dim readBack As Invoice = CommonFinish(su, qboInvoice)

            ' Summary comes from the stored invoice returned by Add.
            FillReturnData(db, data, readBack)

            ' Use less memory.
            LastInvoice = readBack

        End Using

    End Sub

    ''' <summary>
    ''' A single-entry cache: the cached invoice is returned only when its Id equals invoiceId
    ''' exactly; anything else is fetched.
    ''' </summary>
    Private Function LoadInvoice(invoiceId As String) As Invoice

        If Not LastInvoice Is Nothing AndAlso LastInvoice.Id = invoiceId Then Return LastInvoice
        Dim dataService As DataService = QboDataService("75")
        Dim invoice As New Invoice
        invoice.Id = invoiceId
        Return dataService.FindById(invoice)

    End Function

    ''' <summary>
    ''' Writes each invoice line Id into TxnLineId of the local item at the same position. This
    ''' works only because the item queries here and in GetModifyInvoiceItemsCmd sort the items the
    ''' same way the invoice lines were built. An invoice with no lines or no matching rows ends
    ''' quietly.
    ''' </summary>
    Public Sub UpdateHistoryInvoiceTxnLineIds(invoiceId As String, historyId As Guid, tableName As String)

        ' historyId is the lookup id for historical QB invoices, and batchinvoiceid for real time invoices.

        Dim inv As Invoice = LoadInvoice(invoiceId)
        If inv Is Nothing Then Throw New Exception(String.Format("Unable to load QBO invoice Id: {0}, history Id: {1}, table name: {2}",
                                                                  invoiceId, historyId.ToString, tableName))

    ' Lines was created via server side import, and posting from history "tables".  The Id, a local item rather than a qb txnline
    ' id is used.
        If inv.Line Is Nothing OrElse inv.Line.Length = 0 Then Return

        Dim sql As String
        Select Case tableName
            Case "tblHistory"
                ' Sorted by JItemSortOrder, the same order GetModifyInvoiceItemsCmd uses for
                ' tblHistory.
                sql = "select Id, TxnLineId from dbo.tblHistoryItem where HistoryId = @hid order by JItemSortOrder;"
            Case "tblContractHistory"
                sql = "select Id, TxnLineId from dbo.tblContractHistoryItem where ContractHistoryId = @hid order by JItemSortOrder;"
            Case "tblBatchInvoice"
                ' This sort is identical to the tblBatchInvoice query in GetModifyInvoiceItemsCmd;
                ' changing one without the other misaligns the positions.
                sql = "select j.Id, j.TxnLineId  " &
                      "from dbo.tblBatchInvoice bi join dbo.tblBatchInvoiceHistory bih on bi.BatchInvoiceId = bih.BatchInvoiceId " &
                      " join dbo.tblHistory h on bih.HistoryId = h.HistoryId join dbo.tblHistoryItem j on h.HistoryId = j.HistoryId " &
                      " where bi.BatchInvoiceId = @hid " &
                      " order by cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime), h.CompleteStart, h.HistoryId, h.CJobDesc, j.JItemSortOrder, j.JItemRef;"
            Case Else
                Throw New Exception(String.Format("Unexpected tableName: '{0}'", tableName))
        End Select

        ' Opens its own connection from ConnectionString instead of using Get_Database.
        Using conn As New SqlConnection(ConnectionString)
            Dim da As New SqlDataAdapter(sql, conn)
            ' The builder derives the update command for the single-table selects, which da.Update
            ' needs in the tblHistory and tblContractHistory cases.
            Dim cb As New SqlCommandBuilder(da)
            da.SelectCommand.Parameters.AddWithValue("@hid", historyId)
            conn.Open()
            Dim dt As New DataTable
            da.Fill(dt)

            If dt.Rows Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub

            ' 25 is only the starting capacity.
            Dim lineIds As New List(Of (ItemIndex As Integer, QboTxnLineId As Integer, DetailType As LineDetailTypeEnum))(25)
            ' Starts at -1 so the first counted line gets index 0.
            Dim itemIndex As Integer = -1

            For i = 0 To inv.Line.Length - 1
                Dim line As Line = inv.Line(i)
                ' Lines without a detail type are not counted and get no row.
                If line Is Nothing OrElse Not line.DetailTypeSpecified Then Continue For

                ' Group can have group detail and description.
                Select Case line.DetailType
                    Case LineDetailTypeEnum.DescriptionOnly, LineDetailTypeEnum.SalesItemLineDetail
                        itemIndex += 1
                        ' CType to Integer needs a numeric line Id; a non-numeric Id throws
                        ' InvalidCastException.
                        lineIds.Add((itemIndex, CType(line.Id, Integer), line.DetailType))
                    ' A group takes one index for itself and one for each nested description or
                    ' sales line. Example: top-level lines Sales, Group with two Sales, SubTotal
                    ' give indices 0, 1, 2, 3; the SubTotal line is skipped, so four rows are
                    ' expected.
                    Case LineDetailTypeEnum.GroupLineDetail
                        itemIndex += 1
                        lineIds.Add((itemIndex, CType(line.Id, Integer), line.DetailType))
                        If line.AnyIntuitObject IsNot Nothing Then
                            Dim gl As GroupLineDetail = TryCast(line.AnyIntuitObject, GroupLineDetail)
                            If gl IsNot Nothing AndAlso gl.Line IsNot Nothing AndAlso gl.Line.Length > 0 Then
                                For j = 0 To gl.Line.Length - 1
                                    Dim line1 As Line = gl.Line(j)
                                    If line1 Is Nothing OrElse Not line1.DetailTypeSpecified OrElse
                                            line1.DetailType <> LineDetailTypeEnum.DescriptionOnly And line1.DetailType <> LineDetailTypeEnum.SalesItemLineDetail Then
                                        Continue For
                                    End If
                                    itemIndex += 1
                                    lineIds.Add((itemIndex, CType(line1.Id, Integer), line1.DetailType))
                                Next
                            End If
                        End If
                End Select

            Next

            ' A count mismatch is only logged; the mapping still fills as many rows as both sides
            ' have.
            If lineIds.Count <> dt.Rows.Count Then
                ' Should not happen, but we are working with history to establish a relationship.
                ' No point in running and going nuts over this.
                EventLog.LogApplicationEvent(String.Format("UpdateHistoryInvoiceTxnLineIds mismatched item count. QBO invoice Id: {0}, history Id: {1}, table name: {2}, inv items: {3}, db items: {4}",
                                                           invoiceId, historyId.ToString, tableName,
                                                           lineIds.Count.ToString, dt.Rows.Count.ToString))
            End If

            Dim update As Boolean
            For Each cur In lineIds
                ' Indices only grow, so the first one past the last row ends the loop.
                If (dt.Rows.Count - 1) < cur.ItemIndex Then Exit For
                Dim dr As DataRow = dt.Rows(cur.ItemIndex)
                If dr IsNot Nothing Then
                    ' Only rows changed here are written by da.Update.
                    dr("TxnLineId") = cur.QboTxnLineId.ToString
                    update = True
                End If
            Next

            If update Then
                ' By design for we do NOT want passive writing to any BatchInvoice* tables. Turn off update command.
                If tableName = "tblBatchInvoice" Then
                    ' Update on tblHistoryItem keyed by Id, with parameters bound to the
                    ' DataTable's source columns; this replaces the builder's command, which a
                    ' multi-table join cannot supply.
                    Dim cmdU As New SqlCommand("update dbo.tblHistoryItem set TxnLineId = @tid where Id = @id;", conn)
                    cmdU.Parameters.Add(New SqlParameter("@tid", SqlDbType.NVarChar, 50, "TxnLineId"))
                    cmdU.Parameters.Add(New SqlParameter("@id", SqlDbType.UniqueIdentifier, 16, "Id"))
                    da.UpdateCommand = cmdU
                End If
                ' Nothing is written unless at least one row was assigned.
                da.Update(dt)
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Builds the line list for a new invoice from contract items or from job and batch items, sets
    ''' the tax-after-discount flag when asked, and adds the invoice. The returned stored copy
    ''' carries the Id, DocNumber and totals that FillReturnData reads.
    ''' </summary>
    Private Function CommonFinish(setups As Setup, qboItem As Invoice) As Invoice

        Dim lineList As List(Of Line) = Nothing
        Dim applyDiscBeforeTax As Boolean

        ' IsContract is set only by SendContractInvoice; SendInvoice reaches the job or batch
        ' query.
        If setups.IsContract Then

            Using cmd As SqlClient.SqlCommand = GetContractInvoiceItemsCmd(setups)
                lineList = QboLineOperations.GetLineList(cmd, setups, applyDiscBeforeTax)
            End Using

        Else

            Using cmd As SqlClient.SqlCommand = GetInvoiceItemsCmd(setups)
                lineList = QboLineOperations.GetLineList(cmd, setups, applyDiscBeforeTax)
            End Using

        End If

        If applyDiscBeforeTax Then
            qboItem.ApplyTaxAfterDiscount = True
            qboItem.ApplyTaxAfterDiscountSpecified = True
        End If

        qboItem.Line = lineList.ToArray
        Return QboDataService("75").Add(qboItem)

    End Function

    ''' <summary>
    ''' Sets e-mail, e-mail status and the CA tax calculation from the header row. The reader must
    ''' have the e-mail list at column 0 and the tax calculation at column 1.
    ''' </summary>
    Private Sub CommonReader(db As Data.Database, su As Setup, dr As IDataReader, iAdd As QBFC16.IInvoiceAdd, qboItem As Invoice)

        If Not dr.IsDBNull(0) AndAlso Not String.IsNullOrWhiteSpace(dr(0).ToString) Then
            ' The e-mail text is split into two addresses; the second, when present, becomes the
            ' CC address.
            Dim tpl As (email1 As String, email2 As String) = ParsedEmailAddresses(dr(0).ToString)
            qboItem.BillEmail.ObjectOrNew.Address = tpl.email1
            If Not String.IsNullOrWhiteSpace(tpl.email2) Then qboItem.BillEmailCc.ObjectOrNew.Address = tpl.email2
            ' NeedToSend requires both an e-mail address and an explicit True in the request.
            If iAdd.IsToBeEmailed.IsSet AndAlso iAdd.IsToBeEmailed.GetValue Then
                qboItem.EmailStatus = EmailStatusEnum.NeedToSend
                qboItem.EmailStatusSpecified = True
            End If
        End If

        ' Otherwise the status is sent explicitly as NotSet.
        If Not qboItem.EmailStatusSpecified Then
            qboItem.EmailStatus = EmailStatusEnum.NotSet
            qboItem.EmailStatusSpecified = True
        End If

        ' For CA companies the tax calculation is copied to both the setup and the invoice.
        If IsCA AndAlso Not dr.IsDBNull(1) Then
            su.CAGlobalTaxCalculation = IntToGlobalTaxCalculation(dr(1))
            qboItem.GlobalTaxCalculation = su.CAGlobalTaxCalculation
            qboItem.GlobalTaxCalculationSpecified = True

            ' If we are quickly changing the tax status, it is possible that these are not yet fresh.
            If su.CAGlobalTaxCalculation = GlobalTaxCalculationEnum.TaxExcluded Then CATaxRates = GetCATaxRates(db)
        End If

    End Sub

    ''' <summary>
    ''' Fills the header of a new invoice from the QBFC add request: customer, number, print status,
    ''' addresses, date, tax code, terms, class, memo and online payment flags. Unlike ModifyCommon
    ''' it only sets values the request supplies and never clears any.
    ''' </summary>
    Private Sub Common(db As Data.Database, su As Setup, iAdd As QBFC16.IInvoiceAdd, qboItem As Invoice)

        Dim shipException As Boolean = Nothing

        ' The customer ListID is read without a check, so the request must carry one.
        qboItem.CustomerRef.ObjectOrNew.Value = iAdd.CustomerRef.ListID.GetValue
        QBStringToObject(iAdd.RefNumber, qboItem.DocNumber)

        qboItem.PrintStatusSpecified = True
        If iAdd.IsToBePrinted.IsSet AndAlso iAdd.IsToBePrinted.GetValue Then
            qboItem.PrintStatus = PrintStatusEnum.NeedToPrint
        Else
            qboItem.PrintStatus = PrintStatusEnum.NotSet
        End If

        ' Is Set is broken in the QBFC dll.  iAdd.BillAddress.Addr1.isSet can return True when there is no content.
        If iAdd.BillAddress IsNot Nothing Then
            If qboItem.BillAddr Is Nothing Then qboItem.BillAddr = New PhysicalAddress
            If QBStringToObject(iAdd.BillAddress.Addr1, qboItem.BillAddr.Line1) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.BillAddr.Line1)
            If QBStringToObject(iAdd.BillAddress.Addr2, qboItem.BillAddr.Line2) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.BillAddr.Line2)
            If QBStringToObject(iAdd.BillAddress.Addr3, qboItem.BillAddr.Line3) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.BillAddr.Line3)
            If QBStringToObject(iAdd.BillAddress.Addr4, qboItem.BillAddr.Line4) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.BillAddr.Line4)
            QBStringToObject(iAdd.BillAddress.City, qboItem.BillAddr.City)
            QBStringToObject(iAdd.BillAddress.State, qboItem.BillAddr.CountrySubDivisionCode)
            QBStringToObject(iAdd.BillAddress.PostalCode, qboItem.BillAddr.PostalCode)
        End If

        ' The office setting overrides any ship address in the request.
        If su.UseOfficeAddressOnInvoice = True Then
            Dim addr As PhysicalAddress = Nothing
            PopulateOfficeAddress(addr, su)
            qboItem.ShipAddr = addr
        ElseIf iAdd.ShipAddress IsNot Nothing Then
            ' Reset so the ship address gets its own TrickIntuit pass, whatever happened with the
            ' bill address.
            shipException = False
            If qboItem.ShipAddr Is Nothing Then qboItem.ShipAddr = New PhysicalAddress
            If QBStringToObject(iAdd.ShipAddress.Addr1, qboItem.ShipAddr.Line1) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.ShipAddr.Line1)
            If QBStringToObject(iAdd.ShipAddress.Addr2, qboItem.ShipAddr.Line2) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.ShipAddr.Line2)
            If QBStringToObject(iAdd.ShipAddress.Addr3, qboItem.ShipAddr.Line3) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.ShipAddr.Line3)
            If QBStringToObject(iAdd.ShipAddress.Addr4, qboItem.ShipAddr.Line4) AndAlso Not shipException Then TrickIntuit(shipException, qboItem.ShipAddr.Line4)
            QBStringToObject(iAdd.ShipAddress.City, qboItem.ShipAddr.City)
            QBStringToObject(iAdd.ShipAddress.State, qboItem.ShipAddr.CountrySubDivisionCode)
            QBStringToObject(iAdd.ShipAddress.PostalCode, qboItem.ShipAddr.PostalCode)
        End If

        qboItem.TxnDateSpecified = QBDateToObject(iAdd.TxnDate, qboItem.TxnDate)

        If Not iAdd.ItemSalesTaxRef Is Nothing AndAlso iAdd.ItemSalesTaxRef.FullName.IsSet AndAlso
               Not String.IsNullOrWhiteSpace(iAdd.ItemSalesTaxRef.FullName.GetValue) Then

            ' Maps the sales tax item name to its stored tax code Id, doubling apostrophes for the
            ' SQL literal; any existing TxnTaxDetail keeps its other values.
            Dim taxRefId As String = db.Execute_Scalar_String_Fast("select top 1 CQboTaxRefId from dbo.tblSalesTax where CItemSalesTaxRef = '" &
                                                                   iAdd.ItemSalesTaxRef.FullName.GetValue.Replace("'", "''") & "'")
            If qboItem.TxnTaxDetail Is Nothing Then qboItem.TxnTaxDetail = New TxnTaxDetail()
            qboItem.TxnTaxDetail.TxnTaxCodeRef.ObjectOrNew.Value = taxRefId

        End If

        ' A request without terms leaves terms unset on the new invoice.
        If Not iAdd.TermsRef Is Nothing AndAlso iAdd.TermsRef.FullName.IsSet AndAlso
               Not String.IsNullOrWhiteSpace(iAdd.TermsRef.FullName.GetValue) Then
            Dim pListType As String = CShort(QB_LIST_TYPE.Terms_Ref).ToString
            Dim termsListId As String = db.Execute_Scalar_String_Fast("select top 1 QBListID from dbo.tblQBLists where ListType = " & pListType &
                                                                      " and QBName = '" & iAdd.TermsRef.FullName.GetValue.Replace("'", "''") & "'")
            qboItem.SalesTermRef.ObjectOrNew.Value = termsListId
        End If

        If ClassTrackingPerTxn AndAlso iAdd.ClassRef IsNot Nothing AndAlso iAdd.ClassRef.FullName.IsSet AndAlso
                Not String.IsNullOrWhiteSpace(iAdd.ClassRef.FullName.GetValue) Then
            Dim pListType As String = CShort(QB_LIST_TYPE.Cust_Class).ToString
            Dim classListId As String = db.Execute_Scalar_String_Fast("select top 1 QBListID from dbo.tblQBLists where ListType = " & pListType &
                                                                      " and QBName = '" & iAdd.ClassRef.FullName.GetValue.Replace("'", "''") & "'")
            ' A blank lookup result leaves ClassRef unset.
            If Not String.IsNullOrWhiteSpace(classListId) Then qboItem.ClassRef.ObjectOrNew.Value = classListId
        End If

        ' The request memo becomes the private note, cut to 4000 characters.
        QBStringToObject(iAdd.Memo, qboItem.PrivateNote)
        If Not qboItem.PrivateNote Is Nothing AndAlso qboItem.PrivateNote.Length > 4000 _
            Then qboItem.PrivateNote = qboItem.PrivateNote.Substring(0, 4000)

        ' SetInvPmt turns on both online ACH and credit card payment for the invoice.
        If SetInvPmt Then
            qboItem.AllowOnlineACHPayment = True
            qboItem.AllowOnlineACHPaymentSpecified = True
            qboItem.AllowOnlineCreditCardPayment = True
            qboItem.AllowOnlineCreditCardPaymentSpecified = True
        End If

    End Sub

    ''' <summary>
    ''' Selects the contract's items marked to print on the work order, in sort order, for
    ''' CommonFinish.
    ''' </summary>
    Private Function GetContractInvoiceItemsCmd(su As Setup) As SqlClient.SqlCommand

        ' The outer apply keeps items with no item list match (ListType and ListId come back null)
        ' and picks one row when several share the name.
        Dim cmd As New SqlClient.SqlCommand(
            "SELECT j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemClass, " &
            "j.JItemGroupType, i.ListType, i.ListId " &
            "FROM dbo.tblContractItem j " &
            "outer apply (select top 1 ListType, ListId from dbo.tblItemList where FullName = j.JItemRef) i " &
            "WHERE j.ContractId = @cid AND j.JItemPrintOnWO <> 0 ORDER BY j.JItemSortOrder;"
        )
        cmd.Parameters.AddWithValue("@cid", If(su.ContractIdStr, String.Empty))
        Return cmd

    End Function

    ''' <summary>
    ''' Builds the item query for SendInvoice in one of three shapes: a parent or customer batch,
    ''' another batch bill type, or the customer's own job items. Batch shapes take only unposted
    ''' histories with status 4, both scheduled times set, and a service date within the batch
    ''' dates.
    ''' </summary>
    Friend Function GetInvoiceItemsCmd(su As Setup) As SqlClient.SqlCommand

        Dim cmd As SqlClient.SqlCommand

        If su.IsBatch Then
            ' Set the skip End Date which should be the same as batch.
            ' This returns history records without items.  The code will check this itemless condition.
            ' All columns will be returned by the datareader, but jitemref will be null if it isn't part of the query.
            ' Modifying the query could result in adjusting the datareader column numbers.  Be sure update checkalleventhandlers for changes.

            ' PO specifically desires the argument date to be the schedstart, not complete date.  Same for view.
            ' Grouping within job history is still sortedby completedate and job ref.
            ' Sorting is byjobref but that appears to still be an issue.

            If su.JobBillType = JobBillTypes.BatchForParent OrElse su.JobBillType = JobBillTypes.BatchForCustomer Then
                ' Histories reached through vwBatchToCustomerParentId for this customer with bill
                ' type 1 or 4; the job name comes from each history's own customer.
                cmd = New SqlClient.SqlCommand(
                                "SELECT hi.JItemRef, hi.JItemDesc, h.CJobDesc, h.CName, hi.JItemQuantity, hi.JItemRate, hi.JItemAmount, " &
                                "hi.JItemSalesTaxCode, hi.JItemClass, " &
                                "hi.JItemGroupType, h.ScheduledStart, i.ListType, i.ListId, j.CFullName, " &
                                "cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime) ServiceDate " &
                                "FROM dbo.tblCustomer c " &
                                "JOIN dbo.vwBatchToCustomerParentId v ON c.CustomerId = v.ParentId " &
                                "JOIN dbo.tblHistory h ON v.HistoryId = h.HistoryId " &
                                "JOIN dbo.tblHistoryItem hi ON h.HistoryId = hi.HistoryId " &
                                "LEFT JOIN dbo.tblCustomer j ON h.CustomerId = j.CustomerId " &
                                "outer apply (select top 1 ListType, ListId from dbo.tblItemList where FullName = hi.JItemRef) i " &
                                "WHERE c.CustomerId = @cid AND h.CJobBillType in (1, 4) AND " &
                                "h.CJobBillTypePosted = 0 AND h.CJobStatus = 4 AND " &
                                "h.ScheduledStart Is Not Null AND h.ScheduledEnd Is Not Null AND " &
                                "cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime) " &
                                    "   between '" & su.BatchStartDate.ToString("yyyy-MM-dd") & "' and '" & su.BatchEndDate.ToString("yyyy-MM-dd") & "' " &
                                "order by cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime), h.CompleteStart, " &
                                    "h.HistoryId, h.CJobDesc, hi.JItemSortOrder, hi.JItemRef;"
                            )
            Else
                ' Histories of this customer whose bill type equals su.JobBillType. The service
                ' date is the completion date, or the scheduled start when there is none, cut to
                ' midnight; BETWEEN includes both ends, so an item completed mid-afternoon on the
                ' end date is included.
                cmd = New SqlClient.SqlCommand(
                                "SELECT hi.JItemRef, hi.JItemDesc, h.CJobDesc, c.CName, hi.JItemQuantity, hi.JItemRate, hi.JItemAmount, " &
                                "hi.JItemSalesTaxCode, hi.JItemClass, " &
                                "hi.JItemGroupType, h.ScheduledStart, i.ListType, i.ListId, c.CFullName, " &
                                "cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime) ServiceDate " &
                                "FROM dbo.tblCustomer c " &
                                "JOIN dbo.tblHistory h ON c.CustomerId = h.CustomerId " &
                                "JOIN dbo.tblHistoryItem hi ON h.HistoryId = hi.HistoryId " &
                                "outer apply (select top 1 ListType, ListId from dbo.tblItemList where FullName = hi.JItemRef) i " &
                                "WHERE c.CustomerId = @cid AND " &
                                    "h.CJobBillType = " & su.JobBillType.ToString & " AND " &
                                    "h.CJobBillTypePosted = 0 AND h.CJobStatus = 4 AND " &
                                    "h.ScheduledStart Is Not Null AND h.ScheduledEnd Is Not Null AND " &
                                    "cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime) " &
                                        "   between '" & su.BatchStartDate.ToString("yyyy-MM-dd") & "' and '" & su.BatchEndDate.ToString("yyyy-MM-dd") & "' " &
                                "order by cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime), h.CompleteStart, " &
                                    "h.HistoryId, h.CJobDesc, hi.JItemSortOrder, hi.JItemRef;"
                            )
            End If

        Else

            ' Job items of the customer marked to print on the work order, in sort order.
            cmd = New SqlClient.SqlCommand(
                "SELECT j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemClass, " &
                    "j.JItemGroupType, i.ListType, i.ListId " &
                "FROM dbo.tblJobItem j " &
                "outer apply (select top 1 ListType, ListId from dbo.tblItemList where FullName = j.JItemRef) i " &
                "WHERE j.CustomerId = @cid AND j.JItemPrintOnWO <> 0 ORDER BY j.JItemSortOrder;"
            )

        End If

        ' All three shapes share @cid; the batch dates are placed in the text as yyyy-MM-dd
        ' literals.
        cmd.Parameters.AddWithValue("@cid", If(su.CustomerIdStr, String.Empty))
        Return cmd

    End Function

    ''' <summary>
    ''' Builds the item query for ModifyCommonFinish from su.HistoryTableName and su.HistoryTableId.
    ''' These selects add each item's Id and TxnLineId and keep the sort that
    ''' UpdateHistoryInvoiceTxnLineIds relies on.
    ''' </summary>
    Friend Function GetModifyInvoiceItemsCmd(su As Setup) As SqlClient.SqlCommand

        Dim cmd As SqlClient.SqlCommand
        Dim sql As String = String.Empty

        Select Case su.HistoryTableName
            Case "tblHistory"
                ' Ordered by JItemSortOrder, the same as the tblHistory query in
                ' UpdateHistoryInvoiceTxnLineIds.
                sql = "select j.Id, j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemClass, " &
                          "j.JItemSite, j.JItemBin, i.ListType, i.ListId, j.JItemGroupType, j.TxnLineId, " &
                          "h.ScheduledStart " &
                      "from dbo.tblHistory h " &
                      "join dbo.tblHistoryItem j on j.HistoryId = h.HistoryId " &
                      "outer apply (select top 1 ListType, ListId from dbo.tblItemList where FullName = j.JItemRef) i " &
                      "where j.HistoryId = @pid " &
                      "order by j.JItemSortOrder;"
            Case "tblContractHistory"
                ' Contract history rows have no ScheduledStart column here.
                sql = "select j.Id, j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemClass, " &
                          "j.JItemSite, j.JItemBin, i.ListType, i.ListId, j.JItemGroupType, j.TxnLineId " &
                      "from dbo.tblContractHistoryItem j " &
                      "outer apply (select top 1 ListType, ListId from dbo.tblItemList where FullName = j.JItemRef) i " &
                      "where j.ContractHistoryId = @pid " &
                      "order by j.JItemSortOrder;"
            Case "tblBatchInvoice"
                ' The sort must stay identical to the tblBatchInvoice query in
                ' UpdateHistoryInvoiceTxnLineIds so positions line up.
                sql = "select j.Id, j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemClass, " &
                          "j.JItemSite, j.JItemBin, i.ListType, i.ListId, j.JItemGroupType, j.TxnLineId, " &
                          "h.CName, h.CJobDesc, h.CompleteDate, h.ScheduledStart, bi.CFullName, cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime) ServiceDate " &
                      "from dbo.tblBatchInvoice bi " &
                      "join dbo.tblBatchInvoiceHistory bih on bi.BatchInvoiceId = bih.BatchInvoiceId " &
                      "join dbo.tblHistory h on bih.HistoryId = h.HistoryId " &
                      "join dbo.tblHistoryItem j on h.HistoryId = j.HistoryId " &
                      "outer apply (select top 1 ListType, ListId from dbo.tblItemList where FullName = j.JItemRef) i " &
                      "where bi.BatchInvoiceId = @pid " &
                      "order by cast(datediff(day, 0, IsNull(h.CompleteDate, h.ScheduledStart)) as datetime), h.CompleteStart, h.HistoryId, h.CJobDesc, j.JItemSortOrder, j.JItemRef;"
        End Select

        cmd = New SqlClient.SqlCommand(sql)
        ' HistoryTableId is the tableId that ModifyInvoice put into the setup.
        cmd.Parameters.AddWithValue("@pid", su.HistoryTableId)
        Return cmd

    End Function

End Class
