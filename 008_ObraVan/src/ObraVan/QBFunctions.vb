Imports System.Runtime.InteropServices
Imports Intuit.Ipp.Data
Imports Interop
Imports ObraVan.MyQbo
Imports ObraVan.MyTSheets

Namespace ObraVan
    ''' <summary>
    ''' COM clients register and bind by this Guid and ProgId, so changing either breaks existing
    ''' callers. ClassInterfaceType.None exposes members only through IQBFunctions, and events are
    ''' sourced from IQBFunctionsEvents.
    ''' </summary>
    <Guid("D1E57E77-B030-4970-B648-BD58BDFD2906")>
    <ClassInterface(ClassInterfaceType.None)>
    <ProgId("ObraVan.QBFunctions")>
    <ComSourceInterfaces(GetType(IQBFunctionsEvents))>
    Public Class QBFunctions
        Implements IQBFunctions

        ''' <summary>
        ''' These events reach COM sinks through IQBFunctionsEvents, so their names and signatures
        ''' must match that interface.
        ''' </summary>
        Public Event QBFError As QBFErrorDelegate
        ''' <summary>
        ''' Each event sink receives the requestId that the caller passed in, so a COM client can
        ''' match a completion or failure to the request that started it when several are in flight.
        ''' </summary>
        Public Event ShipToComplete As ShipToCompleteDelegate

        ''' <summary>
        ''' This is public so its address can be handed to background work, which then raises the
        ''' COM event through this instance.
        ''' </summary>
        Public Sub RaiseShipToComplete(requestId As String)
            ' If no .NET or COM handler is attached, RaiseEvent does nothing and returns normally,
            ' so a worker can call this whether or not anyone listens.
            RaiseEvent ShipToComplete(requestId)
        End Sub

        ''' <summary>
        ''' This is the failure counterpart of RaiseShipToComplete and is handed out the same way
        ''' with AddressOf. It lets background work report an error message tagged with the
        ''' requestId the caller supplied.
        ''' </summary>
        Public Sub RaiseQBFError(requestId As String, errorMsg As String)
            ' Handlers receive the request id first and then the message, in the order
            ' IQBFunctionsEvents declares.
            RaiseEvent QBFError(requestId, errorMsg)
        End Sub

        ''' <summary>
        ''' This, currently unused, method is to exemplify how we can reproduce the 
        ''' functions that changed our existing behavior into an asynchronous
        ''' paradigm.
        ''' </summary>
        ''' <param name="requestId">Unique identifier to allow this function to be called twice in a row
        ''' and raise events to indicate that only one has succeeded while the other failed,
        ''' or both succeeded, etc.
        ''' </param>
        ''' <param name="customerId">Identifier of the Customer whose ShipTo addresses should be updated</param>
        Public Sub UnusedExampleModifyShipToAsync(requestId As String, customerId As String) Implements IQBFunctions.UnusedExampleModifyShipToAsync
            ' Only the desktop edition starts the update. Online the call returns at once and
            ' neither event is raised.
            If MyQboModule.IsQBOnline = False Then
                ' AddressOf binds both handlers to this instance. Whichever one UpdateShipTo calls
                ' raises its event from this object, carrying the requestId given here, so the
                ' caller's sinks on this object are the ones notified.
                QuickBooks.ThreadedVBAInterfaceExample.UpdateShipTo(requestId, customerId, AddressOf RaiseShipToComplete, AddressOf RaiseQBFError)
            End If
        End Sub

        ''' <summary>
        ''' This acts only for the desktop edition. Online the function reaches its end without a
        ''' Return and yields False, with editSequence left as passed.
        ''' </summary>
        Public Function ManageShipToAddresses(customerId As String, modifyAll As Boolean, ByRef editSequence As String,
                                              updateHierarchy As Boolean) As Boolean Implements IQBFunctions.ManageShipToAddresses
            ' This method and its two desktop siblings below test for the desktop edition, the
            ' reverse of most methods in this class. They also have no Try, so desktop failures
            ' reach the caller unwrapped instead of through QboError.
            If MyQboModule.IsQBOnline = False Then
                ' QBFunctions holds no operations object between calls, so each call builds a
                ' fresh QBCustomerOperations and shares nothing with earlier calls except what the
                ' callee keeps itself.
                Dim qboFunction As New QuickBooks.QBCustomerOperations
                ' editSequence is passed ByRef on to the callee, so any new value it assigns flows
                ' back to the COM caller through this method's own ByRef parameter.
                Return qboFunction.ManageShipToAddresses(customerId, modifyAll, editSequence, updateHierarchy)
            End If
        End Function
        ''' <summary>
        ''' Online this yields 0, the default Integer, because that path returns nothing.
        ''' </summary>
        Public Function ShipToAddressNameCount(customerId As String) As Integer Implements IQBFunctions.ShipToAddressNameCount
            ' Only the desktop edition counts ShipTo address names. No Try wraps the call, so its
            ' exceptions propagate as thrown.
            If MyQboModule.IsQBOnline = False Then
                Dim qboFunction As New QuickBooks.QBCustomerOperations
                ' The count comes straight from QBCustomerOperations; this method neither checks
                ' nor adjusts it.
                Return qboFunction.ShipToAddressNameCount(customerId)
            End If
        End Function
        ''' <summary>
        ''' Online this does nothing and editSequence comes back as passed. On the desktop the ByRef
        ''' value is forwarded, so the callee can update it for the caller.
        ''' </summary>
        Public Sub UpdateShipToAddressNameFromParent(customerId As String, ByRef editSequence As String) Implements IQBFunctions.UpdateShipToAddressNameFromParent
            If MyQboModule.IsQBOnline = False Then
                Dim qboFunction As New QuickBooks.QBCustomerOperations
                ' No result is returned; any change reaches the caller only through editSequence.
                qboFunction.UpdateShipToAddressNameFromParent(customerId, editSequence)
            End If
        End Sub
        ''' <summary>
        ''' This acts only for the online edition; the desktop edition ignores the call.
        ''' </summary>
        Public Sub ImportDeletedBills(tmpConnectionString As String, fromModifiedDate As Object) Implements IQBFunctions.ImportDeletedBills
            ' On the desktop edition the call returns at once without touching the connection
            ' string or the date.
            If MyQboModule.IsQBOnline Then
                Try
                    Dim dFromModifiedDate As Date?
                    ' Callers pass Null, Nothing or a Date as Object, and only a real value sets
                    ' the filter; otherwise it stays Nothing. A value that is not a Date, such as
                    ' a string, makes DirectCast throw.
                    If fromModifiedDate IsNot Nothing AndAlso Not IsDBNull(fromModifiedDate) Then
                        ' DirectCast from Object to Date? unboxes a boxed Date into a nullable
                        ' that holds its value. Any other boxed type throws InvalidCastException,
                        ' which the Catch below wraps with QboError.
                        dFromModifiedDate = DirectCast(fromModifiedDate, Date?)
                    End If
                    ' A fresh qboBillOperations is built per call, as in every other online method
                    ' here.
                    Dim qboFunction As New qboBillOperations

                    ' The connection string is passed through unopened; this class never uses it
                    ' itself.
                    qboFunction.ImportDeletedBills(tmpConnectionString, dFromModifiedDate)
                Catch ex As Exception
                    ' Online failures are rethrown as the result of QboError(ex) rather than as
                    ' the original exception.
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' This mirrors ImportDeletedBills for purchase orders: it works online only, treats
        ''' Nothing and DBNull as "no date filter", and wraps failures with QboError.
        ''' </summary>
        Public Sub ImportDeletedPurchaseOrders(tmpConnectionString As String, fromModifiedDate As Object) Implements IQBFunctions.ImportDeletedPurchaseOrders
            If MyQboModule.IsQBOnline Then
                Try
                    Dim dFromModifiedDate As Date?
                    If fromModifiedDate IsNot Nothing AndAlso Not IsDBNull(fromModifiedDate) Then
                        ' A date boxed as any type other than Date throws here and leaves through
                        ' QboError.
                        dFromModifiedDate = DirectCast(fromModifiedDate, Date?)
                    End If
                    ' Purchase orders go through qboPurchaseOrderOperations, whereas bills use
                    ' qboBillOperations.
                    Dim qboFunction As New qboPurchaseOrderOperations

                    ' An absent date is passed as a Date? holding no value, which the callee
                    ' receives as Nothing.
                    qboFunction.ImportDeletedPurchaseOrders(tmpConnectionString, dFromModifiedDate)
                Catch ex As Exception
                    ' On the desktop edition nothing is imported and no exception is raised.
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' txnId and justTxnId are passed to the callee unchanged; this method gives them no
        ''' meaning of its own and does not check whether txnId is empty.
        ''' </summary>
        Public Sub ImportBills(tmpConnectionString As String, fromModifiedDate As Object, txnId As String, justTxnId As Boolean) Implements IQBFunctions.ImportBills
            If MyQboModule.IsQBOnline Then
                Try
                    Dim dFromModifiedDate As Date?
                    If fromModifiedDate IsNot Nothing AndAlso Not IsDBNull(fromModifiedDate) Then
                        ' The same Nothing/DBNull test as the deleted-bills import decides whether
                        ' a modified-date filter is sent.
                        dFromModifiedDate = DirectCast(fromModifiedDate, Date?)
                    End If
                    Dim qboFunction As New qboBillOperations

                    ' The argument order matches this method's parameters, with the converted date
                    ' in place of the Object.
                    qboFunction.ImportBills(tmpConnectionString, dFromModifiedDate, txnId, justTxnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' This is the purchase-order counterpart of ImportBills, with the same date handling and
        ''' the same pass-through of txnId and justTxnId.
        ''' </summary>
        Public Sub ImportPurchaseOrders(tmpConnectionString As String, fromModifiedDate As Object, txnId As String, justTxnId As Boolean) Implements IQBFunctions.ImportPurchaseOrders
            If MyQboModule.IsQBOnline Then
                Try
                    Dim dFromModifiedDate As Date?
                    If fromModifiedDate IsNot Nothing AndAlso Not IsDBNull(fromModifiedDate) Then
                        ' A date boxed as a string, for example, fails the cast and is rethrown
                        ' through QboError.
                        dFromModifiedDate = DirectCast(fromModifiedDate, Date?)
                    End If
                    Dim qboFunction As New qboPurchaseOrderOperations

                    ' qboPurchaseOrderOperations receives the same four values that ImportBills
                    ' hands to qboBillOperations.
                    qboFunction.ImportPurchaseOrders(tmpConnectionString, dFromModifiedDate, txnId, justTxnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' No date conversion is needed here; vendorName goes to the callee unchanged, including
        ''' when it is Nothing or empty.
        ''' </summary>
        Public Sub GetPOsForReceiveInventory(tmpConnectionString As String, vendorName As String) Implements IQBFunctions.GetPOsForReceiveInventory
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboPurchaseOrderOperations

                    ' This returns nothing to the caller, so any list of purchase orders it builds
                    ' leaves only through the callee's own effects, such as the connection string
                    ' it is given.
                    qboFunction.GetPOsForReceiveInventory(tmpConnectionString, vendorName)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Although it takes a QBFC request set, this acts only for the online edition and does
        ''' nothing on the desktop.
        ''' </summary>
        Public Sub UpdateBillableItemsStatus(iRequestSet As QBFC16.IMsgSetRequest) Implements IQBFunctions.UpdateBillableItemsStatus
            ' The QBFC request set is a desktop type, yet it is consumed only on the online path,
            ' where qboBillOperations reads it.
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboBillOperations

                    ' The request set object is handed over by reference, so the callee works on
                    ' the caller's instance.
                    qboFunction.UpdateBillableItemsStatus(iRequestSet)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' No arguments are taken, so whatever qboImportToHistory appends to comes from that class
        ''' or shared state, not from the caller.
        ''' </summary>
        Public Sub AppendAdditionalNotes() Implements IQBFunctions.AppendAdditionalNotes
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboImportToHistory

                    ' On the desktop edition this method does nothing.
                    qboFunction.AppendAdditionalNotes()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Unlike the bill and purchase-order imports, the date tests here check only DBNull, as
        ''' the existing note below explains.
        ''' </summary>
        Public Sub ImportEstimates(tmpConnectionString As String, startDate As Object, endDate As Object) Implements IQBFunctions.ImportEstimates
            If MyQboModule.IsQBOnline Then
                Try
                    Dim dStartDate As Date?
                    Dim dEndDate As Date?

                    ' Only DBNull is tested here, but a Nothing argument still ends up as an empty
                    ' date because DirectCast of Nothing to Date? yields Nothing.
                    If Not IsDBNull(startDate) Then
                        ' A boxed Date unboxes into the nullable. A value of another type throws
                        ' InvalidCastException, which the Catch wraps with QboError.
                        dStartDate = DirectCast(startDate, Date?)
                    End If
                    If Not IsDBNull(endDate) Then
                        ' The end date is converted on its own, so one bound can be open and the
                        ' other set, for example a start date with an end of DBNull.
                        dEndDate = DirectCast(endDate, Date?)
                    End If

                    ' The estimate import shares qboImportToHistory with the sales-receipt,
                    ' invoice and customer imports below.
                    Dim qboFunction As New qboImportToHistory

                    ' Both bounds are passed even when neither holds a value; handling an open
                    ' range is left to the callee.
                    qboFunction.ImportEstimates(tmpConnectionString, dStartDate, dEndDate)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Sales receipts follow the same pattern as ImportEstimates: online only, DBNull means an
        ''' open bound, and failures are wrapped by QboError.
        ''' </summary>
        Public Sub ImportSalesReceipts(tmpConnectionString As String, startDate As Object, endDate As Object) Implements IQBFunctions.ImportSalesReceipts
            If MyQboModule.IsQBOnline Then
                Try
                    Dim dStartDate As Date?
                    Dim dEndDate As Date?

                    If Not IsDBNull(startDate) Then
                        ' As in ImportEstimates, Nothing passes the DBNull test and DirectCast
                        ' turns it into an empty Date?.
                        dStartDate = DirectCast(startDate, Date?)
                    End If
                    If Not IsDBNull(endDate) Then
                        dEndDate = DirectCast(endDate, Date?)
                    End If

                    ' A new qboImportToHistory is built for each call, so no state from an earlier
                    ' import is reused through this class.
                    Dim qboFunction As New qboImportToHistory

                    ' On the desktop edition this import is skipped without an error.
                    qboFunction.ImportSalesReceipts(tmpConnectionString, dStartDate, dEndDate)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Invoices use the same start/end conversion as estimates and sales receipts.
        ''' </summary>
        Public Sub ImportInvoices(tmpConnectionString As String, startDate As Object, endDate As Object) Implements IQBFunctions.ImportInvoices
            If MyQboModule.IsQBOnline Then
                Try
                    Dim dStartDate As Date?
                    Dim dEndDate As Date?

                    If Not IsDBNull(startDate) Then
                        ' Each DBNull bound is left as Nothing, meaning no limit on that side for
                        ' the callee.
                        dStartDate = DirectCast(startDate, Date?)
                    End If
                    If Not IsDBNull(endDate) Then
                        dEndDate = DirectCast(endDate, Date?)
                    End If

                    Dim qboFunction As New qboImportToHistory

                    ' The callee receives the raw connection string and the two nullable bounds.
                    qboFunction.ImportInvoices(tmpConnectionString, dStartDate, dEndDate)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Customers are imported without any date range; only the connection string is passed.
        ''' </summary>
        Public Sub ImportCustomers(tmpConnectionString As String) Implements IQBFunctions.ImportCustomers
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboImportToHistory

                    ' Desktop callers of this method get nothing done and no exception.
                    qboFunction.ImportCustomers(tmpConnectionString)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' listId is passed on unchecked; its meaning belongs to qboBillOperations.
        ''' </summary>
        Public Sub GetBillableItems(tmpConnectionString As String, listId As String) Implements IQBFunctions.GetBillableItems
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboBillOperations
                    ' Nothing is returned, so any billable items found leave only through the
                    ' callee's own effects.
                    qboFunction.GetBillableItems(tmpConnectionString, listId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' There is no edition check, so this reports the shared logging flag for desktop and
        ''' online alike.
        ''' </summary>
        Public Function GetQboLogging() As Boolean Implements IQBFunctions.GetQboLogging
            Return MyQboModule.IsQboLogging
        End Function

        ''' <summary>
        ''' This reads RealTimeTrackingActivatedSetting for either edition. SendTimeActivity instead
        ''' branches on MyQbo.TimeTrackingActivated, a separate member that this method does not
        ''' consult.
        ''' </summary>
        Public Function IsRealQBOTimeTracking() As Boolean Implements IQBFunctions.IsRealQBOTimeTracking
            Return MyQboModule.RealTimeTrackingActivatedSetting
        End Function

        ''' <summary>
        ''' On the desktop edition the token is discarded without an error and nothing is saved.
        ''' </summary>
        Public Sub SetTSheetsToken(accessTokenUnencrypted As String, expiresDate As Object) Implements IQBFunctions.SetTSheetsToken
            If MyQboModule.IsQBOnline Then
                Dim expiresDt As Date? = Nothing
                Try
                    ' The token is saved even when no expiry is given; expiresDt then stays
                    ' Nothing.
                    If expiresDate IsNot Nothing AndAlso Not IsDBNull(expiresDate) Then
                        ' Only a boxed Date converts; any other type throws and leaves through
                        ' QboError.
                        expiresDt = DirectCast(expiresDate, Date?)
                    End If

                    ' The expiry is the first argument and the token the second, the reverse of
                    ' this method's parameter order.
                    MyTSheetsModule.SaveUnencryptedAccessToken(expiresDt, accessTokenUnencrypted)

                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This writes the shared flag with no edition check. Every later reader of IsQboLogging,
        ''' including GetQboLogging, sees the new value.
        ''' </summary>
        Public Sub SetQboLogging(doLogging As Boolean) Implements IQBFunctions.SetQboLogging
            MyQboModule.IsQboLogging = doLogging
        End Sub

        ''' <summary>
        ''' GlobalTaxCalc defaults to -1 and is handed on unchanged. The desktop edition ignores the
        ''' whole call.
        ''' </summary>
        Public Sub ModifyBill(ByRef billItemIds() As String, iBill As QBFC16.IBillMod, Optional GlobalTaxCalc As Integer = -1) Implements IQBFunctions.ModifyBill
            ' The bill modification is handed over as a QBFC IBillMod and translated by
            ' qboBillOperations.
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboBillOperations

                    ' billItemIds is ByRef all the way down, so if the callee replaces or resizes
                    ' the array, the COM caller sees the new one.
                    qboFunction.ModifyBill(billItemIds, iBill, GlobalTaxCalc)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' This is like ModifyBill but has no tax-calculation argument. On the desktop edition
        ''' nothing is done.
        ''' </summary>
        Public Sub ModifyPurchaseOrder(ByRef poItemIds() As String, iPurchaseOrder As QBFC16.IPurchaseOrderMod) Implements IQBFunctions.ModifyPurchaseOrder
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboPurchaseOrderOperations

                    ' poItemIds is forwarded ByRef, so changes the callee makes to the array reach
                    ' the caller.
                    qboFunction.ModifyPurchaseOrder(poItemIds, iPurchaseOrder)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' The ByRef arguments let qboBillOperations hand values back to the COM caller. On the
        ''' desktop edition they come back as passed.
        ''' </summary>
        Public Sub AddBill(ByRef billItemIds() As String, iBill As QBFC16.IBillAdd, ByRef txnId As String,
                           ByRef editSequence As String, Optional GlobalTaxCalc As Integer = -1) Implements IQBFunctions.AddBill

            ' The whole add runs only online; the desktop edition returns with every ByRef
            ' argument untouched.
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboBillOperations

                    ' txnId and editSequence are forwarded ByRef, so the identifiers the callee
                    ' assigns come back through this method's parameters.
                    qboFunction.AddBill(billItemIds, iBill, txnId, editSequence, GlobalTaxCalc)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If

        End Sub
        ''' <summary>
        ''' This is the purchase-order form of AddBill: the same ByRef hand-back of item ids, txnId
        ''' and editSequence, with no GlobalTaxCalc.
        ''' </summary>
        Public Sub AddPurchaseOrder(ByRef poItemIds() As String, iPurchaseOrder As QBFC16.IPurchaseOrderAdd, ByRef txnId As String,
                           ByRef editSequence As String) Implements IQBFunctions.AddPurchaseOrder

            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboPurchaseOrderOperations

                    ' If the callee throws after setting some ByRef values, those values may
                    ' already have reached the caller before QboError's exception does.
                    qboFunction.AddPurchaseOrder(poItemIds, iPurchaseOrder, txnId, editSequence)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Online the value comes from qboListConstructor. Desktop callers must be ready for
        ''' Nothing, not an empty string.
        ''' </summary>
        Public Function GetCompanyInfo(infoName As String) As String Implements IQBFunctions.GetCompanyInfo
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    ' The second argument is always False here; callers of this method cannot
                    ' change it.
                    Return qboFunction.GetCompanyInfo(infoName, False)

                Catch ex As Exception
                    ' Failures are wrapped by QboError, as in the other online calls.
                    Throw QboError(ex)
                End Try
            Else
                ' The desktop edition gets Nothing here rather than the empty string that
                ' GetCustomerId returns.
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' The callee takes iInvoice before compJobsDesc, so the argument order differs from this
        ''' method's own parameters.
        ''' </summary>
        Public Sub SendContractInvoice(contractId As String, compJobsDesc As String, iInvoice As QBFC16.IInvoiceAdd, ByRef data(,) As String) Implements IQBFunctions.SendContractInvoice
            ' The contract invoice is sent only online; the desktop edition leaves data untouched.
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboInvoiceOperations

                    ' data is a two-dimensional array passed ByRef, so whatever the callee writes
                    ' into it is visible to the caller.
                    qboFunction.SendContractInvoice(contractId, iInvoice, compJobsDesc, data)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' parentFullName is passed as given; the estimate items are gathered by qboListConstructor
        ''' using the connection string.
        ''' </summary>
        Public Sub GetEstimateItems(tmpConnectionString As String, parentFullName As String) Implements IQBFunctions.GetEstimateItems
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    ' Nothing is returned here, so results leave only through the callee's own
                    ' effects.
                    qboFunction.GetEstimateItems(tmpConnectionString, parentFullName)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The parameters are non-nullable Dates, so the empty-time convention described below is
        ''' how a caller says "no time".
        ''' </summary>
        Public Sub SendTimeActivity(iTimeTracking As QBFC16.ITimeTrackingAdd, startTime As Date, endTime As Date) Implements IQBFunctions.SendTimeActivity
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim dStartTime As Date?
                    Dim dEndTime As Date?
                    ' Date parameters cannot carry Null over COM, so any value on or before
                    ' 1900-01-01 means "no time" and is passed on as Nothing. An empty COM date
                    ' (1899-12-30) and exactly 1900-01-01 00:00 both become Nothing.
                    If startTime > New Date(1900, 1, 1) Then
                        ' A start of 1900-01-01 00:00:01 is strictly greater than the cutoff and
                        ' is kept, while 1900-01-01 00:00:00 is dropped.
                        dStartTime = startTime
                    End If
                    If endTime > New Date(1900, 1, 1) Then
                        dEndTime = endTime
                    End If
                    ' When TimeTrackingActivated is set, the activity goes to MyTSheetsModule and
                    ' Exit Sub skips the qboTimeActivityOperations path, so a call reaches exactly
                    ' one destination.
                    If MyQbo.TimeTrackingActivated Then
                        MyTSheetsModule.SendTimeActivity(iTimeTracking, dStartTime, dEndTime)
                        Exit Sub
                    End If

                    ' This is reached only when the TSheets route is off.
                    Dim qboFunction As New qboTimeActivityOperations

                    ' Both destinations receive the same converted nullable times.
                    qboFunction.SendTimeActivity(iTimeTracking, dStartTime, dEndTime)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub
        ''' <summary>
        ''' The QBFC payment modification is passed as is to qboPaymentOperations.
        ''' </summary>
        Public Sub ModifyPayment(iPayment As QBFC16.IReceivePaymentMod) Implements IQBFunctions.ModifyPayment
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboPaymentOperations

                    ' On the desktop edition the payment is left alone and no error is raised.
                    qboFunction.ModifyPayment(iPayment)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' On the desktop edition nothing is returned, so the caller receives the default Date,
        ''' 01/01/0001 00:00.
        ''' </summary>
        Public Function ImportInvoiceBalances(tmpConnectionString As String, txnId As String) As Date Implements IQBFunctions.ImportInvoiceBalances
            ' The Return sits inside the Try, so a failure in the callee becomes a QboError
            ' exception instead of a default Date.
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboImportToHistory
                    ' The Date the callee returns is passed straight back to the COM caller.
                    Return qboFunction.ImportInvoiceBalances(tmpConnectionString, txnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Function

        ''' <summary>
        ''' txnId is ByRef so that the id produced by the callee flows back to the caller.
        ''' </summary>
        Public Sub SendSalesReceipt(iReceipt As QBFC16.ISalesReceiptAdd, ByRef txnId As String) Implements IQBFunctions.SendSalesReceipt
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboSalesReceiptOperations

                    ' The callee's method is named SendReceipt, not SendSalesReceipt.
                    qboFunction.SendReceipt(iReceipt, txnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Like SendSalesReceipt, the new transaction id comes back through the ByRef txnId.
        ''' </summary>
        Public Sub SendPayment(iPayment As QBFC16.IReceivePaymentAdd, ByRef txnId As String) Implements IQBFunctions.SendPayment
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboPaymentOperations

                    ' On the desktop edition txnId stays as the caller passed it.
                    qboFunction.SendPayment(iPayment, txnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' customerId is forwarded unchanged to qboEstimateOperations.
        ''' </summary>
        Public Sub SendEstimate(customerId As String, iEstimate As QBFC16.IEstimateAdd) Implements IQBFunctions.SendEstimate
            If MyQboModule.IsQBOnline = True Then
                Try
                    ' A missing estimate is skipped without an error.
                    If iEstimate IsNot Nothing Then
                        ' The estimate operations object is created only when there is an estimate
                        ' to send.
                        Dim qboFunction As New qboEstimateOperations

                        ' Failures in the callee are wrapped by QboError like the rest of the
                        ' online calls.
                        qboFunction.SendEstimate(customerId, iEstimate)
                    End If

                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This never throws. On failure the message goes into infoMsg and the result is False, and
        ''' the desktop edition always gets False.
        ''' </summary>
        Public Function ASTUpdateAllWithHomeOffice(ByRef infoMsg As String) As Boolean Implements IQBFunctions.ASTUpdateAllWithHomeOffice
            ' The online result comes from qboInvoiceOperations, which may also fill infoMsg.
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboInvoiceOperations
                    ' infoMsg is ByRef through both layers, so a message the callee writes reaches
                    ' the caller even on success.
                    Return qboFunction.ASTUpdateAllWithHomeOffice(infoMsg)
                Catch ex As Exception
                    ' QboError(ex) is used here only to obtain the message text; the exception it
                    ' returns is not thrown.
                    infoMsg = QboError(ex).Message
                    Return False
                End Try
            Else
                ' On the desktop edition infoMsg is left as passed.
                Return False
            End If
        End Function

        ''' <summary>
        ''' throwError only decides what the catch below does. The inner call always gets False as
        ''' its last argument.
        ''' </summary>
        Public Function ASTGetItem(customerId As String, throwError As Boolean, ByRef astItemStatus As Integer, ByRef infoMsg As String) As String Implements IQBFunctions.ASTGetItem
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboInvoiceOperations
                    ' astItemStatus and infoMsg are ByRef all the way down, so the callee's values
                    ' reach the caller when it returns normally.
                    Return qboFunction.ASTGetItem(customerId, astItemStatus, infoMsg, False)
                Catch ex As Exception
                    ' The status is set to 2 on every failure, before either throwing or returning
                    ' an empty string, so callers that catch the exception still see it.
                    astItemStatus = 2
                    ' throwError chooses between surfacing the failure as an exception and
                    ' reporting it only through infoMsg and an empty result.
                    If throwError Then
                        Throw QboError(ex)
                    Else
                        ' As in ASTUpdateAllWithHomeOffice, the QboError result supplies only the
                        ' message text here.
                        infoMsg = QboError(ex).Message
                        Return String.Empty
                    End If
                End Try
            Else
                ' On the desktop edition astItemStatus and infoMsg are left untouched.
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' This works only online; the desktop edition ignores the call without parsing historyId.
        ''' </summary>
        Public Sub UpdateHistoryCreditMemoTxnLineIds(memoId As String, historyId As String, tableName As String) Implements IQBFunctions.UpdateHistoryCreditMemoTxnLineIds
            If MyQboModule.IsQBOnline Then
                Try
                    ' A null or malformed historyId throws from Guid.Parse before any online call
                    ' is made.
                    Dim historyGuid As Guid = Guid.Parse(historyId)
                    ' The credit-memo operations receive the parsed Guid rather than the original
                    ' string.
                    Dim qboFunction As New qboCreditMemoOperations

                    ' tableName is forwarded unchecked to name the history table the callee
                    ' updates.
                    qboFunction.UpdateHistoryCreditMemoTxnLineIds(memoId, historyGuid, tableName)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This is the invoice counterpart of UpdateHistoryCreditMemoTxnLineIds, with the same Guid
        ''' parsing.
        ''' </summary>
        Public Sub UpdateHistoryInvoiceTxnLineIds(invoiceId As String, historyId As String, tableName As String) Implements IQBFunctions.UpdateHistoryInvoiceTxnLineIds
            If MyQboModule.IsQBOnline Then
                Try
                    ' A malformed historyId throws inside the Try and leaves through QboError
                    ' before any invoice work.
                    Dim historyGuid As Guid = Guid.Parse(historyId)
                    Dim qboFunction As New qboInvoiceOperations

                    ' The invoice id string and the parsed history Guid go to
                    ' qboInvoiceOperations.
                    qboFunction.UpdateHistoryInvoiceTxnLineIds(invoiceId, historyGuid, tableName)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Voiding runs only online; the desktop edition returns without doing anything.
        ''' </summary>
        Public Sub VoidSalesReceipt(txnId As String) Implements IQBFunctions.VoidSalesReceipt
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboSalesReceiptOperations

                    ' txnId is passed unchecked; an empty or unknown id is left for the callee to
                    ' reject.
                    qboFunction.VoidSalesReceipt(txnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This is the invoice form of VoidSalesReceipt, with the same online-only behaviour.
        ''' </summary>
        Public Sub VoidInvoice(txnId As String) Implements IQBFunctions.VoidInvoice
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboInvoiceOperations

                    ' Errors from the void are wrapped by QboError.
                    qboFunction.VoidInvoice(txnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' data is ByRef, so rows the invoice or credit-memo update writes into it are visible to
        ''' the caller.
        ''' </summary>
        Public Sub ModifyInvoice(tableId As String, tableName As String, ByRef data(,) As String,
                                 iInvoice As QBFC16.IInvoiceMod, iCreditMemo As QBFC16.ICreditMemoMod) Implements IQBFunctions.ModifyInvoice
            If MyQboModule.IsQBOnline Then
                Try
                    ' Guid.Parse throws on a null or malformed tableId. Because it sits inside the
                    ' Try, that failure also leaves through QboError.
                    Dim invoiceGuid As Guid = Guid.Parse(tableId)

                    ' Same precedence as SendInvoice: the invoice is modified when present, the
                    ' credit memo only otherwise. With neither, the call does nothing beyond
                    ' parsing the Guid.
                    If iInvoice IsNot Nothing Then
                        ' Only the invoice branch builds qboInvoiceOperations; the credit-memo
                        ' branch builds its own operations object.
                        Dim qboFunction As New qboInvoiceOperations

                        ' The invoice path receives the same Guid, table name and data array as
                        ' the credit-memo path.
                        qboFunction.ModifyInvoice(invoiceGuid, tableName, data, iInvoice)
                    ElseIf iCreditMemo IsNot Nothing Then
                        Dim qboFunction As New qboCreditMemoOperations

                        ' This runs only when no invoice object was given.
                        qboFunction.ModifyCreditMemo(invoiceGuid, tableName, data, iCreditMemo)
                    End If
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The batch dates arrive as Object so COM callers can send Variants, and CDate converts
        ''' them below.
        ''' </summary>
        Public Sub SendInvoice(customerId As String, pisBatch As Boolean, pJobBillType As Integer, ByRef data(,) As String,
                           iInvoice As QBFC16.IInvoiceAdd, iCreditMemo As QBFC16.ICreditMemoAdd,
                           batchStartDate As Object, batchEndDate As Object) Implements IQBFunctions.SendInvoice
            If MyQboModule.IsQBOnline = True Then
                Try
                    ' These dates are converted every time, before the invoice or credit memo
                    ' check. A DBNull makes CDate throw, and Nothing becomes the default Date.
                    Dim bStartDate As Date = CDate(batchStartDate)
                    ' Both conversions happen before the invoice or credit-memo check, so a bad
                    ' end date fails the call even if nothing would be sent.
                    Dim bEndDate As Date = CDate(batchEndDate)

                    ' An invoice wins when both objects are given. With neither, nothing is sent
                    ' and no error is raised.
                    If iInvoice IsNot Nothing Then
                        ' The invoice branch receives the converted batch dates together with the
                        ' batch flag and job bill type.
                        Dim qboFunction As New qboInvoiceOperations

                        ' data is passed ByRef, so whatever the callee writes into it flows back
                        ' to the caller.
                        qboFunction.SendInvoice(customerId, pisBatch, pJobBillType, data, iInvoice, bStartDate, bEndDate)
                    ElseIf iCreditMemo IsNot Nothing Then
                        Dim qboFunction As New qboCreditMemoOperations

                        ' The credit-memo path receives the same arguments as the invoice path
                        ' except for the document object.
                        qboFunction.SendCreditMemo(customerId, pisBatch, pJobBillType, data, iCreditMemo, bStartDate, bEndDate)
                    End If
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Payment voiding runs only online; the desktop edition ignores the call.
        ''' </summary>
        Public Sub VoidQBPayment(txnId As String) Implements IQBFunctions.VoidQBPayment
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboPaymentOperations

                    ' txnId goes through unchanged to qboPaymentOperations.
                    qboFunction.VoidQBPayment(txnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This works only online, and all five ids are forwarded in the order received.
        ''' </summary>
        Public Sub RefundQBCreditCard(paymentId As String, custListId As String, creditMemoTxnId As String, pmtAcctListId As String, arAcctListId As String) Implements IQBFunctions.RefundQBCreditCard
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboPaymentOperations

                    ' No result is returned; failures surface only as QboError exceptions.
                    qboFunction.RefundQBCreditCard(paymentId, custListId, creditMemoTxnId, pmtAcctListId, arAcctListId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' txnId is ByRef so the id of the refund the callee creates can flow back to the caller.
        ''' </summary>
        Public Sub RefundQBPayment(paymentId As String, iCreditMemo As QBFC16.ICreditMemoAdd, ByRef txnId As String) Implements IQBFunctions.RefundQBPayment
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboCreditMemoOperations

                    ' The QBFC credit memo is passed as is; its translation happens in
                    ' qboCreditMemoOperations.
                    qboFunction.RefundQBPayment(paymentId, iCreditMemo, txnId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' obj is typed Object and passed through uninspected; its shape is up to
        ''' qboCustomerOperations.
        ''' </summary>
        Public Function UpdateAllCustomerInfo(obj As Object, updateServiceAddress As Boolean, updateNotes As Boolean) As String Implements IQBFunctions.UpdateAllCustomerInfo
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboCustomerOperations

                    ' The string the callee returns goes straight back; on the desktop edition the
                    ' result is empty instead.
                    Return qboFunction.UpdateAllCustomerInfo(obj, updateServiceAddress, updateNotes)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' This looks up a single bill online and returns its SyncToken as text.
        ''' </summary>
        Public Function GetBillEditSequence(id As String) As String Implements IQBFunctions.GetBillEditSequence
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboBillOperations
                    ' The bill lookup runs inside the Try, so lookup failures leave through
                    ' QboError.
                    Dim editBill As Bill = qboFunction.GetBill(id)

                    If editBill IsNot Nothing Then
                        ' The online SyncToken stands in for the desktop edit sequence. An unknown
                        ' id falls through to the empty string at the end.
                        Return editBill.SyncToken.ToStringEx
                    End If
                Catch ex As Exception
                    ' A found bill returns from inside the Try, so execution reaches the final
                    ' Return only when no bill is found or the edition is desktop.
                    Throw QboError(ex)
                End Try
            End If

            ' The desktop edition and an unknown id both end here with an empty string.
            Return String.Empty
        End Function

        ''' <summary>
        ''' This is the purchase-order counterpart of GetBillEditSequence.
        ''' </summary>
        Public Function GetPurchaseOrderEditSequence(id As String) As String Implements IQBFunctions.GetPurchaseOrderEditSequence
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboPurchaseOrderOperations
                    ' The lookup method here is GetPurchaseOrderEntity, not GetPurchaseOrder.
                    Dim editPurchaseOrder As PurchaseOrder = qboFunction.GetPurchaseOrderEntity(id)

                    If editPurchaseOrder IsNot Nothing Then
                        ' For example, a SyncToken of 4 is returned as "4".
                        Return editPurchaseOrder.SyncToken.ToStringEx
                    End If
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If

            ' The desktop edition and a purchase order that is not found both end with an empty
            ' string.
            Return String.Empty
        End Function

        ''' <summary>
        ''' The name lookup runs only online; the desktop edition gets an empty string.
        ''' </summary>
        Public Function GetCustomerId(fullName As String) As String Implements IQBFunctions.GetCustomerId
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboCustomerOperations

                    ' Whatever the callee returns, including Nothing, is passed back unchanged.
                    Return qboFunction.GetCustomerId(fullName)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Unlike the bill and purchase-order versions, this one also serves the desktop edition.
        ''' </summary>
        Public Function GetEditSequence(id As String) As String Implements IQBFunctions.GetEditSequence
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboCustomerOperations
                    ' The customer lookup is inside the Try, so its failures are wrapped by
                    ' QboError.
                    Dim editCustomer As Customer = qboFunction.GetCustomer(id)

                    If editCustomer IsNot Nothing Then
                        Return editCustomer.SyncToken.ToStringEx
                    End If
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                ' The desktop edition reads the edit sequence from the customer record. The list
                ' constructor is disposed when the block ends.
                Using qbCust As New QuickBooks.QBListConstructor

                    ' The desktop path has no Try, so its exceptions reach the caller unwrapped.
                    Dim xmlcust As QuickBooks.XmlCustomer = qbCust.Get_Customer(id)
                    If xmlcust IsNot Nothing Then
                        ' Returning inside Using still disposes the list constructor before the
                        ' value reaches the caller.
                        Return xmlcust.EditSequence.ToStringEx
                    End If

                End Using
            End If

            ' A customer that is not found in either edition ends here with an empty string.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Online the callee's string is returned; the desktop edition gets an empty string and
        ''' nothing changes.
        ''' </summary>
        Public Function UpdateIsActive(id As String, isActive As Boolean) As String Implements IQBFunctions.UpdateIsActive
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboCustomerOperations

                    ' Failures in the update are wrapped by QboError.
                    Return qboFunction.UpdateIsActive(id, isActive)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' On the desktop edition nothing happens, and id and fullyQualifiedName keep the values
        ''' passed in.
        ''' </summary>
        Public Sub AddCustomer(displayName As String, ByRef id As String, ByRef fullyQualifiedName As String, Optional ByVal parentId As String = Nothing) Implements IQBFunctions.AddCustomer
            ' The new customer's id and fully qualified name come back only from the online path.
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboCustomerOperations

                    ' parentId defaults to Nothing, which the callee receives unchanged when no
                    ' parent is given.
                    qboFunction.AddCustomer(displayName, id, fullyQualifiedName, parentId)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Tax items are fetched only online; nothing is returned to the caller.
        ''' </summary>
        Public Sub GetTaxItems() Implements IQBFunctions.GetTaxItems
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    ' Any list this call builds leaves only through qboListConstructor's own
                    ' effects.
                    qboFunction.GetTaxItems()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This is one of the online combo-list loaders; the desktop edition gets a no-op.
        ''' </summary>
        Public Sub GetComboListCustType() Implements IQBFunctions.GetComboListCustType
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    qboFunction.GetComboListCustType()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Customer classes load the same way as customer types, online only.
        ''' </summary>
        Public Sub GetComboListCustClass() Implements IQBFunctions.GetComboListCustClass
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    qboFunction.GetComboListCustClass()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Accounts receivable accounts are loaded only online; desktop calls do nothing.
        ''' </summary>
        Public Sub GetComboListARAccount() Implements IQBFunctions.GetComboListARAccount
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    qboFunction.GetComboListARAccount()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        Public Sub GetComboListTypeRef() Implements IQBFunctions.GetComboListTypeRef
            ' Desktop callers get a no-op; only the online edition raises NotImplementedException.
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetComboListTypeRef not implemented for Quickbooks Online.")
        End Sub

        ''' <summary>
        ''' Terms are one of the combo lists that online does implement, unlike the type list above.
        ''' </summary>
        Public Sub GetComboListTermsRef() Implements IQBFunctions.GetComboListTermsRef
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    qboFunction.GetComboListTermsRef()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Like GetComboListTypeRef, the desktop edition sees a no-op and the online edition an
        ''' exception.
        ''' </summary>
        Public Sub GetComboListJobType() Implements IQBFunctions.GetComboListJobType
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetComboListJobType not implemented for Quickbooks Online.")
        End Sub

        ''' <summary>
        ''' Online callers get NotImplementedException directly, not through QboError.
        ''' </summary>
        Public Sub GetComboListSalesRep() Implements IQBFunctions.GetComboListSalesRep
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetComboListSalesRep not implemented for Quickbooks Online.")
        End Sub

        ''' <summary>
        ''' Payment methods load online through qboListConstructor; desktop calls do nothing.
        ''' </summary>
        Public Sub GetComboListPaymentMethod() Implements IQBFunctions.GetComboListPaymentMethod
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    qboFunction.GetComboListPaymentMethod()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' The desktop edition returns without doing anything; online throws.
        ''' </summary>
        Public Sub GetComboListPayrollItem() Implements IQBFunctions.GetComboListPayrollItem
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetComboListPayrollItem not implemented for Quickbooks Online.")
        End Sub

        ''' <summary>
        ''' Same pattern as the other unimplemented combo lists.
        ''' </summary>
        Public Sub GetComboListInventorySite() Implements IQBFunctions.GetComboListInventorySite
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetComboListInventorySite not implemented for Quickbooks Online.")
        End Sub

        ''' <summary>
        ''' The names list loads online only; nothing is returned.
        ''' </summary>
        Public Sub GetNamesList() Implements IQBFunctions.GetNamesList
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    qboFunction.GetNamesList()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Accounting preferences are read only online; desktop calls return without doing
        ''' anything.
        ''' </summary>
        Public Sub GetAccountingPreferences() Implements IQBFunctions.GetAccountingPreferences
            If MyQboModule.IsQBOnline Then
                Try
                    ' The Using disposes the database handle even if getting the data service or
                    ' reading preferences throws, before the Catch wraps the error.
                    Using db = My.MyExtensions.Get_Database()
                        ' The database handle lives only for the GetPreferences call and is
                        ' disposed after it.
                        Dim qbService As Intuit.Ipp.DataService.DataService = MyQboModule.QboDataService("75")

                        ' The handle is opened before the data service is obtained, so a failure
                        ' getting the service still disposes the handle.
                        MyQboModule.GetPreferences(db, qbService)
                    End Using
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' This throws for the online edition and does nothing on the desktop.
        ''' </summary>
        Public Sub GetNonTaxableCodePreferences() Implements IQBFunctions.GetNonTaxableCodePreferences
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetNonTaxableCodePreferences not implemented for Quickbooks Online.")
        End Sub

        ''' <summary>
        ''' Same pattern: online callers get NotImplementedException and desktop callers a no-op.
        ''' </summary>
        Public Sub GetInventoryPreferences() Implements IQBFunctions.GetInventoryPreferences
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetInventoryPreferences not implemented for Quickbooks Online.")
        End Sub

        ''' <summary>
        ''' Price levels are not read online; the desktop call does nothing here.
        ''' </summary>
        Public Sub GetPriceLevelList() Implements IQBFunctions.GetPriceLevelList
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetPriceLevelList not implemented for Quickbooks Online.")
        End Sub

        ''' <summary>
        ''' The desktop edition gets False without any items being loaded.
        ''' </summary>
        Public Function GetQBOItems(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetQBOItems
            ' The connection string is stored before the edition check. It stays set for later
            ' calls even when this one returns False or throws.
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            ' Only the online edition loads items here; the desktop edition uses the separate
            ' per-type methods below.
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor

                    ' pAccessHWnd is passed as received, along with the connection string stored
                    ' above.
                    Return qboFunction.GetQBOItems(pAccessHWnd)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Inventory assemblies load only on the desktop, the reverse of GetQBOItems.
        ''' </summary>
        Public Function GetInventoryAssemblies(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetInventoryAssemblies
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            ' The connection string has already been stored by the time this throws for the online
            ' edition.
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetInventoryAssemblies not implemented for Quickbooks Online.")
            ' Returning inside Using reads the result first, then disposes the list constructor,
            ' so the value is kept even though the object is gone.
            Using qbService As New QuickBooks.QBListConstructor(True)
                ' The string literal names the item type for the desktop call and is passed as
                ' given.
                Return qbService.Get_InventoryAssembly_Types(pAccessHWnd, "InventoryAssembly")
            End Using
        End Function

        ''' <summary>
        ''' Inventory parts follow the same order: store the connection string, reject online, then
        ''' load through the desktop list constructor.
        ''' </summary>
        Public Function GetInventoryParts(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetInventoryParts
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetInventoryParts not implemented for Quickbooks Online.")
            Using qbService As New QuickBooks.QBListConstructor(True)
                ' Only the type literal and the Get_ method differ from the assembly loader.
                Return qbService.Get_InventoryParts_Types(pAccessHWnd, "Inventory")
            End Using
        End Function

        ''' <summary>
        ''' Service items load only on the desktop; online callers get NotImplementedException after
        ''' the connection string is stored.
        ''' </summary>
        Public Function GetServiceItems(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetServiceItems
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetServiceItems not implemented for Quickbooks Online.")
            Using qbService As New QuickBooks.QBListConstructor(True)
                Return qbService.Get_Service_Types(pAccessHWnd, "ServiceType")
            End Using
        End Function

        ''' <summary>
        ''' Non-inventory parts use the same desktop-only pattern.
        ''' </summary>
        Public Function GetNonInventoryParts(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetNonInventoryParts
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetNonInventoryParts not implemented for Quickbooks Online.")
            Using qbService As New QuickBooks.QBListConstructor(True)
                Return qbService.Get_NonInventoryPart_Types(pAccessHWnd, "NonInventory")
            End Using
        End Function

        ''' <summary>
        ''' Payment items follow the same desktop-only pattern.
        ''' </summary>
        Public Function GetPaymentItems(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetPaymentItems
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetPaymentItems not implemented for Quickbooks Online.")
            Using qbService As New QuickBooks.QBListConstructor(True)
                Return qbService.Get_Payment_Types(pAccessHWnd, "PaymentType")
            End Using
        End Function

        ''' <summary>
        ''' Discount items follow the same desktop-only pattern.
        ''' </summary>
        Public Function GetDiscountItems(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetDiscountItems
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetDiscountItems not implemented for Quickbooks Online.")
            Using qbService As New QuickBooks.QBListConstructor(True)
                Return qbService.Get_Discount_Types(pAccessHWnd, "DiscountType")
            End Using
        End Function

        Public Function GetGroupItems(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetGroupItems
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetGroupItems not implemented for Quickbooks Online.")
            ' This sibling builds QBListConstructor with no argument, unlike the others that pass
            ' True.
            Using qbService As New QuickBooks.QBListConstructor
                Return qbService.Get_Group_Types(pAccessHWnd, "GroupType")
            End Using
        End Function

        ''' <summary>
        ''' Other-charge items follow the desktop-only pattern of the loaders above.
        ''' </summary>
        Public Function GetOtherChargeItems(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetOtherChargeItems
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline Then Throw New NotImplementedException("QBFunctions.GetOtherChargeItems not implemented for Quickbooks Online.")
            Using qbService As New QuickBooks.QBListConstructor(True)
                Return qbService.Get_OtherCharge_Types(pAccessHWnd, "OtherCharge")
            End Using
        End Function

        ''' <summary>
        ''' The roles are swapped from the item loaders: vendors load online and the desktop edition
        ''' gets False, though the connection string is still stored.
        ''' </summary>
        Public Function GetNewVendors(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetNewVendors
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor
                    ' The Boolean the callee returns goes straight back to the caller.
                    Return qboFunction.GetNewVendors(pAccessHWnd)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Employees follow the same online-only pattern as GetNewVendors.
        ''' </summary>
        Public Function GetNewEmployees(pOdbcConnectionString As String, pAccessHWnd As Integer) As Boolean Implements IQBFunctions.GetNewEmployees
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New QuickBooks.qboListConstructor
                    Return qboFunction.GetNewEmployees(pAccessHWnd)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Both editions load the full customer list, and the connection string is set first for
        ''' either.
        ''' </summary>
        Public Sub GetAllCustomers(pOdbcConnectionString As String, pAccessHWnd As Integer) Implements IQBFunctions.GetAllCustomers
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboCustomerOperations

                    ' Online the list is built by qboCustomerOperations.GetCustomerList, whose
                    ' failures are wrapped by QboError.
                    qboFunction.GetCustomerList(pAccessHWnd)
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                ' The desktop branch has no Try, so its exceptions reach the caller unwrapped;
                ' Using disposes the list constructor either way.
                Using qbService As New QuickBooks.QBListConstructor(True)
                    qbService.Get_Customer_List(pAccessHWnd)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Both branches build the same three parameters so one UPDATE serves either edition.
        ''' Online the balance is BalanceWithJobs; desktop uses TotalBalance converted to currency.
        ''' </summary>
        Public Sub UpdateCustomer(pCListId As String) Implements IQBFunctions.UpdateCustomer
            ' The list stays empty when the customer is not found, and that emptiness is what
            ' later skips the database update.
            Dim parms As New List(Of KeyValuePair(Of String, Object))
            If MyQboModule.IsQBOnline Then
                Dim qboCust As New qboCustomerOperations
                Dim qboItem As Customer

                Try
                    ' Only this lookup sits in the Try; the property reads below are outside it.
                    qboItem = qboCust.GetCustomer(pCListId)
                Catch ex As Exception
                    ' A lookup failure stops the method before any database work.
                    Throw QboError(ex)
                End Try

                ' A customer that is not found leaves parms empty, so no row is updated and no
                ' error is raised.
                If qboItem IsNot Nothing Then
                    parms.Add(New KeyValuePair(Of String, Object)("@editsequence", qboItem.SyncToken.ToStringEx))
                    ' For example, SyncToken 3 and a balance of 120.50 set CEditSequence to "3"
                    ' and COpenBalance to 120.50 on the row whose CListID equals pCListId.
                    parms.Add(New KeyValuePair(Of String, Object)("@totalbalance", qboItem.BalanceWithJobs))
                    parms.Add(New KeyValuePair(Of String, Object)("@clistid", pCListId))
                End If

            Else
                Using qbService As New QuickBooks.QBListConstructor
                    Dim qbFunction As QuickBooks.XmlCustomer
                    ' The desktop path has no Try, so a failed lookup reaches the caller
                    ' unwrapped.
                    qbFunction = qbService.Get_Customer(pCListId)

                    If qbFunction IsNot Nothing Then
                        parms.Add(New KeyValuePair(Of String, Object)("@editsequence", qbFunction.EditSequence.ToStringEx))
                        ' ToCurrency converts the desktop total before it is stored.
                        parms.Add(New KeyValuePair(Of String, Object)("@totalbalance", qbFunction.TotalBalance.ToCurrency))
                        parms.Add(New KeyValuePair(Of String, Object)("@clistid", pCListId))
                    End If
                End Using
            End If

            ' The update runs only when a customer was found in either edition.
            If parms.Count > 0 Then
                Using db = My.MyExtensions.Get_Database()
                    ' pCListId is matched against CListID for both editions.
                    db.Execute_NonQuery("update tblCustomer set CEditSequence = @editsequence, COpenBalance = @totalbalance where CListID = @clistid;", parms)
                End Using
            End If

        End Sub

        ''' <summary>
        ''' This has no edition check and always uses the desktop list constructor.
        ''' </summary>
        Public Sub GetAllCustomerPriceLevels() Implements IQBFunctions.GetAllCustomerPriceLevels
            ' The collection is declared outside the Using so it stays usable after the
            ' constructor is disposed.
            Dim qbCustomers As QuickBooks.QBCustomerCollection
            Using qbService As New QuickBooks.QBListConstructor
                qbCustomers = qbService.Get_Customer_PriceLevel_List()
            End Using
            ' The collection is used after its list constructor has been disposed, so
            ' Get_Customer_PriceLevels must not depend on it.
            qbCustomers.Get_Customer_PriceLevels()
        End Sub

        ''' <summary>
        ''' This mirrors GetAllCustomerPriceLevels for account numbers, also with no edition check.
        ''' </summary>
        Public Sub GetAllCustomerAccountNumbers() Implements IQBFunctions.GetAllCustomerAccountNumbers
            Dim qbCustomers As QuickBooks.QBCustomerCollection
            Using qbService As New QuickBooks.QBListConstructor
                ' The collection is fetched inside the Using and kept in the outer variable.
                qbCustomers = qbService.Get_Customer_AccountNumber_List()
            End Using
            ' As with price levels, this runs after the list constructor has been disposed.
            qbCustomers.Get_Customer_AccountNumbers()
        End Sub

        Public Sub SyncAllCustomers(Optional pActiveOnly As Boolean = False,
                                    Optional pSyncFromModifiedDate As Boolean = False) Implements IQBFunctions.SyncAllCustomers
            ' The stamp is taken before the sync starts, so records changed while the sync runs
            ' are still newer than the saved date next time. If either sync branch throws, the
            ' method leaves before the stamp is written and the previous date stays.
            Dim lfromModifiedDate As DateTime = Now

            ' Exactly one sync branch runs, chosen by edition.
            If MyQboModule.IsQBOnline = True Then
                Try
                    Dim qboFunction As New qboCustomerOperations

                    ' The online sync ignores pActiveOnly and pSyncFromModifiedDate; they only
                    ' shape the desktop list.
                    qboFunction.SyncAllCustomers()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                Using qbService As New QuickBooks.QBListConstructor
                    ' Here the chained call runs inside the Using, so, unlike the price-level and
                    ' account-number methods, the sync finishes before the list constructor is
                    ' disposed.
                    qbService.Get_Customer_Sync_List(pActiveOnly, pSyncFromModifiedDate).Sync_All_Customers()
                End Using
            End If

            'special handling for job fullnames to prepend their parent's name
            Dim sSQL As New Text.StringBuilder
            ' Pending job rows (RecordType 2) get the full name "Parent:Job". For example, parent
            ' "Smith" and job "Kitchen" give "Smith:Kitchen". This runs after either sync branch,
            ' so it also covers rows the sync just brought in.
            sSQL.AppendLine("UPDATE j")
            ' Only the job row's CFullName changes; the parent row is read, not written.
            sSQL.AppendLine("SET CFullName = c.CFullName + ':' + j.CName")
            sSQL.AppendLine("FROM tblCustomer AS j INNER JOIN")
            ' The inequality leaves out rows whose full name already matches, so a repeated sync
            ' rewrites nothing for them.
            sSQL.AppendLine(vbTab & "tblCustomer AS c ON j.ParentId = c.CustomerId AND j.CFullName <> c.CFullName + ':' + j.CName")
            ' Only rows flagged PendingForQB with value -1 and RecordType 2 are renamed; other
            ' rows keep their full name.
            sSQL.AppendLine("WHERE (j.PendingForQB = -1) AND (j.RecordType = 2)")
            Using db = My.MyExtensions.Get_Database()
                ' This statement runs on its own connection, which is disposed before the stamp is
                ' written.
                db.Execute_NonQuery(sSQL.ToString)
            End Using

            ' A new builder is used so the stamp statement does not include the rename SQL.
            sSQL = New Text.StringBuilder
            ' The statement has no WHERE clause, so every row of tblSetup2 receives the stamp.
            sSQL.AppendLine("UPDATE tblSetup2")
            sSQL.AppendLine("SET LastSyncAllCustomersFromModifiedDate = @frommodifieddate")
            sSQL.AppendLine("FROM tblSetup2")
            Dim parms As New List(Of KeyValuePair(Of String, Object))
            ' The value saved is the time taken at the start of the method, not the time the sync
            ' finished.
            parms.Add(New KeyValuePair(Of String, Object)("@frommodifieddate", lfromModifiedDate))
            Using db = My.MyExtensions.Get_Database()
                ' A separate connection carries the parameterised stamp update.
                db.Execute_NonQuery(sSQL.ToString, parms)
            End Using
        End Sub

        ''' <summary>
        ''' Balances are refreshed through the online or desktop operations, chosen by edition.
        ''' </summary>
        Public Sub UpdateBalances(Optional pActiveOnly As Boolean = False) Implements IQBFunctions.UpdateBalances
            ' pActiveOnly affects only the desktop edition.
            If MyQboModule.IsQBOnline Then
                Try
                    Dim qboFunction As New qboCustomerOperations

                    ' Online balances come from qboCustomerOperations, whose failures are wrapped
                    ' by QboError.
                    qboFunction.UpdateCustomerBalances()
                Catch ex As Exception
                    Throw QboError(ex)
                End Try
            Else
                Using qbService As New QuickBooks.QBListConstructor
                    ' The desktop list is built and updated inside the Using, so both steps finish
                    ' before the list constructor is disposed.
                    qbService.Get_Balance_Update_List(pActiveOnly).Update_Customer_Balances()
                End Using
            End If
        End Sub

    End Class
End Namespace
