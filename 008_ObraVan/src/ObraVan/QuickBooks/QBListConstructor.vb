' Copies QuickBooks list data, meaning item lists and customers, into the application's SQL
' database or returns it as collections, with every request going through the one QBSession held
' in _sess. The item-type methods use the QBFC16 request objects: each builds one query, pages
' through results with a Start/Continue iterator, and hands each page's raw response XML to
' clsCopyXML. The customer methods build qbXML documents by hand through QBXmlRequest and limit
' the returned fields with IncludeRetElement entries. Get_Customer_List pages customers into a
' temporary SQL table and then runs ordered set-based statements that merge them into tblCustomer
' and classify them. Dispose releases _sess, which every method relies on.
Namespace ObraVan.QuickBooks
''' <summary>
''' Holds one QBSession for the whole life of the instance, so successive calls on the same object
''' share that connection to QuickBooks.
''' </summary>
Public Class QBListConstructor
    Implements IDisposable

    ''' <summary>
    ''' Set after the first Dispose call so that later calls do not dispose _sess again.
    ''' </summary>
    Private _disposedValue As Boolean = False ' To detect redundant calls

    ''' <summary>
    ''' Created by whichever constructor runs and used by every query method; it is only released in
    ''' Dispose.
    ''' </summary>
    Private _sess As QBSession

#Region "Constructors"

    ''' <summary>
    ''' Lets QBSession choose its own defaults for opening QuickBooks.
    ''' </summary>
    Public Sub New()
        _sess = New QBSession()
    End Sub

    ''' <summary>
    ''' Passes the flag straight through to QBSession, which decides what it changes about the
    ''' connection.
    ''' </summary>
    Public Sub New(ByVal useDistributedVersion As Boolean)
        _sess = New QBSession(useDistributedVersion)
    End Sub

    ''' <summary>
    ''' Passes the company file name through to QBSession so the session opens that file.
    ''' </summary>
    Public Sub New(ByVal pQbFileName As String)
        _sess = New QBSession(pQbFileName)
    End Sub

#End Region

#Region "Get Item Types"
    ''' <summary>
    ''' Fetches every inventory part with one ItemInventoryQuery, 5000 items per page, and copies
    ''' each page's complete response XML through clsCopyXML under the label partType. The success
    ''' value is overwritten by each CopyXML call, so the Boolean returned is the result of the last
    ''' page copied.
    ''' </summary>
    Public Function Get_InventoryParts_Types(pAccessHWnd As Integer, partType As String) As Boolean
        Dim CopyXML As New clsCopyXML
        Dim success As Boolean = True

        ' The copier receives the application's connection string before any page is handed to it.
        CopyXML.ConnectionString = My.MyExtensions.ConnectionString
        ' The query appended below lives inside this message set, and the same set is re-sent for
        ' every page.
        Dim requestXML As Interop.QBFC16.IMsgSetRequest = _sess.Get_QB_Request_Object

        Dim ItemInventoryQuery As Interop.QBFC16.IItemInventoryQuery = requestXML.AppendItemInventoryQueryRq
        ' "Start" opens a QuickBooks iterator; each later request must switch to "Continue" and
        ' carry the iteratorID so the server resumes after the last page instead of starting over.
        ItemInventoryQuery.iterator.SetAsString("Start")
        ' Caps each page at 5000 items; for example, 12000 items arrive as 5000, 5000 and 2000
        ' over three calls, with iteratorRemainingCount reported as 7000, 2000 and 0.
        ItemInventoryQuery.ORListQueryWithOwnerIDAndClass.ListWithClassFilter.MaxReturned.SetValue(5000)

        ' Do_Requests sends the whole message set, and Get_Response picks out the response whose
        ' iterator fields drive the loop below.
        Dim responseXML As Interop.QBFC16.IMsgSetResponse = _sess.Do_Requests(requestXML)
        Dim response As Interop.QBFC16.IResponse = _sess.Get_Response(responseXML)

        ' The first page is copied before the remaining count is checked, so a list that fits in
        ' one page, or an empty list, still produces exactly one copy call.
        success = CopyXML.CopyXML(responseXML.ToXMLString, partType)

        ' Because requestXML is reused, changing the query's iterator fields in place is what
        ' changes the next request; the loop ends when the server reports nothing left.
        While response.iteratorRemainingCount > 0
            ItemInventoryQuery.iterator.SetAsString("Continue")
            ' The iteratorID from the previous response ties this Continue request to the iterator
            ' the server opened on the first call.
            ItemInventoryQuery.iteratorID.SetValue(response.iteratorID)
            responseXML = _sess.Do_Requests(requestXML)
            response = _sess.Get_Response(responseXML)
            ' response is guaranteed to have same iteratorID

            success = CopyXML.CopyXML(responseXML.ToXMLString, partType)
        End While

        ' Reflects only the last CopyXML call made, whether that was the first page or the final
        ' one.
        Return success
    End Function

    ''' <summary>
    ''' Uses the same paging and copy pattern as the inventory part query, with an
    ''' ItemInventoryAssemblyQuery and a 5000-item page size.
    ''' </summary>
    Public Function Get_InventoryAssembly_Types(pAccessHWnd As Integer, partType As String) As Boolean
        Dim CopyXML As New clsCopyXML
        Dim success As Boolean = True

        CopyXML.ConnectionString = My.MyExtensions.ConnectionString
        Dim requestXML As Interop.QBFC16.IMsgSetRequest = _sess.Get_QB_Request_Object

        Dim ItemInventoryAssemblyQuery As Interop.QBFC16.IItemInventoryAssemblyQuery = requestXML.AppendItemInventoryAssemblyQueryRq
        ItemInventoryAssemblyQuery.iterator.SetAsString("Start")
        ItemInventoryAssemblyQuery.ORListQueryWithOwnerIDAndClass.ListWithClassFilter.MaxReturned.SetValue(5000)

        Dim responseXML As Interop.QBFC16.IMsgSetResponse = _sess.Do_Requests(requestXML)
        Dim response As Interop.QBFC16.IResponse = _sess.Get_Response(responseXML)

        success = CopyXML.CopyXML(responseXML.ToXMLString, partType)

        ' Each pass re-sends the same message set with Continue and the iteratorID, until the
        ' remaining count reaches zero.
        While response.iteratorRemainingCount > 0
            ItemInventoryAssemblyQuery.iterator.SetAsString("Continue")
            ItemInventoryAssemblyQuery.iteratorID.SetValue(response.iteratorID)
            responseXML = _sess.Do_Requests(requestXML)
            response = _sess.Get_Response(responseXML)
            ' response is guaranteed to have same iteratorID

            success = CopyXML.CopyXML(responseXML.ToXMLString, partType)
        End While

        Return success
    End Function

    ''' <summary>
    ''' Uses the same paging and copy pattern for service items, labeling each copied page with
    ''' xmlType.
    ''' </summary>
    Public Function Get_Service_Types(pAccessHWnd As Integer, xmlType As String) As Boolean
        Dim CopyXML As New clsCopyXML
        Dim success As Boolean = True

        CopyXML.ConnectionString = My.MyExtensions.ConnectionString
        Dim requestXML As Interop.QBFC16.IMsgSetRequest = _sess.Get_QB_Request_Object

        Dim ItemServiceQuery As Interop.QBFC16.IItemServiceQuery = requestXML.AppendItemServiceQueryRq
        ItemServiceQuery.iterator.SetAsString("Start")
        ItemServiceQuery.ORListQueryWithOwnerIDAndClass.ListWithClassFilter.MaxReturned.SetValue(5000)

        Dim responseXML As Interop.QBFC16.IMsgSetResponse = _sess.Do_Requests(requestXML)
        Dim response As Interop.QBFC16.IResponse = _sess.Get_Response(responseXML)

        success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)

        ' Each pass re-sends the same message set with Continue and the iteratorID, until the
        ' remaining count reaches zero.
        While response.iteratorRemainingCount > 0
            ItemServiceQuery.iterator.SetAsString("Continue")
            ItemServiceQuery.iteratorID.SetValue(response.iteratorID)
            responseXML = _sess.Do_Requests(requestXML)
            response = _sess.Get_Response(responseXML)
            ' response is guaranteed to have same iteratorID

            success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)
        End While

        Return success
    End Function


    ''' <summary>
    ''' Uses the same paging and copy pattern for non-inventory items, labeling each copied page
    ''' with xmlType.
    ''' </summary>
    Public Function Get_NonInventoryPart_Types(pAccessHWnd As Integer, xmlType As String) As Boolean
        Dim CopyXML As New clsCopyXML
        Dim success As Boolean = True

        CopyXML.ConnectionString = My.MyExtensions.ConnectionString
        Dim requestXML As Interop.QBFC16.IMsgSetRequest = _sess.Get_QB_Request_Object

        Dim ItemNonInventoryQuery As Interop.QBFC16.IItemNonInventoryQuery = requestXML.AppendItemNonInventoryQueryRq
        ItemNonInventoryQuery.iterator.SetAsString("Start")
        ItemNonInventoryQuery.ORListQueryWithOwnerIDAndClass.ListWithClassFilter.MaxReturned.SetValue(5000)

        Dim responseXML As Interop.QBFC16.IMsgSetResponse = _sess.Do_Requests(requestXML)
        Dim response As Interop.QBFC16.IResponse = _sess.Get_Response(responseXML)

        success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)

        ' Each pass re-sends the same message set with Continue and the iteratorID, until the
        ' remaining count reaches zero.
        While response.iteratorRemainingCount > 0
            ItemNonInventoryQuery.iterator.SetAsString("Continue")
            ItemNonInventoryQuery.iteratorID.SetValue(response.iteratorID)
            responseXML = _sess.Do_Requests(requestXML)
            response = _sess.Get_Response(responseXML)
            ' response is guaranteed to have same iteratorID

            success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)
        End While

        Return success
    End Function

    ''' <summary>
    ''' Uses the same paging and copy pattern for payment items, labeling each copied page with
    ''' xmlType.
    ''' </summary>
    Public Function Get_Payment_Types(pAccessHWnd As Integer, xmlType As String) As Boolean
        Dim CopyXML As New clsCopyXML
        Dim success As Boolean = True

        CopyXML.ConnectionString = My.MyExtensions.ConnectionString
        Dim requestXML As Interop.QBFC16.IMsgSetRequest = _sess.Get_QB_Request_Object

        Dim ItemPaymentQuery As Interop.QBFC16.IItemPaymentQuery = requestXML.AppendItemPaymentQueryRq
        ItemPaymentQuery.iterator.SetAsString("Start")
        ItemPaymentQuery.ORListQueryWithOwnerIDAndClass.ListWithClassFilter.MaxReturned.SetValue(5000)

        Dim responseXML As Interop.QBFC16.IMsgSetResponse = _sess.Do_Requests(requestXML)
        Dim response As Interop.QBFC16.IResponse = _sess.Get_Response(responseXML)

        success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)

        While response.iteratorRemainingCount > 0
            ItemPaymentQuery.iterator.SetAsString("Continue")
            ItemPaymentQuery.iteratorID.SetValue(response.iteratorID)
            responseXML = _sess.Do_Requests(requestXML)
            response = _sess.Get_Response(responseXML)
            ' response is guaranteed to have same iteratorID

            success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)
        End While

        Return success
    End Function

    ''' <summary>
    ''' Uses the same paging and copy pattern for discount items, labeling each copied page with
    ''' xmlType.
    ''' </summary>
    Public Function Get_Discount_Types(pAccessHWnd As Integer, xmlType As String) As Boolean
        Dim CopyXML As New clsCopyXML
        Dim success As Boolean = True

        CopyXML.ConnectionString = My.MyExtensions.ConnectionString
        Dim requestXML As Interop.QBFC16.IMsgSetRequest = _sess.Get_QB_Request_Object

        Dim ItemDiscountQuery As Interop.QBFC16.IItemDiscountQuery = requestXML.AppendItemDiscountQueryRq
        ItemDiscountQuery.iterator.SetAsString("Start")
        ItemDiscountQuery.ORListQueryWithOwnerIDAndClass.ListWithClassFilter.MaxReturned.SetValue(5000)

        Dim responseXML As Interop.QBFC16.IMsgSetResponse = _sess.Do_Requests(requestXML)
        Dim response As Interop.QBFC16.IResponse = _sess.Get_Response(responseXML)

        success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)

        While response.iteratorRemainingCount > 0
            ItemDiscountQuery.iterator.SetAsString("Continue")
            ItemDiscountQuery.iteratorID.SetValue(response.iteratorID)
            responseXML = _sess.Do_Requests(requestXML)
            response = _sess.Get_Response(responseXML)
            ' response is guaranteed to have same iteratorID

            success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)
        End While

        Return success
    End Function

    ''' <summary>
    ''' Uses the same paging and copy pattern for group items, labeling each copied page with
    ''' xmlType.
    ''' </summary>
    Public Function Get_Group_Types(pAccessHWnd As Integer, xmlType As String) As Boolean
        Dim CopyXML As New clsCopyXML
        Dim success As Boolean = True

        CopyXML.ConnectionString = My.MyExtensions.ConnectionString
        Dim requestXML As Interop.QBFC16.IMsgSetRequest = _sess.Get_QB_Request_Object

        Dim ItemGroupQuery As Interop.QBFC16.IItemGroupQuery = requestXML.AppendItemGroupQueryRq
        ItemGroupQuery.iterator.SetAsString("Start")
        ' Group queries reach MaxReturned through ORListQuery.ListFilter rather than the
        ' class-filter path the other item queries use, so this line cannot be copied from them
        ' unchanged.
        ItemGroupQuery.ORListQuery.ListFilter.MaxReturned.SetValue(5000)

        Dim responseXML As Interop.QBFC16.IMsgSetResponse = _sess.Do_Requests(requestXML)
        Dim response As Interop.QBFC16.IResponse = _sess.Get_Response(responseXML)

        success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)

        While response.iteratorRemainingCount > 0
            ItemGroupQuery.iterator.SetAsString("Continue")
            ItemGroupQuery.iteratorID.SetValue(response.iteratorID)
            responseXML = _sess.Do_Requests(requestXML)
            response = _sess.Get_Response(responseXML)
            ' response is guaranteed to have same iteratorID

            success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)
        End While

        Return success
    End Function

    ''' <summary>
    ''' Uses the same paging and copy pattern for other-charge items, labeling each copied page with
    ''' xmlType.
    ''' </summary>
    Public Function Get_OtherCharge_Types(pAccessHWnd As Integer, xmlType As String) As Boolean
        Dim CopyXML As New clsCopyXML
        Dim success As Boolean = True

        CopyXML.ConnectionString = My.MyExtensions.ConnectionString
        Dim requestXML As Interop.QBFC16.IMsgSetRequest = _sess.Get_QB_Request_Object

        Dim ItemOtherChargeQuery As Interop.QBFC16.IItemOtherChargeQuery = requestXML.AppendItemOtherChargeQueryRq
        ItemOtherChargeQuery.iterator.SetAsString("Start")
        ItemOtherChargeQuery.ORListQueryWithOwnerIDAndClass.ListWithClassFilter.MaxReturned.SetValue(5000)

        Dim responseXML As Interop.QBFC16.IMsgSetResponse = _sess.Do_Requests(requestXML)
        Dim response As Interop.QBFC16.IResponse = _sess.Get_Response(responseXML)

        success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)

        While response.iteratorRemainingCount > 0
            ItemOtherChargeQuery.iterator.SetAsString("Continue")
            ItemOtherChargeQuery.iteratorID.SetValue(response.iteratorID)
            responseXML = _sess.Do_Requests(requestXML)
            response = _sess.Get_Response(responseXML)
            ' response is guaranteed to have same iteratorID

            success = CopyXML.CopyXML(responseXML.ToXMLString, xmlType)
        End While

        Return success
    End Function

    ''' <summary>
    ''' Turns one page of customer nodes into XmlCustomer objects, drops any ListID already
    ''' collected on an earlier page or earlier in this page, and then saves to the temporary table
    ''' the customers added since this call began. The collection and ID set persist across pages
    ''' for the whole sync.
    ''' </summary>
    Private Sub AppendCustomersToTempDb(ByRef frm As frmQBSync, pAccessHWnd As Integer, ByRef cn As SqlClient.SqlConnection, ByRef tbl As tmpCustomerSync, ByRef lst As Xml.XmlNodeList, ByRef customers As QBCustomerCollection, ByRef clistIds As HashSet(Of String))
        ' The count before this page marks where its new entries begin; the save call receives it
        ' so it can tell earlier pages from this one.
        Dim PreviousCount As Integer = customers.Count
        ' Reserves room for the whole page in one step; any slots left over by skipped duplicates
        ' simply stay unused.
        customers.Capacity = customers.Count + lst.Count

        For Each nde As Xml.XmlNode In lst
            Dim c As New XmlCustomer(nde)
            ' clistIds spans every page of the iterator, so a ListID seen twice is kept only at
            ' its first occurrence. For example, pages returning A, B and then B, C add B only
            ' once.
            If Not (clistIds.Contains(c.ListID.GetValue)) Then
                clistIds.Add(c.ListID.GetValue)
                customers.Add(c)
            End If
        Next

        ' Writes the new rows on the shared open connection into the temporary table that the SQL
        ' steps in Get_Customer_List later read.
        customers.Save_To_Temp_Database(cn, tbl.TableName, pAccessHWnd, PreviousCount)

        ' Drops this method's reference to the node list before forcing a collection, so the
        ' page's XML can be reclaimed before the next page arrives.
        lst = Nothing
        GC.Collect()
    End Sub
    ''' <summary>
    ''' Syncs all QuickBooks customers into tblCustomer. It pages customers into a temporary table,
    ''' reads the setup options, and then runs statements that must keep this order: flag existing
    ''' rows, insert new ones, link parents, reset top-level customers, classify jobs and locations,
    ''' and undelete. The nested Using blocks dispose the form, the temporary table and the
    ''' connection in reverse order, and the Finally block closes the form even when a step throws.
    ''' </summary>
    Public Sub Get_Customer_List(pAccessHWnd As Integer)
        ' The temporary table and every command below share this one open connection.
        Using cn As New SqlClient.SqlConnection(My.MyExtensions.ConnectionString)
            cn.Open()
            Using tmp As New tmpCustomerSync(cn)
                Using frm As New frmQBSync
                    Try
                        frm.StartPosition = FormStartPosition.CenterScreen
                        ' Wraps the host window handle so the progress form can be shown owned by
                        ' that window.
                        Dim window As New ObraVan.Utilities.HWndToIWin32Window(pAccessHWnd)

                        ' Starts at zero so that, if a response carries no iterator attributes, no
                        ' further pages are requested.
                        Dim iteratorRemainingCount As Integer = 0

                        Dim customers As New QBCustomerCollection
                        ' Shared across every page so that duplicate ListIDs are skipped through
                        ' the whole iteration, not only within one page.
                        Dim clistIds As New HashSet(Of String)

                        ''' Get the customers
                        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)
                        ' If the generated request has no CustomerQueryRq element, the fetch is
                        ' skipped entirely, and the SQL steps below still run against whatever the
                        ' temporary table holds.
                        Dim nodesCustomerQuery As Xml.XmlNodeList = _xmlReq.XmlDocument.GetElementsByTagName("CustomerQueryRq")
                        If nodesCustomerQuery.Count >= 1 Then
                            Dim customerQuery As Xml.XmlElement = nodesCustomerQuery(0)
                            ' Opens a qbXML iterator on the first request; the attribute is
                            ' switched to Continue below once the server returns an iteratorID.
                            customerQuery.SetAttribute("iterator", "Start")

                            Dim variableNode As Xml.XmlNode
                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "MaxReturned", "")
                            ' Fetches 500 customers per request; for example, 1234 customers
                            ' arrive as 500, 500 and 234 over three requests.
                            variableNode.InnerText = "500"
                            customerQuery.AppendChild(variableNode)

                            ' Each IncludeRetElement names one field for QuickBooks to return, and
                            ' any field not listed is left out of the response. Following the
                            ' qbXML schema order, these entries come after MaxReturned.
                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "ListID"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "TimeCreated"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "TimeModified"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "EditSequence"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Name"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "FullName"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "IsActive"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "ClassRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "ParentRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Sublevel"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "CompanyName"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Salutation"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "FirstName"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "MiddleName"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "LastName"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "BillAddress"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "ShipAddress"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Phone"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "AltPhone"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Fax"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Email"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Contact"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "AltContact"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "CustomerTypeRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "TermsRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "SalesRepRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Balance"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "TotalBalance"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "SalesTaxCodeRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "ItemSalesTaxRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "ResaleNumber"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "AccountNumber"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "CreditLimit"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "PreferredPaymentMethodRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "JobStatus"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "JobStartDate"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "JobProjectedEndDate"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "JobEndDate"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "JobDesc"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "JobTypeRef"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "Notes"
                            customerQuery.AppendChild(variableNode)

                            variableNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
                            variableNode.InnerText = "PriceLevelRef"
                            customerQuery.AppendChild(variableNode)

                            ' Sends the first request; the returned node's children are the
                            ' customer records and its attributes carry the iterator state read
                            ' below.
                            Dim customerNodes As Xml.XmlNode = _sess.Get_XML_Response(_xmlReq.XmlDocument)

                            ' The first page is stored before the iterator attributes are checked,
                            ' so a single-page result still reaches the temporary table.
                            AppendCustomersToTempDb(frm, pAccessHWnd, cn, tmp, customerNodes.ChildNodes, customers, clistIds)
                            ' When the response lacks the attributes or either iterator attribute,
                            ' only the first page is used.
                            If Not customerNodes.Attributes Is Nothing Then
                                Dim rmn As Xml.XmlNode = customerNodes.Attributes.GetNamedItem("iteratorRemainingCount")
                                Dim id As Xml.XmlNode = customerNodes.Attributes.GetNamedItem("iteratorID")
                                If (Not rmn Is Nothing) AndAlso (Not id Is Nothing) Then
                                    ' Convert.ToInt32 throws if the attribute is not a whole
                                    ' number.
                                    iteratorRemainingCount = Convert.ToInt32(rmn.Value)
                                    If iteratorRemainingCount > 0 Then
                                        ' The same request document is re-sent for each page, so
                                        ' setting these attributes is what makes every later
                                        ' request continue the iterator.
                                        customerQuery.SetAttribute("iterator", "Continue")
                                        customerQuery.SetAttribute("iteratorID", id.Value)
                                    End If

                                    ' Each pass fetches the next page with the continued request
                                    ' and appends it, using the same connection, table, collection
                                    ' and ID set.
                                    While iteratorRemainingCount > 0
                                        customerNodes = _sess.Get_XML_Response(_xmlReq.XmlDocument)
                                        AppendCustomersToTempDb(frm, pAccessHWnd, cn, tmp, customerNodes.ChildNodes, customers, clistIds)

                                        ' Reset before reading, so a page whose response lacks the
                                        ' attribute ends the loop instead of repeating the request
                                        ' with a stale count.
                                        iteratorRemainingCount = 0
                                        rmn = customerNodes.Attributes.GetNamedItem("iteratorRemainingCount")
                                        If Not rmn Is Nothing Then
                                            iteratorRemainingCount = Convert.ToInt32(rmn.Value)
                                        End If
                                    End While
                                End If
                            End If
                        End If

                        Dim cmdText As String

                        ''' Read the organizational options
                        Dim Organization As Integer = 1
                        ' Defaults used when tblSetup has no row: Organization 1, start 480,
                        ' duration 30, and end 510.
                        Dim DSchedStart As Integer = 8 * 60
                        Dim DSchedDuration As Integer = 30
                        ' Kept equal to start plus duration, the same rule applied once the setup
                        ' row is read.
                        Dim DSchedEnd As Integer = 8 * 60 + 30
                        ' Only the first row of tblSetup is read; its three values replace the
                        ' defaults above.
                        cmdText = "select top 1 SQBOrganization, DSchedStart, DSchedDuration from dbo.tblSetup"
                        Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                            cmd.CommandTimeout = 120
                            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader
                                If rdr.Read Then
                                    ' GetInt16 requires these columns to be smallint values; a
                                    ' NULL in any of them makes the reader throw.
                                    Organization = rdr.GetInt16(0)
                                    DSchedStart = rdr.GetInt16(1)
                                    DSchedDuration = rdr.GetInt16(2)
                                    ' For example, a start of 420 and a duration of 45 give an end
                                    ' of 465; these values later become the schedule of new jobs.
                                    DSchedEnd = DSchedStart + DSchedDuration
                                End If
                            End Using
                        End Using

                        ' The progress form appears only after every QuickBooks page has been
                        ' fetched, so the SQL steps are the only ones that report status.
                        frm.Show(window)
                        frm.TopMost = True

                        '''''
                        '  Flag existing records
                        '''''
                        frm.Set_Status("Identifying existing records . . .")

                        ' Marks the temporary rows whose CListID already exists in tblCustomer.
                        ' This must run before the insert, because afterwards every row would
                        ' match. Rows left unmatched keep the AlreadyInDatabase value the table
                        ' gave them, and later steps select those with 0.
                        cmdText = "update [" + tmp.TableName + "] set AlreadyInDatabase = 1 " + _
                                  "from [" + tmp.TableName + "] as tmp inner join tblCustomer as c on tmp.CListID = c.CListID;"
                        Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                            cmd.CommandTimeout = 900
                            cmd.ExecuteNonQuery()
                        End Using

                        '''''
                        '  Insert new records
                        '''''
                        frm.Set_Status("Inserting new records . . .")

                        ' The column lists pair by position with the SELECT list below, so any
                        ' column added to one list must go into the same slot in the other.
                        ' CSEmail is filled from tmp.CEmail, the same value as CEmail.
                        cmdText = "INSERT INTO tblCustomer ( " + _
                                       "CListID, CEditSequence, CName, CFullName, COpenBalance, " + _
                                       "CClass, CCompanyName, CSalutation, CFirstName, CMiddleName, " + _
                                       "CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, " + _
                                       "CBCity, CBState, CBPostalCode, CBCountry, CSAddr1, " + _
                                       "CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, " + _
                                       "CSPostalCode, CSCountry, CSShipToAddressName, CPhone, CAltPhone, " + _
                                       "CFax, CEmail, CSEmail, CContact, CAltContact, " + _
                                       "CIsActive, CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, " + _
                                       "CItemSalesTaxRef, CResaleNumber, CCreditLimit, CJobStatus, CJobStartDate, " + _
                                       "CJobProjEndDate, CJobEndDate, CJobDesc, CJobTypeRef, CNote, SchedRecurDesc, " + _
                                       "CPriceLevel, CAccountNumber ) " + vbCrLf
                        cmdText += "SELECT tmp.CListID, tmp.CEditSequence, tmp.CName, tmp.CFullName, tmp.COpenBalance, " + _
                                       "tmp.CClass, tmp.CCompanyName, tmp.CSalutation, tmp.CFirstName, tmp.CMiddleName, " + _
                                       "tmp.CLastName, tmp.CBAddr1, tmp.CBAddr2, tmp.CBAddr3, tmp.CBAddr4, " + _
                                       "tmp.CBCity, tmp.CBState, tmp.CBPostalCode, tmp.CBCountry, tmp.CSAddr1, " + _
                                       "tmp.CSAddr2, tmp.CSAddr3, tmp.CSAddr4, tmp.CSCity, tmp.CSState, " + _
                                       "tmp.CSPostalCode, tmp.CSCountry, tmp.CSShipToAddressName, tmp.CPhone, tmp.CAltPhone, " + _
                                       "tmp.CFax, tmp.CEmail, tmp.CEmail, tmp.CContact, tmp.CAltContact, " + _
                                       "tmp.CIsActive, tmp.CTypeRef, tmp.CTermsRef, tmp.CSalesRepRef, tmp.CSalesTaxCodeRef, " + _
                                       "tmp.CItemSalesTaxRef, tmp.CResaleNumber, tmp.CCreditLimit, tmp.CJobStatus, tmp.CJobStartDate, " + _
                                       "tmp.CJobProjEndDate, tmp.CJobEndDate, tmp.CJobDesc, tmp.CJobTypeRef, tmp.CNote, tmp.SchedRecurDesc, " + _
                                       "tmp.CPriceLevel, tmp.CAccountNumber " + vbCrLf
                        ' Only rows not flagged as existing are inserted, so customers already in
                        ' tblCustomer are not rewritten here.
                        cmdText += "FROM [" + tmp.TableName + "] AS tmp WHERE tmp.AlreadyInDatabase = 0;"

                        Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                            cmd.CommandTimeout = 900
                            cmd.ExecuteNonQuery()
                        End Using

                        '''''
                        '  Mark corresponding Id
                        '''''
                        frm.Set_Status("Updating relationships . . .")

                        ' Sets each child's ParentId to the CustomerId of the row whose CListID
                        ' equals the child's CParentRefID. It runs after the insert so that new
                        ' parents and new children both have rows. The WHERE clause has an
                        ' explicit IS NULL test because ParentId <> CustomerId is not true when
                        ' ParentId is NULL, so without it newly inserted children would never be
                        ' linked.
                        cmdText = "SET Context_Info 0x11111 " + _
                                  "UPDATE c " + _
                                  "SET ParentId = [p].[CustomerId] " + _
                                  "FROM (tblCustomer AS p INNER JOIN [" + tmp.TableName + "] AS tmp ON p.CListID = tmp.CParentRefID)   " + _
                                      "INNER JOIN tblCustomer AS c ON tmp.CListID = c.CListID " + _
                                  "WHERE (c.ParentId is null) or (c.ParentId <> p.CustomerId);"

                        Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                            ' Given the longest timeout because it joins tblCustomer to itself
                            ' through the temporary table.
                            cmd.CommandTimeout = 3600
                            cmd.ExecuteNonQuery()
                        End Using

                        frm.Set_Status("Identifying customers . . .")
                        ' Customers with no parent reference in this sync become top-level:
                        ' ParentId is cleared and RecordType set to 0. This also detaches
                        ' customers moved to the top level. Only rows that differ are touched.
                        cmdText = "update tblCustomer " + _
                                "set ParentId = NULL, RecordType = 0 " + _
                                "from tblCustomer as c inner join [" + tmp.TableName + "] AS tmp on c.CListID = tmp.CListID " + _
                                "where tmp.CParentRefID is null  " + _
                                  " and (c.RecordType <> 0 or c.ParentId IS NOT NULL);"
                        Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                            cmd.CommandTimeout = 900
                            cmd.ExecuteNonQuery()
                        End Using

                        ''' Identify Jobs
                        If Organization = 1 Then
                            ' With Organization 1, every customer that has a parent becomes a job
                            ' (RecordType 2). Otherwise, a middle row that has both a parent and a
                            ' child first becomes a location (RecordType 1), and only the
                            ' remaining children become jobs. For a chain A > B > C, the first
                            ' mode gives B=2 and C=2, and the other mode gives B=1 and C=2; A
                            ' stays 0 in both.
                            frm.Set_Status("Identifying jobs . . .")

                            ' Only rows still at RecordType 0 that have a parent become jobs, so
                            ' rows already classified keep their type. A schedule is filled only
                            ' when SchedStart + SchedEnd is 0: with both at 0 the rows get the
                            ' setup start and end, while a row with start 0 and end 600 is left as
                            ' is. Both CASE tests read the values from before the update, so
                            ' setting SchedStart does not change the SchedEnd test.
                            cmdText = "UPDATE c " + _
                              "SET RecordType = 2 , " + _
                                      "SchedStart = case when c.SchedStart + c.SchedEnd = 0 then " + DSchedStart.ToString + " else c.SchedStart end , " + _
                                      "SchedEnd = case when c.SchedStart + c.SchedEnd = 0 then " + DSchedEnd.ToString + " else c.SchedEnd end " + _
                                      "FROM tblCustomer AS c INNER JOIN tblCustomer AS p ON c.ParentId = p.CustomerId " + _
                                      "WHERE (c.RecordType = 0);"
                            Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                                cmd.CommandTimeout = 900
                                cmd.ExecuteNonQuery()
                            End Using

                            ' For jobs inserted in this sync only, the QuickBooks note is moved
                            ' into CJobInstructions and CNote is cleared; existing jobs keep their
                            ' text. This must follow the job classification because it filters on
                            ' RecordType 2.
                            cmdText = "UPDATE c SET CJobInstructions = tmp.CNote, CNote = Null " + _
                                  "from tblCustomer as c inner join [" + tmp.TableName + "] AS tmp on c.CListID = tmp.CListID " + _
                                  "WHERE (c.RecordType = 2) and (tmp.AlreadyInDatabase = 0);"

                            Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                                cmd.CommandTimeout = 900
                                cmd.ExecuteNonQuery()
                            End Using
                        Else
                            ' A row becomes a location only if it is still type 0, has a parent,
                            ' and is itself a parent. This runs before the job step so such middle
                            ' rows are no longer type 0 when jobs are picked. A row with several
                            ' children matches several times but receives the same value.
                            frm.Set_Status("Identifying locations . . .")
                            cmdText = "UPDATE cust set RecordType = 1 " + _
                              "FROM (tblCustomer AS cust INNER JOIN tblCustomer AS p ON cust.ParentId = p.CustomerId)   " + _
                                       "INNER JOIN tblCustomer AS child ON cust.CustomerId = child.ParentId " + _
                                   "WHERE (cust.RecordType = 0);"
                            Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                                cmd.CommandTimeout = 900
                                cmd.ExecuteNonQuery()
                            End Using

                            ''' Identify Jobs
                            frm.Set_Status("Identifying jobs . . .")

                            ' Same job classification as in the other branch, but it now sees only
                            ' the children that were not made locations.
                            cmdText = "UPDATE c " + _
                              "SET RecordType = 2 , " + _
                                      "SchedStart = case when c.SchedStart + c.SchedEnd = 0 then " + DSchedStart.ToString + " else c.SchedStart end , " + _
                                      "SchedEnd = case when c.SchedStart + c.SchedEnd = 0 then " + DSchedEnd.ToString + " else c.SchedEnd end " + _
                                      "FROM tblCustomer AS c INNER JOIN tblCustomer AS p ON c.ParentId = p.CustomerId " + _
                                      "WHERE (c.RecordType = 0);"
                            Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                                cmd.CommandTimeout = 900
                                cmd.ExecuteNonQuery()
                            End Using

                            ' Moves the note into CJobInstructions for new jobs only, as in the
                            ' other branch.
                            cmdText = "UPDATE c SET CJobInstructions = tmp.CNote, CNote = Null " + _
                                     "from tblCustomer as c inner join [" + tmp.TableName + "] AS tmp on c.CListID = tmp.CListID " + _
                                     "WHERE (c.RecordType = 2) and (tmp.AlreadyInDatabase = 0);"

                            Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                                cmd.CommandTimeout = 900
                                cmd.ExecuteNonQuery()
                            End Using

                        End If ''' Organization.

                        frm.Set_Status("Undeleting Customers . . .")
                        ' Customers flagged Deleted = -1 that appear in this QuickBooks list are
                        ' restored to Deleted = 0; rows absent from the list are left unchanged.
                        cmdText = "UPDATE tblCustomer set Deleted = 0  " + _
                                  "WHERE Deleted = -1 and CListID in (select CListID from " + tmp.TableName + ");"

                        Using cmd As New SqlClient.SqlCommand(cmdText, cn)
                            cmd.CommandTimeout = 900
                            cmd.ExecuteNonQuery()
                        End Using
                    Finally
                        ' Closes the progress form whether the sync finished or a step threw; any
                        ' exception still propagates to the caller.
                        frm.Close()
                    End Try
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Looks up one customer by ListID with a single request and throws QBNotFoundException unless
    ''' exactly one record comes back, so both zero and several matches fail.
    ''' </summary>
    Public Function Get_Customer(ByVal pCustomerListId As String) As XmlCustomer
        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)

        '' List Id
        Dim varNode As Xml.XmlNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "ListID", "")
        varNode.InnerText = pCustomerListId
        _xmlReq.RequestNode.AppendChild(varNode)

        ' Returns the customer record nodes from the response, which are converted one by one
        ' below.
        Dim nodes As Xml.XmlNodeList = _sess.Get_XML_Response_Detail(_xmlReq.XmlDocument)
        Dim customers As New QBCustomerCollection
        For Each nde As Xml.XmlNode In nodes
            Dim c As New XmlCustomer(nde)
            customers.Add(c)
        Next

        ' Zero matches, or more than one, both raise the same not-found exception; only a single
        ' match is returned.
        If customers.Count <> 1 Then Throw New QBNotFoundException("The Customer entity you were searching for was not found in QuickBooks®.")
        Return customers(0)
    End Function

    ''' <summary>
    ''' Returns every customer from one request with no paging, limited to ID, parent, names and
    ''' price level, so the whole list is held in memory at once.
    ''' </summary>
    Public Function Get_Customer_PriceLevel_List() As QBCustomerCollection
        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)

        '' List Id
        Dim varNode As Xml.XmlNode
        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "ListID"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "ParentRef"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "Name"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "FullName"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "PriceLevelRef"
        _xmlReq.RequestNode.AppendChild(varNode)

        Dim nodes As Xml.XmlNodeList = _sess.Get_XML_Response_Detail(_xmlReq.XmlDocument)
        Dim customers As New QBCustomerCollection
        For Each nde As Xml.XmlNode In nodes
            Dim c As New XmlCustomer(nde)
            customers.Add(c)
        Next

        Return customers
    End Function

    ''' <summary>
    ''' Same single-request pattern as the price-level list, returning the account number in place
    ''' of the price level.
    ''' </summary>
    Public Function Get_Customer_AccountNumber_List() As QBCustomerCollection
        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)

        '' List Id
        Dim varNode As Xml.XmlNode
        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "ListID"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "ParentRef"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "Name"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "FullName"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "AccountNumber"
        _xmlReq.RequestNode.AppendChild(varNode)

        Dim nodes As Xml.XmlNodeList = _sess.Get_XML_Response_Detail(_xmlReq.XmlDocument)
        Dim customers As New QBCustomerCollection
        For Each nde As Xml.XmlNode In nodes
            Dim c As New XmlCustomer(nde)
            customers.Add(c)
        Next

        Return customers
    End Function

    ''' <summary>
    ''' Builds a customer query filtered by active status and, when asked, by the modified date
    ''' stored in tblSetup2, then returns the matching customers with ID, parent, edit sequence,
    ''' names and total balance.
    ''' </summary>
    Public Function Get_Customer_Sync_List(Optional pActiveOnly As Boolean = False, Optional pSyncFromModifiedDate As Boolean = False) As QBCustomerCollection
        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)

        Dim varNode As Xml.XmlNode

        ' A separate connection opened only to read the last sync date; it is closed once the read
        ' finishes.
        Dim cn As New SqlClient.SqlConnection(My.MyExtensions.ConnectionString)
        cn.Open()

        ' Stays Date.MinValue when tblSetup2 has no row or the value is NULL, which switches off
        ' the date filter below.
        Dim LastSyncAllCustomersFromModifiedDate As Date
        Dim cmdText As String = "select LastSyncAllCustomersFromModifiedDate from tblSetup2"
        Using cmd As New SqlClient.SqlCommand(cmdText, cn)
            cmd.CommandTimeout = 120
            Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If rdr.Read Then
                    If Not rdr.IsDBNull(0) Then LastSyncAllCustomersFromModifiedDate = rdr.GetDateTime(0)
                End If
            End Using
        End Using
        cn.Close()
        ' ActiveStatus is appended first, ahead of FromModifiedDate and the IncludeRetElement
        ' entries, to follow the qbXML element order.
        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "ActiveStatus", "")
        If pActiveOnly Then
            varNode.InnerText = "ActiveOnly"
        Else
            varNode.InnerText = "All"
        End If
        _xmlReq.RequestNode.AppendChild(varNode)

        ' The date filter is added only when the caller asks for it and a date was stored;
        ' otherwise all customers matching ActiveStatus are returned.
        If pSyncFromModifiedDate And (LastSyncAllCustomersFromModifiedDate <> Date.MinValue) Then
            varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "FromModifiedDate", "")
            ' Builds the qbXML date-time as the date, a literal T, then the time in 24-hour form,
            ' with no time zone offset.
            varNode.InnerText = LastSyncAllCustomersFromModifiedDate.ToString("yyyy-MM-dd") + "T" + LastSyncAllCustomersFromModifiedDate.ToString("HH:mm:ss")
            _xmlReq.RequestNode.AppendChild(varNode)
        End If

        '' List Id
        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "ListID"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "ParentRef"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "EditSequence"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "Name"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "FullName"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "TotalBalance"
        _xmlReq.RequestNode.AppendChild(varNode)

        With _sess
            Dim nodes As Xml.XmlNodeList = .Get_XML_Response_Detail(_xmlReq.XmlDocument)
            ' Lets the UI process pending messages after the possibly long request returns.
            Application.DoEvents()
            Dim customers As New QBCustomerCollection
            Dim Count As Integer
            For Each nde As Xml.XmlNode In nodes
                Dim c As New XmlCustomer(nde)
                customers.Add(c)
                Count += 1
                ' Pumps messages every 500 records while converting; for example, with 1200
                ' customers it pumps after 500 and after 1000, plus once before and once after the
                ' loop.
                If Count Mod 500 = 0 Then Application.DoEvents()
            Next
            Application.DoEvents()
            Return customers
        End With
    End Function

    ''' <summary>
    ''' Returns every customer, or only active ones, with just ListID, EditSequence and
    ''' TotalBalance, pumping UI messages during conversion the same way as the sync list.
    ''' </summary>
    Public Function Get_Balance_Update_List(Optional pActiveOnly As Boolean = False) As QBCustomerCollection
        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)

        Dim varNode As Xml.XmlNode
        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "ActiveStatus", "")
        If pActiveOnly Then
            varNode.InnerText = "ActiveOnly"
        Else
            varNode.InnerText = "All"
        End If
        _xmlReq.RequestNode.AppendChild(varNode)

        '' List Id
        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "ListID"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "EditSequence"
        _xmlReq.RequestNode.AppendChild(varNode)

        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "TotalBalance"
        _xmlReq.RequestNode.AppendChild(varNode)

        With _sess
            Dim nodes As Xml.XmlNodeList = .Get_XML_Response_Detail(_xmlReq.XmlDocument)
            Application.DoEvents()
            Dim customers As New QBCustomerCollection
            Dim Count As Integer
            For Each nde As Xml.XmlNode In nodes
                Dim c As New XmlCustomer(nde)
                customers.Add(c)
                Count += 1
                ' Pumps messages every 500 converted records so a long list does not freeze the
                ' UI.
                If Count Mod 500 = 0 Then Application.DoEvents()
            Next
            Application.DoEvents()
            Return customers
        End With
    End Function

    ''' <summary>
    ''' Returns customer full names in the order QuickBooks sends them; duplicates are kept.
    ''' </summary>
    Private Function get_List_Of_Names_NotSorted() As List(Of String)
        Dim retList As New List(Of String)

        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)

        Dim varNode As Xml.XmlNode
        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "FullName"
        _xmlReq.RequestNode.AppendChild(varNode)

        With _sess
            Dim nodes As Xml.XmlNodeList = .Get_XML_Response_Detail(_xmlReq.XmlDocument)
            For Each nde As Xml.XmlNode In nodes
                Dim c As New XmlCustomer(nde)
                ' Only FullName was requested, so it is the only field read from each record.
                retList.Add(c.FullName.GetValue)
            Next
        End With
        Return retList

    End Function


    ''' <summary>
    ''' Returns full names keyed by themselves and ordered by SortedList's key comparer. Add throws
    ''' on a repeated key, so a duplicate FullName in the response makes the whole call fail.
    ''' </summary>
    Private Function get_List_Of_Names() As SortedList(Of String, String)
        Dim retList As New SortedList(Of String, String)

        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)

        Dim varNode As Xml.XmlNode
        varNode = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "IncludeRetElement", "")
        varNode.InnerText = "FullName"
        _xmlReq.RequestNode.AppendChild(varNode)

        With _sess
            Dim nodes As Xml.XmlNodeList = .Get_XML_Response_Detail(_xmlReq.XmlDocument)
            For Each nde As Xml.XmlNode In nodes
                Dim c As New XmlCustomer(nde)
                ' Key and value are the same name, so the list works as a sorted set.
                retList.Add(c.FullName.GetValue, c.FullName.GetValue)
            Next
        End With
        Return retList
    End Function

    ''' <summary>
    ''' Returns the raw customer nodes. A name range filter is applied only when both bounds are
    ''' non-empty; if either bound is empty, every customer is returned.
    ''' </summary>
    Private Function get_List_Of_Customers(Optional ByVal pFromName As String = "", Optional ByVal pToName As String = "") As Xml.XmlNodeList

        Dim _xmlReq As New QBXmlRequest(_sess, QBXmlRequest.REQUEST_TYPE.CustomerQueryRq)
        If pFromName <> "" AndAlso pToName <> "" Then
            Dim nameRangeFilter, fromName, toName As Xml.XmlNode
            nameRangeFilter = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "NameRangeFilter", "")
            fromName = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "FromName", "")
            fromName.InnerText = pFromName
            nameRangeFilter.AppendChild(fromName)
            toName = _xmlReq.XmlDocument.CreateNode(Xml.XmlNodeType.Element, "ToName", "")
            toName.InnerText = pToName
            nameRangeFilter.AppendChild(toName)
            ' The range filter holds FromName followed by ToName, and both bounds go into a single
            ' NameRangeFilter element.
            _xmlReq.RequestNode.AppendChild(nameRangeFilter)
        End If
        Return _sess.Get_XML_Response_Detail(_xmlReq.XmlDocument)
    End Function

#End Region

#Region "IDisposable Support"

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the session only the first time; the flag is set afterwards, so repeated calls
        ' do nothing.
        If Not Me._disposedValue Then
            _sess.Dispose()
        End If
        Me._disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector no finalization is needed once the object has been disposed
        ' explicitly.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
End Namespace
