Imports Newtonsoft.Json.Linq

''' <summary>
''' QuickBooks Online jobs of QBFunctions against the Intuit SDK stand-in (stubs/Intuit.Ipp, a
''' company store in QBO_COMPANY_STORE) and the SQL Server stand-in; the front end's request
''' objects come from the QBFC stand-in.
''' </summary>
<Collection("QuickBooks")>
Public Class QuickBooksOnlineTests

    ''' <summary>
    ''' The company's realm id; it names the store file and is written to the key row, so both must
    ''' agree.
    ''' </summary>
    Private Const Realm As String = "9130356"
    ''' <summary>
    ''' A store folder per test instance in the temp folder; QBO_COMPANY_STORE points the SDK at it
    ''' in the constructor.
    ''' </summary>
    Private ReadOnly mStore As String = IO.Path.Combine(IO.Path.GetTempPath(), "qbostore_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly mCustomer As Guid = Guid.NewGuid()
    ''' <summary>
    ''' Each instance builds its own database with only the columns the tested jobs read or write;
    ''' tables that only one test needs are created in that test.
    ''' </summary>
    Private ReadOnly mDb As New SqlDatabase(
        "CREATE TABLE USysInfo (qb_mode smallint NOT NULL, EcrmCid int NULL, EcrmEid nvarchar(50) NULL, Patch163 int NOT NULL DEFAULT 1)",
        "CREATE TABLE tblQboKeysEx (RealmId nvarchar(450) NULL, AccessToken nvarchar(4000) NULL, RefreshToken nvarchar(4000) NULL, ATutcDate datetime NULL, RTutcDate datetime NULL, TSheetAccessToken nvarchar(4000) NULL)",
        "CREATE TABLE tblSetup (SQBUSorCA nvarchar(2) NULL, QBOSendCustomerMemo smallint NULL, MsgCustomerInvoice nvarchar(1000) NULL, MsgCustomerEstimate nvarchar(1000) NULL, " &
            "SAddress1 nvarchar(50) NULL, SAddress2 nvarchar(50) NULL, SCity nvarchar(50) NULL, SState nvarchar(50) NULL, SZip nvarchar(50) NULL, ImagesDir nvarchar(255) NULL, QBAdvancedInventory smallint NOT NULL DEFAULT 0, TSheetEnabled smallint NOT NULL DEFAULT 0)",
        "CREATE TABLE tblSetup2 (BatchInvoiceItemDescType int NOT NULL DEFAULT 0, UseOfficeAddressOnInvoice smallint NOT NULL DEFAULT 0)",
        "CREATE TABLE tblCustomer (CustomerId uniqueidentifier NOT NULL PRIMARY KEY, CEMail nvarchar(255) NULL, GlobalTaxCalc tinyint NULL, CJobInstructions nvarchar(1000) NULL, SchedDate datetime NULL)",
        "CREATE TABLE tblJobItem (CustomerId uniqueidentifier NOT NULL, JItemRef nvarchar(255) NULL, JItemDesc nvarchar(1000) NULL, JItemQuantity float NULL, JItemRate decimal(18, 7) NULL, " &
            "JItemAmount decimal(18, 2) NULL, JItemSalesTaxCode nvarchar(10) NULL, JItemClass nvarchar(255) NULL, JItemGroupType nvarchar(10) NULL, JItemPrintOnWO smallint NOT NULL, JItemSortOrder smallint NOT NULL)",
        "CREATE TABLE tblItemList (FullName nvarchar(255) NOT NULL, ListType smallint NOT NULL, ListId nvarchar(50) NULL)",
        "CREATE TABLE tblQBLists (Id uniqueidentifier NOT NULL PRIMARY KEY DEFAULT newid(), QBName nvarchar(255) NOT NULL, QBListID nvarchar(50) NOT NULL, QBParentId nvarchar(50) NOT NULL, " &
            "ListType smallint NOT NULL, AccountType nvarchar(255) NULL, OtherData nvarchar(50) NOT NULL)",
        "CREATE TABLE tblQBTerms (TermsName nvarchar(50) NOT NULL PRIMARY KEY, ListId nvarchar(50) NULL, TermsType smallint NOT NULL DEFAULT 0, DueDays smallint NOT NULL DEFAULT 0, " &
            "DayOfMonthDue smallint NOT NULL DEFAULT 0, DueNextMonthDays smallint NOT NULL DEFAULT 0)",
        "CREATE TABLE tblSalesTax (CItemSalesTaxRef nvarchar(255) NOT NULL PRIMARY KEY, CQboTaxRefId nvarchar(50) NULL, CItemSalesTaxPercent decimal(12, 7) NULL, CQboComponentTax smallint NOT NULL DEFAULT 0, " &
            "CItemTaxGroup smallint NOT NULL DEFAULT 0, QboDupPref smallint NULL, IsUserDefined smallint NOT NULL DEFAULT 0)",
        "CREATE TABLE tblSalesTaxGroup (Id uniqueidentifier NOT NULL PRIMARY KEY DEFAULT newid(), CItemSalesTaxGroupRef nvarchar(255) NULL, CItemSalesTaxRef nvarchar(255) NULL)",
        "CREATE TABLE tblPurchaseOrderItem (POItemID uniqueidentifier NOT NULL, TxnID nvarchar(50) NULL, TxnLineID nvarchar(50) NULL, POItemRef nvarchar(255) NULL, POItemDesc nvarchar(1000) NULL, " &
            "POItemQuantity float NULL, POItemRate decimal(18, 7) NULL, POItemAmount decimal(18, 2) NULL, POItemClass nvarchar(255) NULL, CListID nvarchar(50) NULL, SortOrder smallint NULL)",
        "CREATE TABLE tblBillItem (BItemID uniqueidentifier NOT NULL, TxnID nvarchar(50) NULL, TxnLineID nvarchar(50) NULL, BItemRef nvarchar(255) NULL, BItemDesc nvarchar(1000) NULL, " &
            "BItemQuantity float NULL, BItemRate decimal(18, 7) NULL, BItemAmount decimal(18, 2) NULL, BItemClass nvarchar(255) NULL, CListID nvarchar(50) NULL, BillableStatus smallint NULL)")

    Public Sub New()
        IO.Directory.CreateDirectory(mStore)
        ' Set for the whole process; the Collection attribute keeps these tests from running
        ' beside the desktop tests, which also set shared state.
        Environment.SetEnvironmentVariable("QBO_COMPANY_STORE", mStore)
        ' The store file lists the accepted access tokens, a counter for new ids, and the
        ' company's entities: one customer, a tax code whose one rate is 8 percent, an employee, a
        ' vendor, two active items and one inactive, a term with 30 due days, an active and an
        ' inactive payment method, a class, a customer type, a receivables account, and one
        ' invoice of 64.8 made of a 60 line plus 4.8 tax.
        IO.File.WriteAllText(IO.Path.Combine(mStore, Realm & ".json"), New JObject From {
            {"AccessTokens", New JArray("tok-" & Realm)},
            {"NextId", 100},
            {"Entities", JObject.Parse(
                "{ 'Customer': [{ 'Id': '1', 'SyncToken': '0', 'DisplayName': 'Acme', 'FullyQualifiedName': 'Acme', 'Active': true, 'ActiveSpecified': true, 'MetaData': {} }]," &
                "  'TaxRate': [{ 'Id': '5', 'Name': 'IL', 'RateValue': 8.0, 'RateValueSpecified': true, 'Active': true }]," &
                "  'TaxCode': [{ 'Id': '3', 'Name': 'IL', 'Active': true, 'SalesTaxRateList': { 'TaxRateDetail': [{ 'TaxRateRef': { 'Value': '5' } }] } }]," &
                "  'Employee': [{ 'Id': '7', 'DisplayName': 'Pat Lee', 'Active': true }]," &
                "  'Vendor': [{ 'Id': '8', 'DisplayName': 'Parts Co', 'Active': true }]," &
                "  'Item': [{ 'Id': '20', 'Name': 'Labor', 'FullyQualifiedName': 'Labor', 'Active': true, 'Type': 'Service', 'TypeSpecified': true, 'UnitPrice': 85, 'UnitPriceSpecified': true, 'Description': 'Hourly labor' }," &
                "           { 'Id': '21', 'Name': 'Filter', 'FullyQualifiedName': 'Filter', 'Active': true, 'Type': 'NonInventory', 'TypeSpecified': true, 'UnitPrice': 30, 'UnitPriceSpecified': true }," &
                "           { 'Id': '22', 'Name': 'Old part', 'FullyQualifiedName': 'Old part', 'Active': false, 'Type': 'Inventory', 'TypeSpecified': true }]," &
                "  'Term': [{ 'Id': '30', 'Name': 'Net 30', 'Active': true, 'Type': 'STANDARD', 'AnyIntuitObjects': [30], 'ItemsElementName': ['DueDays'] }]," &
                "  'PaymentMethod': [{ 'Id': '31', 'Name': 'Check', 'Active': true }, { 'Id': '32', 'Name': 'Barter', 'Active': false }]," &
                "  'Class': [{ 'Id': '33', 'FullyQualifiedName': 'Service', 'Active': true }]," &
                "  'CustomerType': [{ 'Id': '34', 'Name': 'Residential', 'Active': true }]," &
                "  'Account': [{ 'Id': '35', 'FullyQualifiedName': 'Accounts Receivable (A/R)', 'AcctNum': '1200', 'AccountType': 'Accounts Receivable', 'Active': true }]," &
                "  'Invoice': [{ 'Id': '50', 'SyncToken': '0', 'DocNumber': '900', 'TxnDate': '2026-11-20T00:00:00', 'TxnDateSpecified': true, 'CustomerRef': { 'Value': '1' }, 'TotalAmt': 64.8, 'TotalAmtSpecified': true," &
                "      'TxnTaxDetail': { 'TotalTax': 4.8, 'TotalTaxSpecified': true }, 'MetaData': {}," &
                "      'Line': [{ 'Id': '1', 'Amount': 60, 'AmountSpecified': true, 'Description': 'Tune-up', 'DetailType': 'SalesItemLineDetail', 'DetailTypeSpecified': true," &
                "                 'AnyIntuitObject': { '$type': 'Intuit.Ipp.Data.SalesItemLineDetail, Intuit.Ipp', 'ItemRef': { 'Value': '20', 'name': 'Labor' }, 'Qty': 1, 'QtySpecified': true, 'TaxCodeRef': { 'Value': 'TAX' } } }] }] }")}}.ToString)
        ' qb_mode 1 selects QuickBooks Online; the desktop tests store 0.
        mDb.Execute("insert USysInfo (qb_mode) values (1)")
        ' The stored access token is the one the store file accepts, and both token dates are an
        ' hour ahead of now.
        mDb.Execute("insert tblQboKeysEx (RealmId, AccessToken, RefreshToken, ATutcDate, RTutcDate) values (@p0, @p1, 'refresh', @p2, @p2)", Realm, "tok-" & Realm, Date.UtcNow.AddHours(1))
        ' A US company that sends no customer memo; the tblSetup2 row keeps its defaults.
        mDb.Execute("insert tblSetup (SQBUSorCA, QBOSendCustomerMemo) values ('US', 0); insert tblSetup2 (BatchInvoiceItemDescType) values (0)")
        ' The local customer whose job items the invoice and estimate tests send.
        mDb.Execute("insert tblCustomer (CustomerId, CEMail) values (@p0, 'ap@acme.example')", mCustomer)
        ' Maps the local item names to the company's item ids 20 and 21.
        mDb.Execute("insert tblItemList (FullName, ListType, ListId) values ('Labor', 0, '20'); insert tblItemList (FullName, ListType, ListId) values ('Filter', 1, '21')")
        ' The local tax named Illinois maps to the company's tax code 3 at 8 percent.
        mDb.Execute("insert tblSalesTax (CItemSalesTaxRef, CQboTaxRefId, CItemSalesTaxPercent) values ('Illinois', '3', 8)")
        ' Labor, 2 at 85 for 170, marked Non: not taxed.
        mDb.Execute("insert tblJobItem (CustomerId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemPrintOnWO, JItemSortOrder) values (@p0, 'Labor', 'Two hours', 2, 85, 170, 'Non', -1, 1)", mCustomer)
        ' Filter, 1 at 30, marked Tax, so it is the only taxed line: 8 percent of 30 is 2.4.
        mDb.Execute("insert tblJobItem (CustomerId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemPrintOnWO, JItemSortOrder) values (@p0, 'Filter', 'Air filter', 1, 30, 30, 'Tax', -1, 2)", mCustomer)
        ' A shared property read by every created object, so it is set once the database is ready.
        Global.ObraVan.My.MyExtensions.ConnectionString = mDb.OdbcConnectionString
        ' Called after the key row is written, as the invalid-token test also does after changing
        ' the row, so the following calls go by the tokens now in the database.
        Global.ObraVan.MyQbo.QboEx.ResetTokens()
    End Sub

    Private Function Stored(entity As String) As JArray
        ' Reads one entity list back from the store file; the indexer gives Nothing for an entity
        ' type that has no list, which the QuickBooks Time test relies on.
        Return CType(JObject.Parse(IO.File.ReadAllText(IO.Path.Combine(mStore, Realm & ".json")))("Entities")(entity), JArray)
    End Function

    ''' <summary>What the front end builds: an invoice request from the QBFC session manager.</summary>
    Private Function InvoiceRequest() As Interop.QBFC16.IInvoiceAdd
        ' Country US and qbXML version 16.0, as the front end requests them.
        Dim rq = New Interop.QBFC16.QBSessionManager().CreateMsgSetRequest("US", 16, 0)
        Dim inv = rq.AppendInvoiceAddRq()
        ' ListID 1 is the company's only customer.
        inv.CustomerRef.ListID.SetValue("1")
        inv.RefNumber.SetValue("1001")
        inv.TxnDate.SetValue(#2026-12-10#)
        ' Named by the local tax name; the job maps it through tblSalesTax to the company's code
        ' 3.
        inv.ItemSalesTaxRef.FullName.SetValue("Illinois")
        inv.BillAddress.Addr1.SetValue("1 Main St")
        inv.BillAddress.City.SetValue("Springfield")
        ' Marked to be e-mailed, which the stored invoice shows as EmailStatus NeedToSend.
        inv.IsToBeEmailed.SetValue(True)
        Return inv
    End Function

    <Fact>
    Public Sub SendInvoice_PutsTheJobItemsAndTaxIntoTheCompany()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' Filled by the call through its ByRef argument: row 0, column 1 holds the new invoice id,
        ' row 2 the subtotal and row 4 the tax name.
        Dim data(,) As String = Nothing
        ' The invoice lines come from the customer's job items in tblJobItem, not from the
        ' request, which has none.
        qbf.SendInvoice(mCustomer.ToString, False, 0, data, InvoiceRequest(), Nothing, Nothing, Nothing)

        ' Finds the new invoice by the id returned in data; the seeded invoice 50 stays beside it.
        Dim inv = Stored("Invoice").Single(Function(i) i("Id").ToString = data(0, 1))
        Assert.Equal("1001", inv("DocNumber").ToString)
        Assert.Equal(2, inv("Line").Count)
        ' The second line, Filter, is the taxed one and goes out with the tax code TAX.
        Assert.Equal("TAX", inv("Line")(1)("AnyIntuitObject")("TaxCodeRef")("Value").ToString)
        ' 170 + 30 and 8% on the taxable 30.
        Assert.Equal(2.4D, CDec(inv("TxnTaxDetail")("TotalTax")))
        ' 200 in lines plus 2.4 tax gives 202.4.
        Assert.Equal(202.4D, CDec(inv("TotalAmt")))
        Assert.Equal("NeedToSend", [Enum].GetName(GetType(Intuit.Ipp.Data.EmailStatusEnum), CInt(inv("EmailStatus"))))
        Assert.Equal(inv("Id").ToString, data(0, 1))
        ' Formatted with the invariant culture so the comparison holds under any current culture;
        ' the subtotal is 200, before tax.
        Assert.Equal("200.0", CDec(data(2, 1)).ToString("0.0", Globalization.CultureInfo.InvariantCulture))
        Assert.Equal("Illinois", data(4, 1))
    End Sub

    <Fact>
    Public Sub SendInvoice_ToACustomerNotInTheCompany_IsRefusedAsTheServiceRefusesIt()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        Dim inv = InvoiceRequest()
        ' No customer with ListID 999 exists in the company.
        inv.CustomerRef.ListID.SetValue("999")
        Dim data(,) As String = Nothing

        ' The service's refusal reaches the caller as an exception whose message starts with the
        ' service's code and text.
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() qbf.SendInvoice(mCustomer.ToString, False, 0, data, inv, Nothing, Nothing, Nothing))
        Assert.StartsWith("2500 - Invalid Reference Id", ex.Message)
        ' Only the seeded invoice is left, so nothing was added.
        Assert.Single(Stored("Invoice"))
    End Sub

    <Fact>
    Public Sub SendPayment_ThenVoid_MovesTheInvoiceBalance()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' A payment of 50, applied in full to the seeded invoice 50.
        Dim pay = New Interop.QBFC16.QBSessionManager().CreateMsgSetRequest("US", 16, 0).AppendReceivePaymentAddRq()
        pay.CustomerRef.ListID.SetValue("1")
        pay.TotalAmount.SetValue(50)
        Dim applied = pay.ORApplyPayment.AppliedToTxnAddList.Append()
        applied.TxnID.SetValue("50")
        applied.PaymentAmount.SetValue(50)
        ' Receives the id of the payment the call creates.
        Dim paymentId As String = Nothing

        qbf.SendPayment(pay, paymentId)
        ' 64.8 less the 50 applied leaves 14.8 owing.
        Assert.Equal(14.8D, CDec(Stored("Invoice").Single()("Balance")))

        ' Voiding by that id brings the invoice back to its full 64.8; the payment stays stored,
        ' with its line amount set to 0.
        qbf.VoidQBPayment(paymentId)
        Assert.Equal(64.8D, CDec(Stored("Invoice").Single()("Balance")))
        Assert.Equal(0D, CDec(Stored("Payment").Single()("Line")(0)("Amount")))
    End Sub

    <Fact>
    Public Sub SendEstimate_AddsTheEstimate()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' The estimate request names the customer and a number but holds no lines.
        Dim est = New Interop.QBFC16.QBSessionManager().CreateMsgSetRequest("US", 16, 0).AppendEstimateAddRq()
        est.CustomerRef.ListID.SetValue("1")
        est.RefNumber.SetValue("E-7")
        qbf.SendEstimate(mCustomer.ToString, est)

        Dim e = Stored("Estimate").Single()
        Assert.Equal("E-7", e("DocNumber").ToString)
        ' The total of 200 is the two job items of the local customer passed as the first
        ' argument, 170 and 30.
        Assert.Equal(200D, CDec(e("TotalAmt")))
    End Sub

    <Fact>
    Public Sub SendSalesReceipt_SendsEveryLineOfTheReceipt()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        Dim rcpt = New Interop.QBFC16.QBSessionManager().CreateMsgSetRequest("US", 16, 0).AppendSalesReceiptAddRq()
        rcpt.CustomerRef.ListID.SetValue("1")
        ' The lines name their items by full name only; the job resolves Labor and Filter to ids
        ' 20 and 21.
        For Each l In {Tuple.Create("Labor", 170), Tuple.Create("Filter", 30)}
            Dim line = rcpt.ORSalesReceiptLineAddList.Append().SalesReceiptLineAdd
            line.ItemRef.FullName.SetValue(l.Item1)
            line.Amount.SetValue(l.Item2)
        Next
        ' Receives the id of the stored receipt.
        Dim txnId As String = Nothing

        qbf.SendSalesReceipt(rcpt, txnId)

        Dim receipt = Stored("SalesReceipt").Single()
        Assert.Equal(txnId, receipt("Id").ToString)
        Assert.Equal({"20", "21"}, receipt("Line").Select(Function(l) l("AnyIntuitObject")("ItemRef")("Value").ToString))
        ' The receipt total is the sum of its lines, 170 + 30.
        Assert.Equal(200D, CDec(receipt("TotalAmt")))
    End Sub

    <Fact>
    Public Sub SendTimeActivity_NamesTheEmployeeAndTheHours()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' A time entry for the employee named by display name, against customer 1.
        Dim tt = New Interop.QBFC16.QBSessionManager().CreateMsgSetRequest("US", 16, 0).AppendTimeTrackingAddRq()
        tt.TxnDate.SetValue(#2026-12-11#)
        tt.EntityRef.FullName.SetValue("Pat Lee")
        tt.CustomerRef.ListID.SetValue("1")
        ' Two hours and thirty minutes.
        tt.Duration.SetValue(2, 30, 0, False)
        ' The two date arguments are given the same value here.
        qbf.SendTimeActivity(tt, #1899-12-30#, #1899-12-30#)

        Dim ta = Stored("TimeActivity").Single()
        ' The name is looked up among the company's employees and resolves to id 7.
        Assert.Equal("7", ta("EmployeeRef")("Value").ToString)
        Assert.Equal(2, CInt(ta("Hours")))
        ' The duration is stored as separate hours and minutes, 2 and 30.
        Assert.Equal(30, CInt(ta("Minutes")))

        ' A worker who is neither an employee nor a vendor is refused.
        tt.EntityRef.FullName.SetValue("Nobody")
        ' Neither an employee nor a vendor carries that name, so the call throws.
        Assert.ThrowsAny(Of Exception)(Sub() qbf.SendTimeActivity(tt, #1899-12-30#, #1899-12-30#))
    End Sub

    <Fact>
    Public Sub SendTimeActivity_ForAQuickBooksTimeCompany_GoesToQuickBooksTime()
        ' The worker is a QuickBooks Time user; with no QuickBooks Time token stored its post stops before the request.
        mDb.Execute("update tblSetup set TSheetEnabled = -1")
        ' Links the worker's name to a QuickBooks Time user id; NameType 0 and TSheetId 7 are the
        ' values the job reads.
        mDb.Execute("CREATE TABLE tblQBNames (QBName nvarchar(255) NOT NULL, NameType tinyint NOT NULL, TSheetId int NULL, TSheetDate datetime NULL)")
        mDb.Execute("insert tblQBNames (QBName, NameType, TSheetId) values ('Pat Lee', 0, 7)")
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        Dim tt = New Interop.QBFC16.QBSessionManager().CreateMsgSetRequest("US", 16, 0).AppendTimeTrackingAddRq()
        tt.EntityRef.FullName.SetValue("Pat Lee")
        ' One hour; the request names no customer.
        tt.Duration.SetValue(1, 0, 0, False)

        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() qbf.SendTimeActivity(tt, #1899-12-30#, #1899-12-30#))
        Assert.Contains("No QuickBooks Time API application Access Token has been applied.", ex.Message)
        ' The store has no TimeActivity list at all, so Stored returns Nothing: nothing reached
        ' the company.
        Assert.Null(Stored("TimeActivity"))
    End Sub

    <Fact>
    Public Sub GetComboLists_FillTheListTablesWithTheActiveEntries()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' Each loader fills tblQBLists with one list type; the terms also go to tblQBTerms.
        qbf.GetComboListTermsRef()
        qbf.GetComboListPaymentMethod()
        qbf.GetComboListCustClass()
        qbf.GetComboListCustType()
        qbf.GetComboListARAccount()

        ' One row for each list (by QB_LIST_TYPE); the inactive payment method is left out.
        Assert.Equal(5, CInt(mDb.Execute("select count(*) from tblQBLists")))
        ' Triples of list type, name and company id: 0 class, 1 receivables account, 2 customer
        ' type, 3 term, 7 payment method.
        For Each listed In {Tuple.Create(0, "Service", "33"), Tuple.Create(1, "Accounts Receivable (A/R)", "35"), Tuple.Create(2, "Residential", "34"), Tuple.Create(3, "Net 30", "30"), Tuple.Create(7, "Check", "31")}
            Assert.Equal(listed.Item3, CStr(mDb.Execute("select QBListID from tblQBLists where ListType = @p0 and QBName = @p1", listed.Item1, listed.Item2)))
        Next
        ' The account type is stored as the SDK's enumeration name, without the space the store's
        ' text has.
        Assert.Equal("AccountsReceivable", CStr(mDb.Execute("select AccountType from tblQBLists where ListType = 1")))
        ' DueDays 30 comes from the term's value paired with the element name DueDays in the
        ' store.
        Assert.Equal(30, CInt(mDb.Execute("select DueDays from tblQBTerms where ListId = '30'")))
    End Sub

    <Fact>
    Public Sub AddPurchaseOrderAndBill_SendTheLocalItemsAndWriteBackTheLineIds()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        Dim poItem As Guid = Guid.NewGuid(), billItem As Guid = Guid.NewGuid()
        ' The order line: 4 at 12.5 for 50, naming the item by its local name.
        mDb.Execute("insert tblPurchaseOrderItem (POItemID, POItemRef, POItemDesc, POItemQuantity, POItemRate, POItemAmount) values (@p0, 'Filter', 'Air filter', 4, 12.5, 50)", poItem)
        ' The bill line names customer ListID 1 and billable status 0.
        mDb.Execute("insert tblBillItem (BItemID, BItemRef, BItemDesc, BItemQuantity, BItemRate, BItemAmount, CListID, BillableStatus) values (@p0, 'Filter', 'Air filter', 4, 12.5, 50, '1', 0)", billItem)
        Dim rq = New Interop.QBFC16.QBSessionManager().CreateMsgSetRequest("US", 16, 0)
        Dim po = rq.AppendPurchaseOrderAddRq()
        ' The purchase order names its vendor by name and the bill by ListID; both resolve to
        ' vendor 8.
        po.VendorRef.FullName.SetValue("Parts Co")
        Dim bill = rq.AppendBillAddRq()
        bill.VendorRef.ListID.SetValue("8")
        bill.RefNumber.SetValue("INV-55")

        ' Each call returns its transaction id and edit sequence through these ByRef arguments.
        Dim poTxn As String = Nothing, poSeq As String = Nothing, billTxn As String = Nothing, billSeq As String = Nothing
        qbf.AddPurchaseOrder({poItem.ToString}, po, poTxn, poSeq)
        ' The last argument is -1, the Visual Basic True.
        qbf.AddBill({billItem.ToString}, bill, billTxn, billSeq, -1)

        ' A new transaction starts at sync token "0".
        Assert.Equal("0", poSeq)
        Assert.Equal("8", Stored("PurchaseOrder").Single()("VendorRef")("Value").ToString)
        ' The transaction id and a line id are written back to the local order item row.
        Assert.Equal(poTxn, CStr(mDb.Execute("select TxnID from tblPurchaseOrderItem where POItemID = @p0", poItem)))
        Assert.False(IsDBNull(mDb.Execute("select TxnLineID from tblPurchaseOrderItem where POItemID = @p0", poItem)))
        Dim storedBill = Stored("Bill").Single()
        Assert.Equal(billTxn, storedBill("Id").ToString)
        ' The bill line's local name Filter resolved to item 21.
        Assert.Equal("21", storedBill("Line")(0)("AnyIntuitObject")("ItemRef")("Value").ToString)
        ' The edit sequence read back for the bill matches the one the add returned.
        Assert.Equal(billSeq, qbf.GetBillEditSequence(billTxn))
    End Sub

    <Fact>
    Public Sub AddCustomer_ThenInactivate_ReadsBackTheJob()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        Dim id As String = Nothing, fullName As String = Nothing
        ' The last argument is the parent's ListID 1, so the new customer is a job under it with a
        ' qualified full name.
        qbf.AddCustomer("Warehouse", id, fullName, "1")
        Assert.Equal("Acme:Warehouse", fullName)
        ' The id is found by that full name while the customer is active.
        Assert.Equal(id, qbf.GetCustomerId("Acme:Warehouse"))

        ' Each update raises the sync token by one: 0 becomes 1.
        Dim syncToken As String = qbf.UpdateIsActive(id, False)
        Assert.Equal("1", syncToken)
        Assert.Equal(syncToken, qbf.GetEditSequence(id))
        ' The stored customer is marked inactive.
        Assert.False(CBool(Stored("Customer").Single(Function(c) c("Id").ToString = id)("Active")))
        ' Inactive customers are no longer found by name.
        Assert.Equal("", qbf.GetCustomerId("Acme:Warehouse"))
    End Sub

    <Fact>
    Public Sub ImportInvoices_WritesTheInvoicesOfTheRangeToTheTemporaryTables()
        ' The front end's temporary tables (its Access database, which binds the code's @-named
        ' markers by position and takes decimals), here in a database of the SQL Server stand-in.
        Dim tmp As New SqlDatabase("create table tmpTransactionsImport (CListID varchar(50), TxnID varchar(50), TxnType varchar(50), TxnDate varchar(50), [Number] varchar(50), Subtotal decimal(18, 2), SalesTaxTotal decimal(18, 2))",
            "create table tmpTransactionsImportItems (ItemID varchar(50), TxnID varchar(50), ItemRef varchar(255), ItemDesc varchar(255), ItemQuantity float, ItemRate decimal(18, 2), ItemAmount decimal(18, 2), ItemSalesTaxCode varchar(10), ItemOrder int, ItemClass varchar(255))")
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")

        ' The range covers the seeded invoice's date; the tables sit in their own database, passed
        ' by connection string.
        qbf.ImportInvoices(tmp.OdbcConnectionString, #2026-11-01#, #2026-11-30#)

        Assert.Equal("900", CStr(tmp.Execute("select [Number] from tmpTransactionsImport where TxnID = '50'")))
        ' The subtotal is the single 60 line; with the 4.8 tax it makes the invoice total of 64.8.
        Assert.Equal(60D, CDec(tmp.Execute("select Subtotal from tmpTransactionsImport where TxnID = '50'")))
        Assert.Equal(4.8D, CDec(tmp.Execute("select SalesTaxTotal from tmpTransactionsImport where TxnID = '50'")))
        ' The line's item is written by its name, not its id.
        Assert.Equal("Labor", CStr(tmp.Execute("select ItemRef from tmpTransactionsImportItems where TxnID = '50'")))

        ' An invoice outside the range is not imported.
        qbf.ImportInvoices(tmp.OdbcConnectionString, #2026-12-01#, #2026-12-31#)
        ' The count is 0, not 1, so the import empties the table before writing, even when it
        ' finds no invoice.
        Assert.Equal(0, CInt(tmp.Execute("select count(*) from tmpTransactionsImport")))
    End Sub

    <Fact>
    Public Sub GetQBOItems_CopiesTheActiveItemsToTheBulkUpdateList()
        ' As 004_UpgradeDatabase (tblBulkUpdateItemList) creates it: only Id and PrintItemInGroup have defaults.
        mDb.Execute("CREATE TABLE [dbo].[tblBulkUpdateItemList]([Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblBulkUpdateItemList_Id] DEFAULT (newid()), " &
            "[FullName] [nvarchar](255) NOT NULL, [Desc] [nvarchar](max) NULL, [Price] [decimal](18, 7) NOT NULL, [SalesTaxCodeRef] [nvarchar](50) NULL, [ListType] [smallint] NOT NULL, " &
            "[ListId] nvarchar(50) NULL, [Class] nvarchar(255) NULL, [GroupItemListId] nvarchar(50) NULL, [DiscountPercent] [decimal](12, 7) NOT NULL, [GroupItem] [nvarchar](255) NULL, " &
            "[GroupItemQty] [float] NOT NULL, [GroupItemOrder] [smallint] NOT NULL, [PrintItemInGroup] [smallint] NOT NULL CONSTRAINT [DF_tblBulkUpdateItemList_PrintItemInGroup] DEFAULT ((0)), " &
            "[OnHand] [float] NOT NULL, [PurchaseCost] [decimal](18, 7) NOT NULL, [PurchaseDesc] [nvarchar](max) NULL, [ManufacturerPartNumber] nvarchar(255) NULL, " &
            "[PreferredVendor] nvarchar(255) NULL, [IsActive] [bit] NOT NULL, CONSTRAINT [PK_tblBulkUpdateItemList] PRIMARY KEY CLUSTERED ([Id] ASC) ON [PRIMARY])")
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")

        Using owner As New Windows.Forms.Form
            ' A form's window handle is passed as the owner, as a 32-bit integer.
            Assert.True(CBool(qbf.GetQBOItems(mDb.OdbcConnectionString, owner.Handle.ToInt32)))
        End Using

        ' Two of the three items are active; the inactive one is left out.
        Assert.Equal(2, CInt(mDb.Execute("select count(*) from tblBulkUpdateItemList")))
        ' The price comes from the item's UnitPrice, 85.
        Assert.Equal(85D, CDec(mDb.Execute("select Price from tblBulkUpdateItemList where FullName = 'Labor'")))
    End Sub

    <Fact>
    Public Sub GetTaxItems_ReplacesTheSalesTaxListWithTheActiveCodesAndTheirRates()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        ' Replaces the contents of tblSalesTax with the company's tax codes and rates.
        qbf.GetTaxItems()

        ' The code and its one rate share a name, so each gets its id; the old local tax is gone.
        Assert.Equal(2, CInt(mDb.Execute("select count(*) from tblSalesTax")))
        ' The 8 percent rate is stored as the fraction 0.08, where the seeded local row held 8.
        Assert.Equal(0.08D, CDec(mDb.Execute("select CItemSalesTaxPercent from tblSalesTax where CQboTaxRefId = '3' and CQboComponentTax = 0")))
        ' The rate's name gets its id appended because the code already holds the name IL; a
        ' nonzero CQboComponentTax marks it as a component rate.
        Assert.Equal("IL(r5)", CStr(mDb.Execute("select CItemSalesTaxRef from tblSalesTax where CQboTaxRefId = '5' and CQboComponentTax <> 0")))
    End Sub

    <Fact>
    Public Sub ModifyInvoice_ReplacesTheLinesAndWritesTheirIdsToTheHistoryItems()
        ' As 004_UpgradeDatabase defines them, in the columns the job reads.
        mDb.Execute("CREATE TABLE tblHistory (HistoryId uniqueidentifier NOT NULL PRIMARY KEY, CompleteDate datetime NULL, ScheduledStart datetime NULL, GlobalTaxCalc tinyint NULL)")
        mDb.Execute("CREATE TABLE tblHistoryItem (Id uniqueidentifier NOT NULL PRIMARY KEY DEFAULT newid(), HistoryId uniqueidentifier NOT NULL, JItemRef nvarchar(255) NULL, JItemDesc nvarchar(max) NULL, " &
            "JItemQuantity float NULL, JItemRate decimal(18, 7) NULL, JItemAmount decimal(18, 2) NULL, JItemSalesTaxCode nvarchar(3) NULL, JItemClass nvarchar(255) NULL, JItemSite nvarchar(50) NULL, " &
            "JItemBin nvarchar(50) NULL, JItemGroupType nvarchar(50) NULL, TxnLineId nvarchar(50) NULL, JItemSortOrder smallint NOT NULL)")
        Dim history As Guid = Guid.NewGuid()
        ' The history row needs only its id and a completion date.
        mDb.Execute("insert tblHistory (HistoryId, CompleteDate) values (@p0, '2026-11-20')", history)
        ' Labor, 2 at 85 for 170, not taxed, first by sort order.
        mDb.Execute("insert tblHistoryItem (HistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemSortOrder) values (@p0, 'Labor', 'Two hours', 2, 85, 170, 'Non', 1)", history)
        mDb.Execute("insert tblHistoryItem (HistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemSortOrder) values (@p0, 'Filter', 'Air filter', 1, 30, 30, 'Tax', 2)", history)
        ' The modification names the seeded invoice 50 and nothing else.
        Dim iMod = New Interop.QBFC16.QBSessionManager().CreateMsgSetRequest("US", 16, 0).AppendInvoiceModRq()
        iMod.TxnID.SetValue("50")
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        Dim data(,) As String = Nothing

        ' The history id and the table name tell the job where to read the lines; the result array
        ' comes back by reference.
        qbf.ModifyInvoice(history.ToString, "tblHistory", data, iMod, Nothing)

        ' Only the item lines carry a description, so any other lines the invoice holds are left
        ' out.
        Dim lines = Stored("Invoice").Single()("Line").Where(Function(l) l("Description") IsNot Nothing).ToList()
        Assert.Equal({"Two hours", "Air filter"}, lines.Select(Function(l) l("Description").ToString))
        ' The line ids of the stored invoice, in order, equal the TxnLineId written to the history
        ' items of sort order 1 and 2.
        Assert.Equal(lines.Select(Function(l) l("Id").ToString), {1, 2}.Select(Function(o) CStr(mDb.Execute("select TxnLineId from tblHistoryItem where JItemSortOrder = @p0", o))))
    End Sub

    <Fact>
    Public Sub GetAllCustomers_ImportsTheCustomersWithTheirLocationsAndJobs()
        ' The application's database as 004 makes it with its setup (tblSetup.SQBOrganization 2: customers, their
        ' locations and the locations' jobs), and a location of Acme with a job in the company.
        Dim app As New SqlDatabase()
        ' Builds the application database inside the empty one created just above.
        Dim target As New UpgradeDatabase.Database With {.ServerName = SqlDatabase.Server, .UserName = "sa", .Password = "sa", .DatabaseName = app.Name}
        ' True must come back for a blank database with the full schema.
        Assert.True(New UpgradeDatabase.Conversion With {.TargetDb = target}.Create_Blank_Database(True))
        ' Switches the new database to QuickBooks Online and stores the same keys the constructor
        ' stored in its own database.
        app.Execute("update USysInfo set qb_mode = 1; insert tblQboKeysEx (RealmId, AccessToken, RefreshToken, ATutcDate, RTutcDate) values (@p0, @p1, 'refresh', @p2, @p2)", Realm, "tok-" & Realm, Date.UtcNow.AddHours(1))
        Dim file = IO.Path.Combine(mStore, Realm & ".json")
        Dim company = JObject.Parse(IO.File.ReadAllText(file))
        Dim customers = CType(company("Entities")("Customer"), JArray)
        ' A location under customer 1.
        customers.Add(JObject.Parse("{ 'Id': '2', 'SyncToken': '0', 'DisplayName': 'Warehouse', 'FullyQualifiedName': 'Acme:Warehouse', 'Active': true, 'ActiveSpecified': true, 'ParentRef': { 'Value': '1' }, 'MetaData': {} }"))
        ' A job under that location, two levels below the customer.
        customers.Add(JObject.Parse("{ 'Id': '3', 'SyncToken': '0', 'DisplayName': 'Roof', 'FullyQualifiedName': 'Acme:Warehouse:Roof', 'Active': true, 'ActiveSpecified': true, 'ParentRef': { 'Value': '2' }, 'MetaData': {} }"))
        IO.File.WriteAllText(file, company.ToString)
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")

        Using owner As New Windows.Forms.Form
            ' The customers are written to the database given by the connection string, not the
            ' one this test instance built.
            qbf.GetAllCustomers(app.OdbcConnectionString, owner.Handle.ToInt32)
        End Using

        ' Record types 0 for the customer, 1 for its location and 2 for the location's job;
        ' sorting makes the comparison independent of the order the rows are read.
        Assert.Equal({"Acme 0", "Roof 2", "Warehouse 1"}, {"1", "2", "3"}.Select(Function(id) CStr(app.Execute("select CName + ' ' + cast(RecordType as nvarchar(3)) from tblCustomer where CListID = @p0", id))).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub Authorise_StoresTheKeysTheServiceIssuedAndConnects()
        ' The QBO web service stand-in (stubs/QboWeb, 127.0.0.1:18462) signs in to the companies of its store.
        Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Climbs from the run folder until a folder holds stubs/QboWeb.
        While Not IO.Directory.Exists(IO.Path.Combine(dir.FullName, "stubs", "QboWeb"))
            dir = dir.Parent
        End While
        Dim store = IO.Path.Combine(dir.FullName, "stubs", "QboWeb", "run", "store")
        ' The last digits of the current tick count give a realm id that is new on each run, so no
        ' earlier keys file is found.
        Dim realm = "77" & DateTime.Now.Ticks.ToString().Substring(8)
        ' The company signed in to has one customer with SyncToken 4, which the final check reads.
        IO.File.WriteAllText(IO.Path.Combine(store, realm & ".json"), "{ 'Entities': { 'Customer': [{ 'Id': '1', 'SyncToken': '4', 'DisplayName': 'Acme', 'Active': true }] } }")
        Environment.SetEnvironmentVariable("QBO_COMPANY_STORE", store)
        ' Deletes the keys so that a row can only come from the authorisation.
        mDb.Execute("delete from tblQboKeysEx")
        Global.ObraVan.MyQbo.QboEx.ResetTokens()
        ' The user setting sends the authorisation to the local web service; it is cleared again
        ' in Finally.
        Using settings As New SSSettings.UserSettings
            settings.AppSetting("QboWebBaseUrl") = "http://127.0.0.1:18462"
        End Using
        ' Xvfb has no window manager to activate the dialog, which starts its sign-in: a watcher thread sends it the
        ' WM_ACTIVATE one would, then clicks Close, as the user does, once the keys are stored (or after 60 s).
        Dim watcher As New Threading.Thread(
            Sub()
                ' One deadline covers both waits.
                Dim until = Date.Now.AddSeconds(60), f As Windows.Forms.Form = Nothing
                Do While f Is Nothing AndAlso Date.Now < until
                    Threading.Thread.Sleep(200)
                    ' Polls every 200 ms for a visible form of that name, taking the last one if
                    ' there are several.
                    f = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().LastOrDefault(Function(x) x.Name = "frmQBOAuthEx" AndAlso x.Visible)
                Loop
                If f Is Nothing Then Return
                ' A wParam of 1 means active; BeginInvoke runs the call on the thread that owns
                ' the form.
                f.BeginInvoke(Sub() f.WindowTarget.OnMessage(Windows.Forms.Message.Create(f.Handle, &H6, New IntPtr(1), IntPtr.Zero)))
                ' Waits until the authorisation has stored a key row or the deadline passes.
                Do While CInt(mDb.Execute("select count(*) from tblQboKeysEx")) = 0 AndAlso Date.Now < until
                    Threading.Thread.Sleep(200)
                Loop
                ' The Close button is the form's CancelButton, clicked on the form's own thread.
                f.BeginInvoke(Sub() f.CancelButton.PerformClick())
            End Sub) With {.IsBackground = True}
        ' A background thread, so a dialog that never appears cannot keep the process alive; it is
        ' started first because the call below returns only once the dialog closes.
        Try
            watcher.Start()
            Using owner As New Windows.Forms.Form
                ' The owner window's handle is passed as a 32-bit integer, as in the other dialog
                ' tests.
                CreateObject("ObraVan.ObraVanInfo").AuthorizeQbo(owner.Handle.ToInt32)
            End Using

            ' The realm of the company signed in to is stored.
            Assert.Equal(realm, CStr(mDb.Execute("select RealmId from tblQboKeysEx")))
            Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
            ' A call through the stored keys reads the customer's SyncToken, 4, from the signed-in
            ' company.
            Assert.Equal("4", qbf.GetEditSequence("1"))
        Finally
            ' The setting is cleared and both store files removed whether or not the test passed,
            ' since that store folder is shared across runs.
            Using settings As New SSSettings.UserSettings
                settings.AppSetting("QboWebBaseUrl") = ""
            End Using
            IO.File.Delete(IO.Path.Combine(store, realm & ".json"))
            IO.File.Delete(IO.Path.Combine(store, realm & ".keys.json"))
        End Try
    End Sub

    <Fact>
    Public Sub AnInvalidTokenComesBackAsTheServiceError()
        ' An access token the store does not list.
        mDb.Execute("update tblQboKeysEx set AccessToken = 'stale'")
        ' Reset so the changed row is read rather than any token used earlier.
        Global.ObraVan.MyQbo.QboEx.ResetTokens()
        Dim qbf As Object = CreateObject("ObraVan.QBFunctions")
        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() qbf.GetEditSequence("1"))
        ' The service's code and text reach the caller in the exception message.
        Assert.Contains("3200 - The access token is not valid", ex.Message)
    End Sub
End Class
