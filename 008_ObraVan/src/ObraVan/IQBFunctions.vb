' Declares the COM contract for a large set of accounting-data operations. An IDispatch-only
' notification interface carries two request-id events, each with a matching delegate. A dual
' interface fetches lists and preferences, imports records given a connection string, and sends or
' modifies records from QBFC16 request objects the caller builds. Many calls return nothing.
' Several add and send calls hand back a transaction id, and some an edit sequence, through ByRef
' arguments.
Imports System.Runtime.InteropServices
Imports Interop

Namespace ObraVan

    ''' <summary>
    ''' IDispatch-only, so a sink is reached by DispId 500 or 520 rather than by vtable slot;
    ''' changing either number breaks that binding.
    ''' </summary>
    <Guid("255EAB6E-FADA-42B5-85B6-CA0E835245A7"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface IQBFunctionsEvents
        ''' <summary>
        ''' Both notifications carry the requestId string as their first argument, so one handler
        ''' can match a ShipToComplete or a QBFError to its request.
        ''' </summary>
        <DispId(500)> Sub ShipToComplete(ByVal requestId As String)
        <DispId(520)> Sub QBFError(ByVal requestId As String, ByVal errorMsg As String)
    End Interface

    ''' <summary>
    ''' Its parameter list mirrors QBFError in IQBFunctionsEvents; the order and types must stay the
    ''' same for the event to reach COM sinks.
    ''' </summary>
    Public Delegate Sub QBFErrorDelegate(ByVal requestId As String, ByVal errorMsg As String)

    ''' <summary>
    ''' Mirrors ShipToComplete, with its single requestId argument.
    ''' </summary>
    Public Delegate Sub ShipToCompleteDelegate(ByVal requestId As String)

    ''' <summary>
    ''' Dual, so early-bound callers depend on member order and late-bound callers depend on
    ''' DispIds; both must stay stable. Ids 18, 59 and 73 are not used.
    ''' </summary>
    <Guid("D1FE597B-EAE1-4dda-B9CA-4E8EF5E397A3"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface IQBFunctions

        ''' <summary>
        ''' pAccessHWnd carries a window handle as a 32-bit Integer, the same form used by every
        ''' member here that takes a handle.
        ''' </summary>
        <DispId(1)> Sub GetAllCustomers(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer)
        <DispId(2)> Sub UpdateCustomer(ByVal pCListId As String)
        <DispId(3)> Sub GetAllCustomerPriceLevels()
        ''' <summary>
        ''' Both flags are Optional and default to False, so SyncAllCustomers() with no arguments
        ''' behaves like SyncAllCustomers(False, False).
        ''' </summary>
        <DispId(4)> Sub SyncAllCustomers(Optional pActiveOnly As Boolean = False, Optional ByVal pSyncFromModifiedDate As Boolean = False)
        <DispId(5)> Sub UpdateBalances(Optional ByVal pActiveOnly As Boolean = False)
        <DispId(6)> Sub GetAllCustomerAccountNumbers()

        ''' <summary>
        ''' GetInventoryParts through GetNewVendors share one shape: a connection string and window
        ''' handle in, a Boolean out. GetQBOItems at DispId 33 follows the same shape.
        ''' </summary>
        <DispId(7)> Function GetInventoryParts(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(8)> Function GetInventoryAssemblies(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(9)> Function GetServiceItems(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(10)> Function GetNonInventoryParts(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(11)> Function GetPaymentItems(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(12)> Function GetDiscountItems(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(13)> Function GetGroupItems(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(14)> Function GetOtherChargeItems(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(15)> Function GetNewEmployees(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        <DispId(16)> Function GetNewVendors(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean
        ''' <summary>
        ''' GetTaxItems and the combo-list, name-list and preference subs take no arguments and
        ''' return nothing, so their effect shows only through state outside the call.
        ''' </summary>
        <DispId(17)> Sub GetTaxItems()

        <DispId(19)> Sub GetComboListCustClass()
        <DispId(20)> Sub GetComboListARAccount()
        <DispId(21)> Sub GetComboListTypeRef()
        <DispId(22)> Sub GetComboListTermsRef()
        <DispId(23)> Sub GetComboListJobType()
        <DispId(24)> Sub GetComboListSalesRep()
        <DispId(25)> Sub GetComboListPaymentMethod()
        <DispId(26)> Sub GetComboListPayrollItem()
        <DispId(27)> Sub GetComboListInventorySite()

        <DispId(28)> Sub GetNamesList()
        <DispId(29)> Sub GetAccountingPreferences()
        <DispId(30)> Sub GetNonTaxableCodePreferences()
        <DispId(31)> Sub GetInventoryPreferences()
        <DispId(32)> Sub GetPriceLevelList()

        <DispId(33)> Function GetQBOItems(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As Boolean

        ''' <summary>
        ''' id and fullyQualifiedName are ByRef so values can be written back to the caller;
        ''' parentId is Nothing when omitted.
        ''' </summary>
        <DispId(34)> Sub AddCustomer(ByVal displayName As String, ByRef id As String, ByRef fullyQualifiedName As String, Optional ByVal parentId As String = Nothing)
        <DispId(35)> Function UpdateIsActive(ByVal id As String, ByVal isActive As Boolean) As String
        <DispId(36)> Function GetEditSequence(ByVal id As String) As String
        ''' <summary>
        ''' obj is typed Object, which COM sees as a Variant, so the caller's type is not checked at
        ''' this boundary.
        ''' </summary>
        <DispId(37)> Function UpdateAllCustomerInfo(ByVal obj As Object, ByVal updateServiceAddress As Boolean, ByVal updateNotes As Boolean) As String
        ''' <summary>
        ''' The caller builds both the QBFC16 invoice and credit memo requests. data is a
        ''' two-dimensional String array passed ByRef, and the batch dates are Object so a Variant,
        ''' including Null, can be passed.
        ''' </summary>
        <DispId(38)> Sub SendInvoice(ByVal customerId As String, ByVal pisBatch As Boolean, ByVal pJobBillType As Integer, ByRef data(,) As String, ByVal iInvoice As QBFC16.IInvoiceAdd, ByVal iCreditMemo As QBFC16.ICreditMemoAdd, ByVal batchStartDate As Object, ByVal batchEndDate As Object)
        <DispId(39)> Sub SendPayment(ByVal iPayment As QBFC16.IReceivePaymentAdd, ByRef txnId As String)
        <DispId(40)> Sub SendTimeActivity(ByVal iTimeTracking As QBFC16.ITimeTrackingAdd, ByVal startTime As Date, ByVal endTime As Date)
        <DispId(41)> Sub GetEstimateItems(ByVal tmpConnectionString As String, ByVal parentFullName As String)
        <DispId(42)> Sub SendContractInvoice(ByVal contractId As String, ByVal compJobsDesc As String, ByVal iInvoice As QBFC16.IInvoiceAdd, ByRef data(,) As String)

        <DispId(43)> Function GetCompanyInfo(ByVal infoName As String) As String
        <DispId(44)> Function GetPurchaseOrderEditSequence(ByVal id As String) As String
        ''' <summary>
        ''' poItemIds, txnId and editSequence are ByRef, so AddPurchaseOrder can write all three
        ''' back; ModifyPurchaseOrder takes the item array but no edit sequence.
        ''' </summary>
        <DispId(45)> Sub AddPurchaseOrder(ByRef poItemIds() As String, ByVal iPurchaseOrder As QBFC16.IPurchaseOrderAdd, ByRef txnId As String, ByRef editSequence As String)
        <DispId(46)> Sub ModifyPurchaseOrder(ByRef poItemIds() As String, ByVal iPurchaseOrder As QBFC16.IPurchaseOrderMod)
        <DispId(47)> Function GetQboLogging() As Boolean
        <DispId(48)> Sub SetQboLogging(ByVal doLogging As Boolean)
        <DispId(49)> Sub GetBillableItems(ByVal tmpConnectionString As String, ByVal listId As String)
        <DispId(50)> Sub UpdateBillableItemsStatus(ByVal iRequestSet As QBFC16.IMsgSetRequest)
        <DispId(51)> Function GetBillEditSequence(ByVal id As String) As String
        ''' <summary>
        ''' Like the purchase-order pair, AddBill returns txnId and editSequence by reference.
        ''' GlobalTaxCalc is Optional and is -1 when omitted, in both AddBill and ModifyBill.
        ''' </summary>
        <DispId(52)> Sub AddBill(ByRef billItemIds() As String, ByVal iBill As QBFC16.IBillAdd, ByRef txnId As String, ByRef editSequence As String, Optional ByVal GlobalTaxCalc As Integer = -1)
        <DispId(53)> Sub ModifyBill(ByRef billItemIds() As String, ByVal iBill As QBFC16.IBillMod, Optional ByVal GlobalTaxCalc As Integer = -1)
        <DispId(54)> Sub GetPOsForReceiveInventory(ByVal tmpConnectionString As String, ByVal vendorName As String)

        ''' <summary>
        ''' Each import call takes its database as tmpConnectionString. The date bounds are Object,
        ''' so a Variant such as Null can be passed.
        ''' </summary>
        <DispId(55)> Sub ImportInvoices(ByVal tmpConnectionString As String, ByVal startDate As Object, ByVal endDate As Object)
        <DispId(56)> Sub ImportEstimates(ByVal tmpConnectionString As String, ByVal startDate As Object, ByVal endDate As Object)
        <DispId(57)> Sub ImportSalesReceipts(ByVal tmpConnectionString As String, ByVal startDate As Object, ByVal endDate As Object)
        <DispId(58)> Sub AppendAdditionalNotes()

        ''' <summary>
        ''' txnId and justTxnId travel together here and in ImportBills; fromModifiedDate is Object,
        ''' like the other import dates.
        ''' </summary>
        <DispId(60)> Sub ImportPurchaseOrders(ByVal tmpConnectionString As String, ByVal fromModifiedDate As Object, ByVal txnId As String, ByVal justTxnId As Boolean)
        <DispId(61)> Sub ImportBills(ByVal tmpConnectionString As String, ByVal fromModifiedDate As Object, ByVal txnId As String, ByVal justTxnId As Boolean)
        <DispId(62)> Sub ImportDeletedPurchaseOrders(ByVal tmpConnectionString As String, ByVal fromModifiedDate As Object)
        <DispId(63)> Sub ImportDeletedBills(ByVal tmpConnectionString As String, ByVal fromModifiedDate As Object)

        <DispId(64)> Sub UnusedExampleModifyShipToAsync(ByVal requestId As String, ByVal customerId As String)

        ''' <summary>
        ''' editSequence is ByRef here and in UpdateShipToAddressNameFromParent, so the caller
        ''' passes the current value in and can receive a changed one back.
        ''' </summary>
        <DispId(65)> Function ManageShipToAddresses(ByVal customerId As String, ByVal modifyAll As Boolean, ByRef editSequence As String, ByVal updateHierarchy As Boolean) As Boolean
        <DispId(66)> Function ShipToAddressNameCount(ByVal customerId As String) As Integer
        <DispId(67)> Sub UpdateShipToAddressNameFromParent(ByVal customerId As String, ByRef editSequence As String)
        <DispId(68)> Function GetCustomerId(ByVal fullName As String) As String

        ''' <summary>
        ''' txnId is ByRef so RefundQBPayment can hand back a transaction id; RefundQBCreditCard
        ''' takes all its ids by value.
        ''' </summary>
        <DispId(69)> Sub RefundQBPayment(ByVal paymentId As String, ByVal iCreditMemo As QBFC16.ICreditMemoAdd, ByRef txnId As String)
        <DispId(70)> Sub VoidQBPayment(ByVal txnId As String)
        <DispId(71)> Sub RefundQBCreditCard(ByVal paymentId As String, ByVal custListId As String, ByVal creditMemoTxnId As String, ByVal pmtAcctListId As String, ByVal arAcctListId As String)
        <DispId(72)> Sub ImportCustomers(ByVal tmpConnectionString As String)

        <DispId(74)> Sub GetComboListCustType()
        <DispId(75)> Sub SendEstimate(ByVal customerId As String, ByVal iEstimate As QBFC16.IEstimateAdd)

        ''' <summary>
        ''' Besides its String result, ASTGetItem can return a status Integer and a message through
        ''' astItemStatus and infoMsg; throwError is a by-value flag.
        ''' </summary>
        <DispId(76)> Function ASTGetItem(ByVal customerId As String, ByVal throwError As Boolean, ByRef astItemStatus As Integer, ByRef infoMsg As String) As String
        <DispId(77)> Function ASTUpdateAllWithHomeOffice(ByRef infoMsg As String) As Boolean

        <DispId(78)> Function IsRealQBOTimeTracking() As Boolean
        ''' <summary>
        ''' expiresDate is Object, so the caller may pass the date as any Variant.
        ''' </summary>
        <DispId(79)> Sub SetTSheetsToken(ByVal accessTokenUnencrypted As String, ByVal expiresDate As Object)

        ''' <summary>
        ''' data is ByRef, as in SendInvoice and SendContractInvoice, and the caller builds both
        ''' QBFC16 mod requests.
        ''' </summary>
        <DispId(80)> Sub ModifyInvoice(ByVal tableId As String, ByVal tableName As String, ByRef data(,) As String, ByVal iInvoice As QBFC16.IInvoiceMod, ByVal iCreditMemo As QBFC16.ICreditMemoMod)
        <DispId(81)> Sub UpdateHistoryInvoiceTxnLineIds(ByVal invoiceId As String, ByVal historyId As String, ByVal tableName As String)
        <DispId(82)> Sub UpdateHistoryCreditMemoTxnLineIds(ByVal memoId As String, ByVal historyId As String, ByVal tableName As String)
        <DispId(83)> Sub ModifyPayment(ByVal iPayment As QBFC16.IReceivePaymentMod)

        ''' <summary>
        ''' Unlike the other import calls, which are subs, this one returns a DateTime.
        ''' </summary>
        <DispId(84)> Function ImportInvoiceBalances(ByVal tmpConnectionString As String, ByVal txnId As String) As DateTime

        <DispId(85)> Sub VoidInvoice(ByVal txnId As String)

        ''' <summary>
        ''' txnId is ByRef, as in SendPayment, so a transaction id can be written back to the
        ''' caller.
        ''' </summary>
        <DispId(86)> Sub SendSalesReceipt(ByVal iReceipt As QBFC16.ISalesReceiptAdd, ByRef txnId As String)
        <DispId(87)> Sub VoidSalesReceipt(ByVal txnId As String)

    End Interface

End Namespace
