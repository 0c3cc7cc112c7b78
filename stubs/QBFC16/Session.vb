' Stand-in for the QuickBooks Desktop SDK's COM server (QBFC16 QBSessionManager, QBXMLRP2 RequestProcessor2).
' QuickBooks Desktop can't run here: the "company file" is a qbXML document holding CustomerRet and Item*Ret
' elements (any QBXMLMsgsRs layout). BeginSession opens the file it is given, or, when given none, the file
' named by the environment variable QB_COMPANY_FILE. Customer queries and customer modifications (ship-to
' addresses, ship address, name, active flag, edit sequence) and item list queries are answered from it;
' modifications are written back to the file. Other requests come back with status 3250 (not supported).
Imports System.Runtime.InteropServices
Imports System.Xml

Namespace Global.Interop.QBFC16

    ''' <summary>The company file: a qbXML document with the company's list elements.</summary>
    Friend Class CompanyFile

        Public ReadOnly Path As String
        Public ReadOnly Document As XmlDocument

        Public Sub New(ByVal fileName As String)
            If String.IsNullOrWhiteSpace(fileName) Then fileName = Environment.GetEnvironmentVariable("QB_COMPANY_FILE")
            If String.IsNullOrWhiteSpace(fileName) OrElse Not IO.File.Exists(fileName) Then
                Throw New COMException("Could not start QuickBooks: no company file is open.", &H80040408)
            End If
            Path = IO.Path.GetFullPath(fileName)
            Document = New XmlDocument()
            Document.Load(Path)
        End Sub

        Public Function Elements(ByVal retName As String) As List(Of XmlElement)
            Return Document.GetElementsByTagName(retName).OfType(Of XmlElement)().ToList()
        End Function

        Public Function Customer(ByVal listId As String) As XmlElement
            Return Elements("CustomerRet").FirstOrDefault(Function(e) Child(e, "ListID") = listId)
        End Function

        Public Sub Save()
            Document.Save(Path)
        End Sub

        Public Shared Function Child(ByVal e As XmlElement, ByVal name As String) As String
            Dim c As XmlElement = e(name)
            Return If(c Is Nothing, Nothing, c.InnerText)
        End Function

        Public Shared Sub SetChild(ByVal e As XmlElement, ByVal name As String, ByVal value As String)
            Dim c As XmlElement = e(name)
            If c Is Nothing Then
                c = e.OwnerDocument.CreateElement(name)
                e.AppendChild(c)
            End If
            If String.IsNullOrEmpty(value) Then
                c.IsEmpty = True
            Else
                c.InnerText = value
            End If
        End Sub

    End Class

    ''' <summary>One QuickBooks session over a company file.</summary>
    Public Class QBSessionManager

        Private _connected As Boolean
        Private _company As CompanyFile

        ''' <summary>
        ''' Only records that a connection exists: appID and appName are ignored and nothing is
        ''' contacted, unlike QBFC, which connects to a running QuickBooks Desktop.
        ''' </summary>
        Public Sub OpenConnection(ByVal appID As String, ByVal appName As String)
            _connected = True
        End Sub

        Public Sub OpenConnection2(ByVal appID As String, ByVal appName As String, ByVal connType As Integer)
            _connected = True
        End Sub

        ''' <summary>
        ''' openMode is ignored here. An empty file name falls back to the QB_COMPANY_FILE
        ''' environment variable, whereas QuickBooks would use the company file already open in it.
        ''' </summary>
        Public Sub BeginSession(ByVal qbFile As String, ByVal openMode As ENOpenMode)
            If Not _connected Then Throw New COMException("A connection must be opened before a session begins.")
            _company = New CompanyFile(qbFile)
        End Sub

        ''' <summary>
        ''' country and the qbXML version are ignored in this stub. QBFC builds the request for the
        ''' version asked for, but here ToXMLString always writes version 16.0.
        ''' </summary>
        Public Function CreateMsgSetRequest(ByVal country As String, ByVal qbXMLMajorVersion As Short, ByVal qbXMLMinorVersion As Short) As IMsgSetRequest
            Return New MsgSetRequest()
        End Function

        Public Function DoRequests(ByVal request As IMsgSetRequest) As IMsgSetResponse
            If _company Is Nothing Then Throw New COMException("There is no session open.")
            Return New RequestRunner(_company).Run(DirectCast(request, MsgSetRequest))
        End Function

        Public Function GetCurrentCompanyFileName() As String
            Return If(_company Is Nothing, String.Empty, _company.Path)
        End Function

        Public Sub EndSession()
            _company = Nothing
        End Sub

        Public Sub CloseConnection()
            _connected = False
        End Sub

    End Class

    ''' <summary>Runs the requests of a message set against the company file.</summary>
    Friend Class RequestRunner

        Private ReadOnly _company As CompanyFile

        Public Sub New(ByVal company As CompanyFile)
            _company = company
        End Sub

        Public Function Run(ByVal request As MsgSetRequest) As MsgSetResponse
            Dim result As New MsgSetResponse()
            For Each rq In request.Requests
                Dim r As Response
                Try
                    r = RunOne(rq)
                Catch ex As Exception
                    r = New Response(rq.Name.Replace("Rq", "Rs"), 3000, "Error", ex.Message)
                End Try
                result.Add(r)
                If r.StatusCode <> 0 AndAlso r.StatusSeverity = "Error" AndAlso request.Attributes.OnError = ENRqOnError.roeStop Then Exit For
            Next
            Return result
        End Function

        ''' <summary>
        ''' Unlike QuickBooks, a thrown exception is not raised to the caller. Run turns it into a
        ''' status 3000 response for that request.
        ''' </summary>
        Private Function RunOne(ByVal rq As RequestItem) As Response
            Select Case rq.Name
                Case "HostQueryRq"
                    Return New Response("HostQueryRs", New HostRet())
                Case "CustomerQueryRq"
                    Return CustomerQuery(DirectCast(rq.Detail, CustomerQuery))
                Case "CustomerModRq"
                    Return CustomerMod(DirectCast(rq.Detail, CustomerMod))
                Case "ItemServiceQueryRq", "ItemInventoryQueryRq", "ItemInventoryAssemblyQueryRq", "ItemNonInventoryQueryRq",
                     "ItemOtherChargeQueryRq", "ItemPaymentQueryRq", "ItemDiscountQueryRq", "ItemGroupQueryRq"
                    Return ItemQuery(rq)
                Case Else
                    ' Every request type other than host, customer and item queries gets status
                    ' 3250 here. That includes the invoice, payment, bill and purchase order
                    ' requests that MsgSetRequest can append, all of which QuickBooks would carry
                    ' out.
                    Return New Response(rq.Name.Replace("Rq", "Rs"), 3250, "Error", "This feature is not enabled or not available in this version of QuickBooks.")
            End Select
        End Function

        ''' <summary>
        ''' Only the ListID and FullName lists and IncludeRetElement are honoured. ActiveStatus,
        ''' MaxReturned, name and date filters and iterators are ignored, so inactive customers come
        ''' back too, whereas QuickBooks list queries default to ActiveOnly.
        ''' </summary>
        Private Function CustomerQuery(ByVal q As CustomerQuery) As Response
            Dim ids As BSTRList = DirectCast(q.ORCustomerListQuery.ListIDList, BSTRList)
            Dim names As BSTRList = DirectCast(q.ORCustomerListQuery.FullNameList, BSTRList)
            Dim found = _company.Elements("CustomerRet").Where(
                Function(e) (ids.Count = 0 OrElse ids.Items.Contains(CompanyFile.Child(e, "ListID"))) AndAlso
                            (names.Count = 0 OrElse names.Items.Contains(CompanyFile.Child(e, "FullName")))).ToList()
            If found.Count = 0 Then Return New Response("CustomerQueryRs", 1, "Info", "A query request did not find a matching object in QuickBooks")
            Dim include As List(Of String) = DirectCast(q.IncludeRetElementList, BSTRList).Items
            Dim list As New CustomerRetList()
            For Each e In found
                list.Items.Add(New CustomerRet(Filtered(e, include)))
            Next
            Return New Response("CustomerQueryRs", list, found.Select(Function(e) Filtered(e, include)))
        End Function

        Private Shared Function Filtered(ByVal e As XmlElement, ByVal include As List(Of String)) As XmlElement
            Dim copy As XmlElement = DirectCast(e.CloneNode(True), XmlElement)
            If include.Count > 0 Then
                For Each c In copy.ChildNodes.OfType(Of XmlElement)().ToList()
                    If Not include.Contains(c.Name) Then copy.RemoveChild(c)
                Next
            End If
            Return copy
        End Function

        ''' <summary>
        ''' Only Name, IsActive, ShipAddress and ShipToAddressList are applied, and any other field
        ''' set on the request is silently dropped. EditSequence is checked only when it is set,
        ''' while QuickBooks requires it on every modify request.
        ''' </summary>
        Private Function CustomerMod(ByVal m As CustomerMod) As Response
            Dim e As XmlElement = _company.Customer(m.ListID.GetValue())
            If e Is Nothing Then Return New Response("CustomerModRs", 3120, "Error", $"Object ""{m.ListID.GetValue()}"" specified in the request cannot be found.")
            If m.EditSequence.IsSet AndAlso m.EditSequence.GetValue() <> CompanyFile.Child(e, "EditSequence") Then
                Return New Response("CustomerModRs", 3200, "Error", "The provided edit sequence """ & m.EditSequence.GetValue() & """ is out-of-date.")
            End If
            If m.Name.IsSet Then CompanyFile.SetChild(e, "Name", m.Name.GetValue())
            If m.IsActive.IsSet Then CompanyFile.SetChild(e, "IsActive", m.IsActive.GetValue().ToString().ToLower())
            Dim sa As Address = DirectCast(m.ShipAddress, Address)
            If sa.AnySet Then
                Dim target As XmlElement = e("ShipAddress")
                If target Is Nothing Then
                    target = e.OwnerDocument.CreateElement("ShipAddress")
                    e.AppendChild(target)
                End If
                sa.WriteTo(target)
            End If
            Dim stal As ShipToAddressList = DirectCast(m.ShipToAddressList, ShipToAddressList)
            For Each sta As ShipToAddress In stal.Items
                Dim name As String = sta.Name.GetValue()
                Dim target As XmlElement = e.GetElementsByTagName("ShipToAddress").OfType(Of XmlElement)().FirstOrDefault(Function(x) CompanyFile.Child(x, "Name") = name)
                If target Is Nothing Then
                    target = e.OwnerDocument.CreateElement("ShipToAddress")
                    e.AppendChild(target)
                End If
                sta.WriteTo(target)
                If sta.DefaultShipTo.IsSet AndAlso sta.DefaultShipTo.GetValue() Then
                    For Each other In e.GetElementsByTagName("ShipToAddress").OfType(Of XmlElement)()
                        If other IsNot target Then CompanyFile.SetChild(other, "DefaultShipTo", "false")
                    Next
                End If
            Next
            ' As QuickBooks does, a changed ship address with no default ship-to entry left becomes
            ' a new default entry named "Ship To n".
            If sa.AnySet AndAlso Not e.GetElementsByTagName("ShipToAddress").OfType(Of XmlElement)().Any(Function(x) CompanyFile.Child(x, "DefaultShipTo") = "true") Then
                Dim n As Integer = 1
                While e.GetElementsByTagName("ShipToAddress").OfType(Of XmlElement)().Any(Function(x) CompanyFile.Child(x, "Name") = "Ship To " & n)
                    n += 1
                End While
                Dim added As XmlElement = e.OwnerDocument.CreateElement("ShipToAddress")
                e.AppendChild(added)
                CompanyFile.SetChild(added, "Name", "Ship To " & n)
                For Each c As XmlElement In e("ShipAddress").ChildNodes.OfType(Of XmlElement)()
                    CompanyFile.SetChild(added, c.Name, c.InnerText)
                Next
                CompanyFile.SetChild(added, "DefaultShipTo", "true")
            End If
            Dim seq As Long
            Long.TryParse(CompanyFile.Child(e, "EditSequence"), seq)
            CompanyFile.SetChild(e, "EditSequence", (seq + 1).ToString())
            CompanyFile.SetChild(e, "TimeModified", Date.Now.ToString("yyyy-MM-ddTHH:mm:ss"))
            _company.Save()
            Return New Response("CustomerModRs", New CustomerRet(e), {e})
        End Function

        ''' <summary>
        ''' Only MaxReturned and the iterator are honoured. ListID, FullName, ActiveStatus and every
        ''' other filter on an item query are ignored, so each page is drawn from all elements of
        ''' that item type.
        ''' </summary>
        Private Function ItemQuery(ByVal rq As RequestItem) As Response
            Dim retName As String = rq.Name.Replace("QueryRq", "Ret")
            Dim all = _company.Elements(retName)
            Dim q As Object = rq.Detail
            Dim iterator As QBENiteratorValue = DirectCast(q.iterator, QBENiteratorValue)
            Dim filter As IQBMaxReturnedFilter = If(TypeOf q Is ItemGroupQuery, DirectCast(q, ItemGroupQuery).ORListQuery.ListFilter,
                                                     CType(q.ORListQueryWithOwnerIDAndClass, IORListQueryWithOwnerIDAndClass).ListWithClassFilter)
            Dim max As Integer = If(filter.MaxReturned.IsSet, filter.MaxReturned.GetValue(), Integer.MaxValue)
            Dim start As Integer = 0
            Dim iteratorId As String = Nothing
            If iterator.GetAsString() = "Continue" Then
                iteratorId = q.iteratorID.GetValue()
                start = Iterators.Position(iteratorId)
            ElseIf iterator.GetAsString() = "Start" Then
                iteratorId = Guid.NewGuid().ToString("B")
            End If
            Dim page = all.Skip(start).Take(max).ToList()
            Dim remaining As Integer = Math.Max(0, all.Count - start - page.Count)
            If iteratorId IsNot Nothing Then Iterators.Move(iteratorId, start + page.Count)
            ' Detail is Nothing for item queries, unlike QBFC, where it holds the item ret list.
            ' The page can be read only through ToXMLString. Status is 0 even for an empty page,
            ' where QuickBooks answers 1 (no match).
            Dim r As New Response(rq.Name.Replace("Rq", "Rs"), Nothing, page)
            If iteratorId IsNot Nothing Then r.SetIterator(iteratorId, remaining)
            Return r
        End Function

    End Class

    ''' <summary>Where each open list iterator stands.</summary>
    Friend Class Iterators
        Private Shared ReadOnly _positions As New Dictionary(Of String, Integer)
        Public Shared Function Position(ByVal id As String) As Integer
            SyncLock _positions
                Dim p As Integer
                If id Is Nothing OrElse Not _positions.TryGetValue(id, p) Then Throw New InvalidOperationException("Unknown iteratorID " & id)
                Return p
            End SyncLock
        End Function
        Public Shared Sub Move(ByVal id As String, ByVal p As Integer)
            SyncLock _positions
                _positions(id) = p
            End SyncLock
        End Sub
    End Class

    Friend Class RequestItem
        Implements IRequest
        Public ReadOnly Name As String
        Public ReadOnly Detail As IQBBase
        Private ReadOnly _id As Integer
        Public Sub New(ByVal name As String, ByVal detail As IQBBase, ByVal id As Integer)
            Me.Name = name
            Me.Detail = detail
            _id = id
        End Sub
        Public ReadOnly Property RequestID As Integer Implements IRequest.RequestID
            Get
                Return _id
            End Get
        End Property
        Private ReadOnly Property DetailOf As IQBBase Implements IRequest.Detail
            Get
                Return Detail
            End Get
        End Property
    End Class

    Public Class RqMsgSetAttributes
        Implements IRqMsgSetAttributes
        Private _onError As ENRqOnError = ENRqOnError.roeStop
        Public Property OnError As ENRqOnError Implements IRqMsgSetAttributes.OnError
            Get
                Return _onError
            End Get
            Set(value As ENRqOnError)
                _onError = value
            End Set
        End Property
    End Class

    ''' <summary>The requests the front end or the code appends, sent together by DoRequests.</summary>
    Public Class MsgSetRequest
        Implements IMsgSetRequest, IRequestList

        Friend ReadOnly Requests As New List(Of RequestItem)
        Private ReadOnly _attributes As New RqMsgSetAttributes

        Private Function Append(Of T As {IQBBase, New})(ByVal name As String) As T
            Dim d As New T
            Requests.Add(New RequestItem(name, d, Requests.Count))
            Return d
        End Function

        Public ReadOnly Property Attributes As IRqMsgSetAttributes Implements IMsgSetRequest.Attributes
            Get
                Return _attributes
            End Get
        End Property
        Public ReadOnly Property RequestList As IRequestList Implements IMsgSetRequest.RequestList
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements IRequestList.Count
            Get
                Return Requests.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As IRequest Implements IRequestList.GetAt
            Return Requests(index)
        End Function
        Public Function AppendHostQueryRq() As IQBBase Implements IMsgSetRequest.AppendHostQueryRq
            Return Append(Of HostRet)("HostQueryRq")
        End Function
        Public Function AppendCustomerQueryRq() As ICustomerQuery Implements IMsgSetRequest.AppendCustomerQueryRq
            Return Append(Of CustomerQuery)("CustomerQueryRq")
        End Function
        Public Function AppendCustomerModRq() As ICustomerMod Implements IMsgSetRequest.AppendCustomerModRq
            Return Append(Of CustomerMod)("CustomerModRq")
        End Function
        Public Function AppendItemServiceQueryRq() As IItemServiceQuery Implements IMsgSetRequest.AppendItemServiceQueryRq
            Return Append(Of ItemServiceQuery)("ItemServiceQueryRq")
        End Function
        Public Function AppendItemInventoryQueryRq() As IItemInventoryQuery Implements IMsgSetRequest.AppendItemInventoryQueryRq
            Return Append(Of ItemInventoryQuery)("ItemInventoryQueryRq")
        End Function
        Public Function AppendItemInventoryAssemblyQueryRq() As IItemInventoryAssemblyQuery Implements IMsgSetRequest.AppendItemInventoryAssemblyQueryRq
            Return Append(Of ItemInventoryAssemblyQuery)("ItemInventoryAssemblyQueryRq")
        End Function
        Public Function AppendItemNonInventoryQueryRq() As IItemNonInventoryQuery Implements IMsgSetRequest.AppendItemNonInventoryQueryRq
            Return Append(Of ItemNonInventoryQuery)("ItemNonInventoryQueryRq")
        End Function
        Public Function AppendItemOtherChargeQueryRq() As IItemOtherChargeQuery Implements IMsgSetRequest.AppendItemOtherChargeQueryRq
            Return Append(Of ItemOtherChargeQuery)("ItemOtherChargeQueryRq")
        End Function
        Public Function AppendItemPaymentQueryRq() As IItemPaymentQuery Implements IMsgSetRequest.AppendItemPaymentQueryRq
            Return Append(Of ItemPaymentQuery)("ItemPaymentQueryRq")
        End Function
        Public Function AppendItemDiscountQueryRq() As IItemDiscountQuery Implements IMsgSetRequest.AppendItemDiscountQueryRq
            Return Append(Of ItemDiscountQuery)("ItemDiscountQueryRq")
        End Function
        Public Function AppendItemGroupQueryRq() As IItemGroupQuery Implements IMsgSetRequest.AppendItemGroupQueryRq
            Return Append(Of ItemGroupQuery)("ItemGroupQueryRq")
        End Function
        Public Function AppendInvoiceAddRq() As IInvoiceAdd Implements IMsgSetRequest.AppendInvoiceAddRq
            Return Append(Of InvoiceAdd)("InvoiceAddRq")
        End Function
        Public Function AppendInvoiceModRq() As IInvoiceMod Implements IMsgSetRequest.AppendInvoiceModRq
            Return Append(Of InvoiceMod)("InvoiceModRq")
        End Function
        Public Function AppendCreditMemoAddRq() As ICreditMemoAdd Implements IMsgSetRequest.AppendCreditMemoAddRq
            Return Append(Of CreditMemoAdd)("CreditMemoAddRq")
        End Function
        Public Function AppendCreditMemoModRq() As ICreditMemoMod Implements IMsgSetRequest.AppendCreditMemoModRq
            Return Append(Of CreditMemoMod)("CreditMemoModRq")
        End Function
        Public Function AppendReceivePaymentAddRq() As IReceivePaymentAdd Implements IMsgSetRequest.AppendReceivePaymentAddRq
            Return Append(Of ReceivePaymentAdd)("ReceivePaymentAddRq")
        End Function
        Public Function AppendReceivePaymentModRq() As IReceivePaymentMod Implements IMsgSetRequest.AppendReceivePaymentModRq
            Return Append(Of ReceivePaymentMod)("ReceivePaymentModRq")
        End Function
        Public Function AppendSalesReceiptAddRq() As ISalesReceiptAdd Implements IMsgSetRequest.AppendSalesReceiptAddRq
            Return Append(Of SalesReceiptAdd)("SalesReceiptAddRq")
        End Function
        Public Function AppendEstimateAddRq() As IEstimateAdd Implements IMsgSetRequest.AppendEstimateAddRq
            Return Append(Of EstimateAdd)("EstimateAddRq")
        End Function
        Public Function AppendTimeTrackingAddRq() As ITimeTrackingAdd Implements IMsgSetRequest.AppendTimeTrackingAddRq
            Return Append(Of TimeTrackingAdd)("TimeTrackingAddRq")
        End Function
        Public Function AppendPurchaseOrderAddRq() As IPurchaseOrderAdd Implements IMsgSetRequest.AppendPurchaseOrderAddRq
            Return Append(Of PurchaseOrderAdd)("PurchaseOrderAddRq")
        End Function
        Public Function AppendPurchaseOrderModRq() As IPurchaseOrderMod Implements IMsgSetRequest.AppendPurchaseOrderModRq
            Return Append(Of PurchaseOrderMod)("PurchaseOrderModRq")
        End Function
        Public Function AppendBillAddRq() As IBillAdd Implements IMsgSetRequest.AppendBillAddRq
            Return Append(Of BillAdd)("BillAddRq")
        End Function
        Public Function AppendBillModRq() As IBillMod Implements IMsgSetRequest.AppendBillModRq
            Return Append(Of BillMod)("BillModRq")
        End Function
        ''' <summary>
        ''' Writes only an empty element with a requestID for each request, whatever fields were set
        ''' on it. QBFC serializes the full content of every request.
        ''' </summary>
        Public Function ToXMLString() As String Implements IMsgSetRequest.ToXMLString
            Dim sb As New Text.StringBuilder("<?xml version=""1.0"" ?><?qbxml version=""16.0""?><QBXML><QBXMLMsgsRq onError=""")
            sb.Append(If(_attributes.OnError = ENRqOnError.roeContinue, "continueOnError", "stopOnError")).Append(""">")
            For Each r In Requests
                sb.AppendFormat("<{0} requestID=""{1}"" />", r.Name, r.RequestID)
            Next
            Return sb.Append("</QBXMLMsgsRq></QBXML>").ToString()
        End Function
        Public Sub ClearRequests() Implements IMsgSetRequest.ClearRequests
            Requests.Clear()
        End Sub
    End Class

    Public Class Response
        Implements IResponse

        Private ReadOnly _name As String
        Private ReadOnly _status As Integer
        Private ReadOnly _severity As String
        Private ReadOnly _message As String
        Private ReadOnly _detail As IQBBase
        Friend ReadOnly RetElements As New List(Of XmlElement)
        Private _iteratorID As String
        Private _remaining As Integer

        Friend Sub New(ByVal name As String, ByVal status As Integer, ByVal severity As String, ByVal message As String)
            _name = name
            _status = status
            _severity = severity
            _message = message
        End Sub

        Friend Sub New(ByVal name As String, ByVal detail As IQBBase, Optional ByVal rets As IEnumerable(Of XmlElement) = Nothing)
            Me.New(name, 0, "Info", "Status OK")
            _detail = detail
            If rets IsNot Nothing Then RetElements.AddRange(rets)
        End Sub

        Friend Sub SetIterator(ByVal id As String, ByVal remaining As Integer)
            _iteratorID = id
            _remaining = remaining
        End Sub

        Friend ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property
        ''' <summary>
        ''' Always "0" in this stub. QBFC returns the requestID of the request this response
        ''' answers, which is what lets a caller pair responses with requests.
        ''' </summary>
        Public ReadOnly Property RequestID As String Implements IResponse.RequestID
            Get
                Return "0"
            End Get
        End Property
        Public ReadOnly Property StatusCode As Integer Implements IResponse.StatusCode
            Get
                Return _status
            End Get
        End Property
        Public ReadOnly Property StatusSeverity As String Implements IResponse.StatusSeverity
            Get
                Return _severity
            End Get
        End Property
        Public ReadOnly Property StatusMessage As String Implements IResponse.StatusMessage
            Get
                Return _message
            End Get
        End Property
        Public ReadOnly Property iteratorRemainingCount As Integer Implements IResponse.iteratorRemainingCount
            Get
                Return _remaining
            End Get
        End Property
        Public ReadOnly Property iteratorID As String Implements IResponse.iteratorID
            Get
                Return _iteratorID
            End Get
        End Property
        Public ReadOnly Property Detail As IQBBase Implements IResponse.Detail
            Get
                Return _detail
            End Get
        End Property
    End Class

    Public Class MsgSetResponse
        Implements IMsgSetResponse, IResponseList

        Private ReadOnly _responses As New List(Of Response)

        Friend Sub Add(ByVal r As Response)
            _responses.Add(r)
        End Sub
        Public ReadOnly Property ResponseList As IResponseList Implements IMsgSetResponse.ResponseList
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements IResponseList.Count
            Get
                Return _responses.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As IResponse Implements IResponseList.GetAt
            Return _responses(index)
        End Function
        Public Function ToXMLString() As String Implements IMsgSetResponse.ToXMLString
            Dim doc As New XmlDocument()
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", Nothing, Nothing))
            Dim root As XmlElement = doc.CreateElement("QBXML")
            doc.AppendChild(root)
            Dim msgs As XmlElement = doc.CreateElement("QBXMLMsgsRs")
            root.AppendChild(msgs)
            For Each r In _responses
                Dim rs As XmlElement = doc.CreateElement(r.Name)
                rs.SetAttribute("statusCode", r.StatusCode.ToString())
                rs.SetAttribute("statusSeverity", r.StatusSeverity)
                rs.SetAttribute("statusMessage", r.StatusMessage)
                If r.iteratorID IsNot Nothing Then
                    rs.SetAttribute("iteratorRemainingCount", r.iteratorRemainingCount.ToString())
                    rs.SetAttribute("iteratorID", r.iteratorID)
                End If
                For Each e In r.RetElements
                    rs.AppendChild(doc.ImportNode(e, True))
                Next
                msgs.AppendChild(rs)
            Next
            Return doc.OuterXml
        End Function
    End Class

    ''' <summary>
    ''' Every value here is fixed: the product name, major version 34, minor version 0, country US
    ''' and the version list. Real QuickBooks reports the values of the running program.
    ''' </summary>
    Public Class HostRet
        Implements IHostRet
        Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
            Get
                Return New ObjectTypeValue("HostRet")
            End Get
        End Property
        Public ReadOnly Property ProductName As IQBStringType Implements IHostRet.ProductName
            Get
                Return New QBStringValue("QuickBooks Desktop stand-in")
            End Get
        End Property
        Public ReadOnly Property MajorVersion As IQBStringType Implements IHostRet.MajorVersion
            Get
                Return New QBStringValue("34")
            End Get
        End Property
        Public ReadOnly Property MinorVersion As IQBStringType Implements IHostRet.MinorVersion
            Get
                Return New QBStringValue("0")
            End Get
        End Property
        Public ReadOnly Property Country As IQBStringType Implements IHostRet.Country
            Get
                Return New QBStringValue("US")
            End Get
        End Property
        Public ReadOnly Property SupportedQBXMLVersionList As IBSTRList Implements IHostRet.SupportedQBXMLVersionList
            Get
                Dim l As New BSTRList
                For Each v In RequestProcessorVersions.Supported
                    l.Add(v)
                Next
                Return l
            End Get
        End Property
    End Class

    Friend Class RequestProcessorVersions
        Public Shared ReadOnly Supported As String() = {"13.0", "14.0", "15.0", "16.0"}
    End Class

    Public Class ObjectTypeValue
        Implements IObjectType
        Private ReadOnly _name As String
        Public Sub New(ByVal name As String)
            _name = name
        End Sub
        Public Function GetAsString() As String Implements IObjectType.GetAsString
            Return _name
        End Function
    End Class

    Public Class BaseRef
        Implements IQBBaseRef
        Private ReadOnly _listID As New QBIDValue
        Private ReadOnly _fullName As New QBStringValue
        Public ReadOnly Property [Type] As IObjectType Implements IQBBaseRef.Type, IQBBase.Type
            Get
                Return New ObjectTypeValue("QBBaseRef")
            End Get
        End Property
        Public ReadOnly Property ListID As IQBIDType Implements IQBBaseRef.ListID
            Get
                Return _listID
            End Get
        End Property
        Public ReadOnly Property FullName As IQBStringType Implements IQBBaseRef.FullName
            Get
                Return _fullName
            End Get
        End Property
    End Class

    Public Class QBENiteratorValue
        Implements IQBENiteratorType
        Private _value As String
        Private _isSet As Boolean
        Private _isEmpty As Boolean
        Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBENiteratorType.IsSet
            Return _isSet
        End Function
        Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBENiteratorType.IsEmpty
            Return _isEmpty
        End Function
        Public Sub Unset() Implements IBasicPropertyType.Unset, IQBENiteratorType.Unset
            _value = Nothing
            _isSet = False
            _isEmpty = False
        End Sub
        Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBENiteratorType.SetEmpty
            _value = Nothing
            _isSet = True
            _isEmpty = True
        End Sub
        Public Sub SetAsString(ByVal val As String) Implements IQBENiteratorType.SetAsString
            _value = val
            _isSet = True
            _isEmpty = False
        End Sub
        Public Sub SetValue(ByVal val As Integer) Implements IQBENiteratorType.SetValue
            SetAsString(val.ToString())
        End Sub
        Public Function GetValue() As Integer Implements IQBENiteratorType.GetValue
            Return CInt(_value)
        End Function
        Public Function GetAsString() As String
            Return _value
        End Function
    End Class

    Public Class QBDurationValue
        Implements IQBDurationType
        Private _value As TimeSpan
        Private _isSet As Boolean
        Private _isEmpty As Boolean
        Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBDurationType.IsSet
            Return _isSet
        End Function
        Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBDurationType.IsEmpty
            Return _isEmpty
        End Function
        Public Sub Unset() Implements IBasicPropertyType.Unset, IQBDurationType.Unset
            _value = TimeSpan.Zero
            _isSet = False
            _isEmpty = False
        End Sub
        Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBDurationType.SetEmpty
            _value = TimeSpan.Zero
            _isSet = True
            _isEmpty = True
        End Sub
        Public Sub SetValue(ByVal hours As Short, ByVal minutes As Short, ByVal seconds As Short, ByVal isNegative As Boolean) Implements IQBDurationType.SetValue
            _value = New TimeSpan(hours, minutes, seconds)
            If isNegative Then _value = _value.Negate()
            _isSet = True
            _isEmpty = False
        End Sub
        Public Sub GetValue(ByRef hours As Short, ByRef minutes As Short, ByRef seconds As Short, ByRef isNegative As Boolean) Implements IQBDurationType.GetValue
            Dim v As TimeSpan = _value.Duration()
            hours = CShort(Math.Floor(v.TotalHours))
            minutes = CShort(v.Minutes)
            seconds = CShort(v.Seconds)
            isNegative = _value < TimeSpan.Zero
        End Sub
    End Class

    Public Class BSTRList
        Implements IBSTRList
        Friend ReadOnly Items As New List(Of String)
        Public ReadOnly Property Count As Integer Implements IBSTRList.Count
            Get
                Return Items.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As String Implements IBSTRList.GetAt
            Return Items(index)
        End Function
        Public Sub Add(ByVal val As String) Implements IBSTRList.Add
            Items.Add(val)
        End Sub
    End Class

    Public Class ShipToAddressList
        Implements IShipToAddressList
        Friend ReadOnly Items As New List(Of IShipToAddress)
        Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
            Get
                Return New ObjectTypeValue("ShipToAddressList")
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements IShipToAddressList.Count
            Get
                Return Items.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As IShipToAddress Implements IShipToAddressList.GetAt
            Return Items(index)
        End Function
        Public Function Append() As IShipToAddress Implements IShipToAddressList.Append
            Dim a As New ShipToAddress
            Items.Add(a)
            Return a
        End Function
    End Class

    Public Class AppliedToTxnAddList
        Implements IAppliedToTxnAddList
        Private ReadOnly _items As New List(Of AppliedToTxnAdd)
        Public ReadOnly Property Count As Integer Implements IAppliedToTxnAddList.Count
            Get
                Return _items.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As IAppliedToTxnAdd Implements IAppliedToTxnAddList.GetAt
            Return _items(index)
        End Function
        Public Function Append() As IAppliedToTxnAdd Implements IAppliedToTxnAddList.Append
            Dim a As New AppliedToTxnAdd
            _items.Add(a)
            Return a
        End Function
    End Class

    Public Class AppliedToTxnModList
        Implements IAppliedToTxnModList
        Private ReadOnly _items As New List(Of AppliedToTxnMod)
        Public ReadOnly Property Count As Integer Implements IAppliedToTxnModList.Count
            Get
                Return _items.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As IAppliedToTxnMod Implements IAppliedToTxnModList.GetAt
            Return _items(index)
        End Function
        Public Function Append() As IAppliedToTxnMod Implements IAppliedToTxnModList.Append
            Dim a As New AppliedToTxnMod
            _items.Add(a)
            Return a
        End Function
    End Class

    Public Class ORSalesReceiptLineAddList
        Implements IORSalesReceiptLineAddList
        Private ReadOnly _items As New List(Of ORSalesReceiptLineAdd)
        Public ReadOnly Property Count As Integer Implements IORSalesReceiptLineAddList.Count
            Get
                Return _items.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As IORSalesReceiptLineAdd Implements IORSalesReceiptLineAddList.GetAt
            Return _items(index)
        End Function
        Public Function Append() As IORSalesReceiptLineAdd Implements IORSalesReceiptLineAddList.Append
            Dim a As New ORSalesReceiptLineAdd
            _items.Add(a)
            Return a
        End Function
    End Class

    Public Class CustomerRetList
        Implements ICustomerRetList
        Friend ReadOnly Items As New List(Of ICustomerRet)
        Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
            Get
                Return New ObjectTypeValue("CustomerRetList")
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements ICustomerRetList.Count
            Get
                Return Items.Count
            End Get
        End Property
        Public Function GetAt(ByVal index As Integer) As ICustomerRet Implements ICustomerRetList.GetAt
            Return Items(index)
        End Function
    End Class

    ''' <summary>A CustomerRet element of the company file; an element it doesn't hold reads as Nothing.</summary>
    Public Class CustomerRet
        Implements ICustomerRet

        Private ReadOnly _e As XmlElement

        Friend Sub New(ByVal e As XmlElement)
            _e = e
        End Sub

        Private Function Text(ByVal name As String) As String
            Return CompanyFile.Child(_e, name)
        End Function
        Private Function Str(ByVal name As String) As QBStringValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBStringValue(t))
        End Function
        Private Function Id(ByVal name As String) As QBIDValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBIDValue(t))
        End Function
        Private Function Guid(ByVal name As String) As QBGUIDValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBGUIDValue(t))
        End Function
        Private Function Amt(ByVal name As String) As QBAmountValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBAmountValue(Double.Parse(t, Globalization.CultureInfo.InvariantCulture)))
        End Function
        Private Function Int(ByVal name As String) As QBIntValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBIntValue(Integer.Parse(t)))
        End Function
        Private Function Bool(ByVal name As String) As QBBoolValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBBoolValue(Boolean.Parse(t)))
        End Function
        Private Function Dt(ByVal name As String) As QBDateValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBDateValue(Date.Parse(t, Globalization.CultureInfo.InvariantCulture)))
        End Function
        Private Function DtTm(ByVal name As String) As QBDateTimeValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBDateTimeValue(DateTimeOffset.Parse(t, Globalization.CultureInfo.InvariantCulture).DateTime))
        End Function
        Private Function JobStatusVal(ByVal name As String) As QBENJobStatusValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBENJobStatusValue(CType([Enum].Parse(GetType(ENJobStatus), "js" & t.Replace(" ", ""), True), ENJobStatus)))
        End Function
        Private Function DeliveryMethodVal(ByVal name As String) As QBENDeliveryMethodValue
            Dim t As String = Text(name)
            Return If(t Is Nothing, Nothing, New QBENDeliveryMethodValue(CType([Enum].Parse(GetType(ENDeliveryMethod), "dm" & t, True), ENDeliveryMethod)))
        End Function
        Private Function Ref(ByVal name As String) As BaseRef
            Dim e As XmlElement = _e(name)
            If e Is Nothing Then Return Nothing
            Dim r As New BaseRef
            If e("ListID") IsNot Nothing Then r.ListID.SetValue(e("ListID").InnerText)
            If e("FullName") IsNot Nothing Then r.FullName.SetValue(e("FullName").InnerText)
            Return r
        End Function
        Private Function Addr(ByVal name As String) As Address
            Dim e As XmlElement = _e(name)
            Return If(e Is Nothing, Nothing, Address.ReadFrom(e))
        End Function
        Private Function Block(ByVal name As String) As AddressBlock
            Dim e As XmlElement = _e(name)
            If e Is Nothing Then Return Nothing
            Dim b As New AddressBlock
            For Each c As XmlElement In e.ChildNodes.OfType(Of XmlElement)()
                CallByName(b, c.Name, CallType.Get).SetValue(c.InnerText)
            Next
            Return b
        End Function
        Private Function Card(ByVal name As String) As CreditCardInfo
            Dim e As XmlElement = _e(name)
            If e Is Nothing Then Return Nothing
            Dim c As New CreditCardInfo
            For Each x As XmlElement In e.ChildNodes.OfType(Of XmlElement)()
                If x.Name.StartsWith("Expiration") Then
                    CallByName(c, x.Name, CallType.Get).SetValue(Integer.Parse(x.InnerText))
                Else
                    CallByName(c, x.Name, CallType.Get).SetValue(x.InnerText)
                End If
            Next
            Return c
        End Function
        Private Function ShipTos() As ShipToAddressList
            Dim els = _e.GetElementsByTagName("ShipToAddress").OfType(Of XmlElement)().ToList()
            If els.Count = 0 Then Return Nothing
            Dim l As New ShipToAddressList
            For Each e In els
                Dim s As ShipToAddress = DirectCast(l.Append(), ShipToAddress)
                s.ReadFrom(e)
            Next
            Return l
        End Function

        Public ReadOnly Property [Type] As IObjectType Implements IQBBase.Type
            Get
                Return New ObjectTypeValue("CustomerRet")
            End Get
        End Property

        Public ReadOnly Property AccountNumber As IQBStringType Implements ICustomerRet.AccountNumber
            Get
                Return Str("AccountNumber")
            End Get
        End Property

        Public ReadOnly Property AltContact As IQBStringType Implements ICustomerRet.AltContact
            Get
                Return Str("AltContact")
            End Get
        End Property

        Public ReadOnly Property AltPhone As IQBStringType Implements ICustomerRet.AltPhone
            Get
                Return Str("AltPhone")
            End Get
        End Property

        Public ReadOnly Property Balance As IQBAmountType Implements ICustomerRet.Balance
            Get
                Return Amt("Balance")
            End Get
        End Property

        Public ReadOnly Property BillAddress As IAddress Implements ICustomerRet.BillAddress
            Get
                Return Addr("BillAddress")
            End Get
        End Property

        Public ReadOnly Property BillAddressBlock As IAddressBlock Implements ICustomerRet.BillAddressBlock
            Get
                Return Block("BillAddressBlock")
            End Get
        End Property

        Public ReadOnly Property CompanyName As IQBStringType Implements ICustomerRet.CompanyName
            Get
                Return Str("CompanyName")
            End Get
        End Property

        Public ReadOnly Property Contact As IQBStringType Implements ICustomerRet.Contact
            Get
                Return Str("Contact")
            End Get
        End Property

        Public ReadOnly Property CreditCardInfo As ICreditCardInfo Implements ICustomerRet.CreditCardInfo
            Get
                Return Card("CreditCardInfo")
            End Get
        End Property

        Public ReadOnly Property CreditLimit As IQBAmountType Implements ICustomerRet.CreditLimit
            Get
                Return Amt("CreditLimit")
            End Get
        End Property

        Public ReadOnly Property CustomerTypeRef As IQBBaseRef Implements ICustomerRet.CustomerTypeRef
            Get
                Return Ref("CustomerTypeRef")
            End Get
        End Property

        ''' <summary>
        ''' Always Nothing, even when the company file holds data extension elements. QBFC returns
        ''' them whenever the response contains them.
        ''' </summary>
        Public ReadOnly Property DataExtRetList As IDataExtRetList Implements ICustomerRet.DataExtRetList
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DeliveryMethod As IQBENDeliveryMethodType Implements ICustomerRet.DeliveryMethod
            Get
                Return DeliveryMethodVal("DeliveryMethod")
            End Get
        End Property

        Public ReadOnly Property EditSequence As IQBStringType Implements ICustomerRet.EditSequence
            Get
                Return Str("EditSequence")
            End Get
        End Property

        Public ReadOnly Property Email As IQBStringType Implements ICustomerRet.Email
            Get
                Return Str("Email")
            End Get
        End Property

        Public ReadOnly Property Fax As IQBStringType Implements ICustomerRet.Fax
            Get
                Return Str("Fax")
            End Get
        End Property

        Public ReadOnly Property FirstName As IQBStringType Implements ICustomerRet.FirstName
            Get
                Return Str("FirstName")
            End Get
        End Property

        Public ReadOnly Property FullName As IQBStringType Implements ICustomerRet.FullName
            Get
                Return Str("FullName")
            End Get
        End Property

        Public ReadOnly Property IsActive As IQBBoolType Implements ICustomerRet.IsActive
            Get
                Return Bool("IsActive")
            End Get
        End Property

        Public ReadOnly Property IsStatementWithParent As IQBBoolType Implements ICustomerRet.IsStatementWithParent
            Get
                Return Bool("IsStatementWithParent")
            End Get
        End Property

        Public ReadOnly Property ItemSalesTaxRef As IQBBaseRef Implements ICustomerRet.ItemSalesTaxRef
            Get
                Return Ref("ItemSalesTaxRef")
            End Get
        End Property

        Public ReadOnly Property JobDesc As IQBStringType Implements ICustomerRet.JobDesc
            Get
                Return Str("JobDesc")
            End Get
        End Property

        Public ReadOnly Property JobEndDate As IQBDateType Implements ICustomerRet.JobEndDate
            Get
                Return Dt("JobEndDate")
            End Get
        End Property

        Public ReadOnly Property JobProjectedEndDate As IQBDateType Implements ICustomerRet.JobProjectedEndDate
            Get
                Return Dt("JobProjectedEndDate")
            End Get
        End Property

        Public ReadOnly Property JobStartDate As IQBDateType Implements ICustomerRet.JobStartDate
            Get
                Return Dt("JobStartDate")
            End Get
        End Property

        Public ReadOnly Property JobStatus As IQBENJobStatusType Implements ICustomerRet.JobStatus
            Get
                Return JobStatusVal("JobStatus")
            End Get
        End Property

        Public ReadOnly Property JobTypeRef As IQBBaseRef Implements ICustomerRet.JobTypeRef
            Get
                Return Ref("JobTypeRef")
            End Get
        End Property

        Public ReadOnly Property LastName As IQBStringType Implements ICustomerRet.LastName
            Get
                Return Str("LastName")
            End Get
        End Property

        Public ReadOnly Property ListID As IQBIDType Implements ICustomerRet.ListID
            Get
                Return Id("ListID")
            End Get
        End Property

        Public ReadOnly Property MiddleName As IQBStringType Implements ICustomerRet.MiddleName
            Get
                Return Str("MiddleName")
            End Get
        End Property

        Public ReadOnly Property Mobile As IQBStringType Implements ICustomerRet.Mobile
            Get
                Return Str("Mobile")
            End Get
        End Property

        Public ReadOnly Property Name As IQBStringType Implements ICustomerRet.Name
            Get
                Return Str("Name")
            End Get
        End Property

        Public ReadOnly Property Notes As IQBStringType Implements ICustomerRet.Notes
            Get
                Return Str("Notes")
            End Get
        End Property

        Public ReadOnly Property Pager As IQBStringType Implements ICustomerRet.Pager
            Get
                Return Str("Pager")
            End Get
        End Property

        Public ReadOnly Property ParentRef As IQBBaseRef Implements ICustomerRet.ParentRef
            Get
                Return Ref("ParentRef")
            End Get
        End Property

        Public ReadOnly Property Phone As IQBStringType Implements ICustomerRet.Phone
            Get
                Return Str("Phone")
            End Get
        End Property

        Public ReadOnly Property PreferredPaymentMethodRef As IQBBaseRef Implements ICustomerRet.PreferredPaymentMethodRef
            Get
                Return Ref("PreferredPaymentMethodRef")
            End Get
        End Property

        Public ReadOnly Property PriceLevelRef As IQBBaseRef Implements ICustomerRet.PriceLevelRef
            Get
                Return Ref("PriceLevelRef")
            End Get
        End Property

        Public ReadOnly Property PrintAs As IQBStringType Implements ICustomerRet.PrintAs
            Get
                Return Str("PrintAs")
            End Get
        End Property

        Public ReadOnly Property ResaleNumber As IQBStringType Implements ICustomerRet.ResaleNumber
            Get
                Return Str("ResaleNumber")
            End Get
        End Property

        Public ReadOnly Property SalesRepRef As IQBBaseRef Implements ICustomerRet.SalesRepRef
            Get
                Return Ref("SalesRepRef")
            End Get
        End Property

        Public ReadOnly Property SalesTaxCodeRef As IQBBaseRef Implements ICustomerRet.SalesTaxCodeRef
            Get
                Return Ref("SalesTaxCodeRef")
            End Get
        End Property

        ''' <summary>
        ''' Always Nothing here, whatever the company file holds. QBFC returns the value when the
        ''' response includes it.
        ''' </summary>
        Public ReadOnly Property SalesTaxCountry As IQBENSalesTaxCountryType Implements ICustomerRet.SalesTaxCountry
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Salutation As IQBStringType Implements ICustomerRet.Salutation
            Get
                Return Str("Salutation")
            End Get
        End Property

        Public ReadOnly Property ShipToAddressName As IQBStringType Implements ICustomerRet.ShipToAddressName
            Get
                Return Str("ShipToAddressName")
            End Get
        End Property

        Public ReadOnly Property ShipAddress As IAddress Implements ICustomerRet.ShipAddress
            Get
                Return Addr("ShipAddress")
            End Get
        End Property

        Public ReadOnly Property ShipAddressBlock As IAddressBlock Implements ICustomerRet.ShipAddressBlock
            Get
                Return Block("ShipAddressBlock")
            End Get
        End Property

        Public ReadOnly Property Sublevel As IQBIntType Implements ICustomerRet.Sublevel
            Get
                Return Int("Sublevel")
            End Get
        End Property

        Public ReadOnly Property Suffix As IQBStringType Implements ICustomerRet.Suffix
            Get
                Return Str("Suffix")
            End Get
        End Property

        Public ReadOnly Property TermsRef As IQBBaseRef Implements ICustomerRet.TermsRef
            Get
                Return Ref("TermsRef")
            End Get
        End Property

        Public ReadOnly Property TimeCreated As IQBDateTimeType Implements ICustomerRet.TimeCreated
            Get
                Return DtTm("TimeCreated")
            End Get
        End Property

        Public ReadOnly Property TimeModified As IQBDateTimeType Implements ICustomerRet.TimeModified
            Get
                Return DtTm("TimeModified")
            End Get
        End Property

        Public ReadOnly Property TotalBalance As IQBAmountType Implements ICustomerRet.TotalBalance
            Get
                Return Amt("TotalBalance")
            End Get
        End Property

        Public ReadOnly Property CurrencyRef As IQBBaseRef Implements ICustomerRet.CurrencyRef
            Get
                Return Ref("CurrencyRef")
            End Get
        End Property

        Public ReadOnly Property ExternalGUID As IQBGUIDType Implements ICustomerRet.ExternalGUID
            Get
                Return Guid("ExternalGUID")
            End Get
        End Property

        Public ReadOnly Property TaxRegistrationNumber As IQBStringType Implements ICustomerRet.TaxRegistrationNumber
            Get
                Return Str("TaxRegistrationNumber")
            End Get
        End Property

        ''' <summary>
        ''' Always Nothing, even if the company file lists additional contacts. QBFC fills this from
        ''' the response.
        ''' </summary>
        Public ReadOnly Property AdditionalContactRefList As IQBBaseRefList Implements ICustomerRet.AdditionalContactRefList
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property AdditionalNotesRetList As IAdditionalNotesRetList Implements ICustomerRet.AdditionalNotesRetList
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Cc As IQBStringType Implements ICustomerRet.Cc
            Get
                Return Str("Cc")
            End Get
        End Property

        Public ReadOnly Property ClassRef As IQBBaseRef Implements ICustomerRet.ClassRef
            Get
                Return Ref("ClassRef")
            End Get
        End Property

        Public ReadOnly Property ContactsRetList As IContactsRetList Implements ICustomerRet.ContactsRetList
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property JobTitle As IQBStringType Implements ICustomerRet.JobTitle
            Get
                Return Str("JobTitle")
            End Get
        End Property

        ''' <summary>
        ''' Always Nothing here, whatever the company file holds, unlike QBFC.
        ''' </summary>
        Public ReadOnly Property PreferredDeliveryMethod As IQBENPreferredDeliveryMethodType Implements ICustomerRet.PreferredDeliveryMethod
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ShipToAddressList As IShipToAddressList Implements ICustomerRet.ShipToAddressList
            Get
                Return ShipTos()
            End Get
        End Property
    End Class

    Partial Public Class Address
        Friend ReadOnly Property AnySet As Boolean
            Get
                Return {_Addr1, _Addr2, _Addr3, _Addr4, _Addr5, _City, _State, _PostalCode, _Country, _Note}.Any(Function(v) v.IsSet)
            End Get
        End Property
        Friend Shared Function ReadFrom(ByVal e As XmlElement) As Address
            Dim a As New Address
            For Each c As XmlElement In e.ChildNodes.OfType(Of XmlElement)()
                CallByName(a, c.Name, CallType.Get).SetValue(c.InnerText)
            Next
            Return a
        End Function
        Friend Sub WriteTo(ByVal e As XmlElement)
            For Each n In {"Addr1", "Addr2", "Addr3", "Addr4", "Addr5", "City", "State", "PostalCode", "Country", "Note"}
                Dim v As QBStringValue = CallByName(Me, n, CallType.Get)
                If v.IsSet Then CompanyFile.SetChild(e, n, If(v.IsEmpty, String.Empty, v.GetValue()))
            Next
        End Sub
    End Class

    Partial Public Class ShipToAddress
        Friend Sub ReadFrom(ByVal e As XmlElement)
            For Each c As XmlElement In e.ChildNodes.OfType(Of XmlElement)()
                If c.Name = "DefaultShipTo" Then
                    _DefaultShipTo.SetValue(Boolean.Parse(c.InnerText))
                Else
                    CallByName(Me, c.Name, CallType.Get).SetValue(c.InnerText)
                End If
            Next
        End Sub
        Friend Sub WriteTo(ByVal e As XmlElement)
            For Each n In {"Name", "Addr1", "Addr2", "Addr3", "Addr4", "Addr5", "City", "State", "PostalCode", "Country", "Note"}
                Dim v As QBStringValue = CallByName(Me, n, CallType.Get)
                If v.IsSet Then CompanyFile.SetChild(e, n, If(v.IsEmpty, String.Empty, v.GetValue()))
            Next
            If _DefaultShipTo.IsSet Then CompanyFile.SetChild(e, "DefaultShipTo", _DefaultShipTo.GetValue().ToString().ToLower())
        End Sub
    End Class

End Namespace

Namespace Global.Interop.QBXMLRP2

    Public Enum QBFileMode
        qbFileOpenSingleUser = 0
        qbFileOpenMultiUser = 1
        qbFileOpenDoNotCare = 2
    End Enum

    ''' <summary>The qbXML request processor: takes a qbXML request document, answers with a qbXML response.</summary>
    Public Class RequestProcessor2

        Private _connected As Boolean
        Private ReadOnly _sessions As New Dictionary(Of String, Global.Interop.QBFC16.CompanyFile)

        Public Sub OpenConnection(ByVal appID As String, ByVal appName As String)
            _connected = True
        End Sub

        ''' <summary>
        ''' reqFileMode is ignored. An empty qbFileName reads QB_COMPANY_FILE instead of using the
        ''' company file open in QuickBooks, and the ticket is a fresh GUID with no link to any
        ''' QuickBooks process.
        ''' </summary>
        Public Function BeginSession(ByVal qbFileName As String, ByVal reqFileMode As QBFileMode) As String
            If Not _connected Then Throw New COMException("A connection must be opened before a session begins.")
            Dim ticket As String = Guid.NewGuid().ToString("B")
            _sessions(ticket) = New Global.Interop.QBFC16.CompanyFile(qbFileName)
            Return ticket
        End Function

        ''' <summary>The qbXML versions the session supports, oldest first.</summary>
        Default Public ReadOnly Property Item(ByVal ticket As String) As String()
            Get
                If Not _sessions.ContainsKey(ticket) Then Throw New COMException("Invalid ticket.")
                Return Global.Interop.QBFC16.RequestProcessorVersions.Supported
            End Get
        End Property

        Public Function GetCurrentCompanyFileName(ByVal ticket As String) As String
            Return _sessions(ticket).Path
        End Function

        Public Function ProcessRequest(ByVal ticket As String, ByVal inputRequest As String) As String
            Dim company As Global.Interop.QBFC16.CompanyFile = Nothing
            If Not _sessions.TryGetValue(ticket, company) Then Throw New COMException("Invalid ticket.")
            Dim rq As New XmlDocument()
            rq.LoadXml(inputRequest)
            Dim rs As New XmlDocument()
            rs.AppendChild(rs.CreateXmlDeclaration("1.0", Nothing, Nothing))
            Dim root As XmlElement = rs.CreateElement("QBXML")
            rs.AppendChild(root)
            Dim msgs As XmlElement = rs.CreateElement("QBXMLMsgsRs")
            root.AppendChild(msgs)
            For Each q As XmlElement In rq.DocumentElement("QBXMLMsgsRq").ChildNodes.OfType(Of XmlElement)()
                msgs.AppendChild(Answer(company, q, rs))
            Next
            Return rs.OuterXml
        End Function

        Private Shared ReadOnly _iterators As New Dictionary(Of String, Integer)

        ''' <summary>
        ''' Only element names ending in QueryRq are answered; all others get 3250, where QuickBooks
        ''' would run adds and modifies. An unknown query name just looks up a matching Ret element,
        ''' so it gets status 1 rather than an error.
        ''' </summary>
        Private Function Answer(ByVal company As Global.Interop.QBFC16.CompanyFile, ByVal q As XmlElement, ByVal rs As XmlDocument) As XmlElement
            Dim name As String = q.Name.Replace("Rq", "Rs")
            Dim r As XmlElement = rs.CreateElement(name)
            If q.HasAttribute("requestID") Then r.SetAttribute("requestID", q.GetAttribute("requestID"))
            If Not q.Name.EndsWith("QueryRq") Then
                Status(r, 3250, "Error", "This feature is not enabled or not available in this version of QuickBooks.")
                Return r
            End If
            Dim retName As String = q.Name.Replace("QueryRq", "Ret")
            Dim ids = q.GetElementsByTagName("ListID").OfType(Of XmlElement)().Select(Function(x) x.InnerText).ToList()
            Dim names = q.GetElementsByTagName("FullName").OfType(Of XmlElement)().Select(Function(x) x.InnerText).ToList()
            Dim include = q.GetElementsByTagName("IncludeRetElement").OfType(Of XmlElement)().Select(Function(x) x.InnerText).ToList()
            ' With ActiveStatus absent, inactive records are included here, whereas QuickBooks
            ' treats an absent ActiveStatus as ActiveOnly.
            Dim active As String = q("ActiveStatus")?.InnerText
            Dim fromModified As String = q("FromModifiedDate")?.InnerText
            Dim all = company.Elements(retName).Where(
                Function(e) (ids.Count = 0 OrElse ids.Contains(Global.Interop.QBFC16.CompanyFile.Child(e, "ListID"))) AndAlso
                            (names.Count = 0 OrElse names.Contains(Global.Interop.QBFC16.CompanyFile.Child(e, "FullName"))) AndAlso
                            (active Is Nothing OrElse active = "All" OrElse
                             (active = "ActiveOnly") = (Global.Interop.QBFC16.CompanyFile.Child(e, "IsActive") <> "false")) AndAlso
                            (fromModified Is Nothing OrElse
                             String.CompareOrdinal(Global.Interop.QBFC16.CompanyFile.Child(e, "TimeModified"), fromModified) >= 0)).ToList()
            Dim max As Integer = Integer.MaxValue
            If q("MaxReturned") IsNot Nothing Then max = Integer.Parse(q("MaxReturned").InnerText)
            Dim start As Integer = 0
            Dim iteratorId As String = Nothing
            Select Case q.GetAttribute("iterator")
                Case "Start"
                    iteratorId = Guid.NewGuid().ToString("B")
                Case "Continue"
                    iteratorId = q.GetAttribute("iteratorID")
                    SyncLock _iterators
                        If Not _iterators.TryGetValue(iteratorId, start) Then
                            Status(r, 3000, "Error", "The iteratorID is not valid.")
                            Return r
                        End If
                    End SyncLock
            End Select
            Dim page = all.Skip(start).Take(max).ToList()
            If page.Count = 0 Then
                Status(r, 1, "Info", "A query request did not find a matching object in QuickBooks")
            Else
                Status(r, 0, "Info", "Status OK")
            End If
            If iteratorId IsNot Nothing Then
                SyncLock _iterators
                    _iterators(iteratorId) = start + page.Count
                End SyncLock
                r.SetAttribute("iteratorRemainingCount", Math.Max(0, all.Count - start - page.Count).ToString())
                r.SetAttribute("iteratorID", iteratorId)
            End If
            For Each e In page
                Dim copy As XmlElement = DirectCast(rs.ImportNode(e, True), XmlElement)
                If include.Count > 0 Then
                    For Each c In copy.ChildNodes.OfType(Of XmlElement)().ToList()
                        If Not include.Contains(c.Name) Then copy.RemoveChild(c)
                    Next
                End If
                r.AppendChild(copy)
            Next
            Return r
        End Function

        Private Shared Sub Status(ByVal r As XmlElement, ByVal code As Integer, ByVal severity As String, ByVal message As String)
            r.SetAttribute("statusCode", code.ToString())
            r.SetAttribute("statusSeverity", severity)
            r.SetAttribute("statusMessage", message)
        End Sub

        Public Sub EndSession(ByVal ticket As String)
            _sessions.Remove(ticket)
        End Sub

        Public Sub CloseConnection()
            _connected = False
        End Sub

    End Class

End Namespace
