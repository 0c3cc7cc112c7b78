' Stand-in for the service side of Intuit's QuickBooks Online .NET SDK (Intuit.Ipp.Core, DataService, QueryFilter,
' Exception, Security). QuickBooks Online can't be reached here: each realm's company is a JSON file,
' <realmId>.json, in the folder that the environment variable QBO_COMPANY_STORE names. Adds give ids and sync
' tokens, updates check and advance the sync token, sparse updates merge, voids zero the amounts, deletes mark
' the entity deleted, a transaction naming a customer, item, vendor or employee that isn't there is refused, and
' queries (select ... from Entity where ... StartPosition n MaxResults m) are evaluated on the stored entities.
' Access tokens are checked against the ones the sign-in stand-in issued for the realm.
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Newtonsoft.Json
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Namespace Global.Intuit.Ipp.Core

    Public Enum IntuitServicesType
        QBO
    End Enum

    Namespace Configuration
        ''' <summary>
        ''' The stub never reads this value. The real SDK sends it as the minorversion parameter of
        ''' each request, and that parameter changes which fields the service accepts and returns.
        ''' </summary>
        Public Class MinorVersion
            Public Property Qbo As String
        End Class
        Public Enum SerializationFormat
            Xml
            Json
        End Enum
        ''' <summary>
        ''' No call in this stub reads this address, because nothing goes over HTTP and each call
        ''' opens the local company file instead. In the real SDK this is the root URL that every
        ''' data request is sent to.
        ''' </summary>
        Public Class BaseUrl
            Public Property Qbo As String = "https://quickbooks.api.intuit.com/"
        End Class
        ''' <summary>
        ''' Nothing in the stub reads the serialization format: the company file is written as JSON
        ''' whatever is set here. The real SDK serializes requests and parses responses in the
        ''' format chosen for each direction.
        ''' </summary>
        Public Class RequestSettings
            Public Property SerializationFormat As SerializationFormat = SerializationFormat.Json
        End Class
        Public Class MessageSettings
            Public ReadOnly Property Request As New RequestSettings
            Public ReadOnly Property Response As New RequestSettings
        End Class
        ''' <summary>
        ''' Setting these has no effect in this stub, which writes no log. The real SDK, when
        ''' logging is enabled, writes each request and response to files in the given folder.
        ''' </summary>
        Public Class RequestLog
            Public Property EnableRequestResponseLogging As Boolean
            Public Property ServiceRequestLoggingLocation As String
        End Class
        Public Class Logger
            Public ReadOnly Property RequestLog As New RequestLog
        End Class
        Public Class IppConfiguration
            Public ReadOnly Property BaseUrl As New BaseUrl
            Public Property MinorVersion As New MinorVersion
            Public ReadOnly Property Message As New MessageSettings
            Public ReadOnly Property Logger As New Logger
        End Class
    End Namespace

    Public Class ServiceContext
        Public ReadOnly Property RealmId As String
        Public ReadOnly Property ServiceType As IntuitServicesType
        Public ReadOnly Property RequestValidator As Intuit.Ipp.Security.OAuth2RequestValidator
        Public ReadOnly Property IppConfiguration As New Configuration.IppConfiguration

        Public Sub New(ByVal realmId As String, ByVal serviceType As IntuitServicesType, ByVal requestValidator As Intuit.Ipp.Security.OAuth2RequestValidator)
            If String.IsNullOrWhiteSpace(realmId) Then Throw New Intuit.Ipp.Exception.IdsException("Realm id is missing.", "RealmId")
            Me.RealmId = realmId
            Me.ServiceType = serviceType
            Me.RequestValidator = requestValidator
        End Sub

        ''' <summary>The company this context reaches, after its token is checked.</summary>
        Friend Function OpenCompany() As Intuit.Ipp.DataService.CompanyStore
            Dim store As New Intuit.Ipp.DataService.CompanyStore(RealmId)
            store.CheckToken(If(RequestValidator Is Nothing, Nothing, RequestValidator.AccessToken))
            Return store
        End Function
    End Class

End Namespace

Namespace Global.Intuit.Ipp.Data
    Public Enum OperationEnum
        create
        update
        delete
        query
    End Enum
End Namespace

Namespace Global.Intuit.Ipp.Security
    Public Class OAuth2RequestValidator
        Public ReadOnly Property AccessToken As String
        Public Sub New(ByVal accessToken As String)
            Me.AccessToken = accessToken
        End Sub
    End Class
End Namespace

Namespace Global.Intuit.Ipp.Exception

    Public Class IdsError
        Public Property ErrorCode As String
        Public Property Message As String
        Public Property Detail As String
        Public Property Element As String
    End Class

    Public Class IdsException
        Inherits System.Exception
        Public ReadOnly Property InnerExceptions As New List(Of IdsError)
        ''' <summary>The HTTP status of the failed call: 400 for a rejected request, 401 for a refused token.</summary>
        Public Property ErrorCode As Integer = 400
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(ByVal message As String, ByVal element As String, Optional ByVal code As String = "2020", Optional ByVal detail As String = Nothing)
            MyBase.New(message)
            InnerExceptions.Add(New IdsError With {.ErrorCode = code, .Message = message, .Detail = detail, .Element = element})
        End Sub
    End Class

    Public Class ValidationException
        Inherits IdsException
        Public Sub New(ByVal message As String, ByVal code As String, ByVal detail As String)
            MyBase.New(message, Nothing, code, detail)
        End Sub
    End Class

    Public Class ServiceException
        Inherits IdsException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
            ErrorCode = 500
        End Sub
    End Class

End Namespace

Namespace Global.Intuit.Ipp.DataService

    ''' <summary>One company's entities, kept as JSON in QBO_COMPANY_STORE\realmId.json.</summary>
    Friend Class CompanyStore

        Private Shared ReadOnly Gate As New Object
        Friend Shared ReadOnly Settings As New JsonSerializerSettings With {
            .TypeNameHandling = TypeNameHandling.Auto, .NullValueHandling = NullValueHandling.Ignore,
            .FloatParseHandling = FloatParseHandling.Decimal, .DateTimeZoneHandling = DateTimeZoneHandling.Unspecified}

        Private ReadOnly _path As String

        Public Sub New(ByVal realmId As String)
            Dim folder As String = Environment.GetEnvironmentVariable("QBO_COMPANY_STORE")
            If String.IsNullOrWhiteSpace(folder) Then Throw New Intuit.Ipp.Exception.ServiceException("Call Quickbooks API - no company store is configured (QBO_COMPANY_STORE).")
            _path = IO.Path.Combine(folder, realmId & ".json")
            If Not IO.File.Exists(_path) Then Throw New Intuit.Ipp.Exception.IdsException("The realm " & realmId & " is not a company.", "RealmId", "3100")
        End Sub

        Public Sub CheckToken(ByVal accessToken As String)
            Dim doc As JObject = JObject.Parse(IO.File.ReadAllText(_path))
            Dim tokens = TryCast(doc("AccessTokens"), JArray)
            If String.IsNullOrEmpty(accessToken) OrElse tokens Is Nothing OrElse Not tokens.Any(Function(t) t.Value(Of String)() = accessToken) Then
                Throw New Intuit.Ipp.Exception.IdsException("Unauthorized-401", "AccessToken", "3200", "The access token is not valid for this company.") With {.ErrorCode = 401}
            End If
        End Sub

        ''' <summary>Runs f on the company's lists; with write, the lists f touched are saved.</summary>
        Public Function Use(Of TResult)(ByVal f As Func(Of StoreSession, TResult), ByVal write As Boolean) As TResult
            SyncLock Gate
                Dim session As New StoreSession(JObject.Parse(IO.File.ReadAllText(_path)))
                Dim result As TResult = f(session)
                If write Then IO.File.WriteAllText(_path, session.Save().ToString())
                Return result
            End SyncLock
        End Function

        Public Shared Function Copy(Of T)(ByVal e As T) As T
            If e Is Nothing Then Return Nothing
            Return DirectCast(JsonConvert.DeserializeObject(JsonConvert.SerializeObject(e, e.GetType(), Settings), e.GetType(), Settings), T)
        End Function

    End Class

    ''' <summary>The company document while one call works on it.</summary>
    Friend Class StoreSession

        Private ReadOnly _doc As JObject
        Private ReadOnly _lists As New Dictionary(Of Type, List(Of Intuit.Ipp.Data.IntuitEntity))

        Public Sub New(ByVal doc As JObject)
            _doc = doc
        End Sub

        Public Function List(ByVal entityType As Type) As List(Of Intuit.Ipp.Data.IntuitEntity)
            Dim l As List(Of Intuit.Ipp.Data.IntuitEntity) = Nothing
            If _lists.TryGetValue(entityType, l) Then Return l
            Dim entities = TryCast(_doc("Entities"), JObject)
            Dim arr = If(entities Is Nothing, Nothing, entities(entityType.Name))
            Dim listType As Type = GetType(List(Of )).MakeGenericType(entityType)
            Dim typed As IList = If(arr Is Nothing, DirectCast(Activator.CreateInstance(listType), IList),
                                     DirectCast(JsonConvert.DeserializeObject(arr.ToString(), listType, CompanyStore.Settings), IList))
            l = New List(Of Intuit.Ipp.Data.IntuitEntity)(typed.Cast(Of Intuit.Ipp.Data.IntuitEntity)())
            _lists(entityType) = l
            Return l
        End Function

        Public Function Find(ByVal entityType As Type, ByVal id As String) As Intuit.Ipp.Data.IntuitEntity
            If String.IsNullOrEmpty(id) Then Return Nothing
            Return List(entityType).FirstOrDefault(Function(x) x.Id = id AndAlso Not x.Deleted)
        End Function

        Public Function NextId() As String
            Dim n As Integer = If(_doc.Value(Of Integer?)("NextId"), 1)
            _doc("NextId") = n + 1
            Return n.ToString()
        End Function

        Public Function Save() As JObject
            Dim entities = TryCast(_doc("Entities"), JObject)
            If entities Is Nothing Then
                entities = New JObject
                _doc("Entities") = entities
            End If
            For Each kv In _lists
                Dim listType As Type = GetType(List(Of )).MakeGenericType(kv.Key)
                Dim back As IList = DirectCast(Activator.CreateInstance(listType), IList)
                For Each e In kv.Value
                    back.Add(e)
                Next
                entities(kv.Key.Name) = JToken.Parse(JsonConvert.SerializeObject(back, listType, CompanyStore.Settings))
            Next
            Return _doc
        End Function

    End Class

    ''' <summary>Adds, updates, deletes, voids and finds entities of the company the context names.</summary>
    Public Class DataService

        Private ReadOnly _context As Intuit.Ipp.Core.ServiceContext

        Public Sub New(ByVal context As Intuit.Ipp.Core.ServiceContext)
            _context = context
        End Sub

        Public Function Add(Of T As Intuit.Ipp.Data.IntuitEntity)(ByVal entity As T) As T
            Return _context.OpenCompany().Use(
                Function(session)
                    Dim e As T = CompanyStore.Copy(entity)
                    Validate(session, e)
                    e.Id = session.NextId()
                    e.SyncToken = "0"
                    e.MetaData = New Intuit.Ipp.Data.ModificationMetaData With {.CreateTime = Date.Now, .LastUpdatedTime = Date.Now, .LastUpdatedTimeSpecified = True}
                    ' A new list entity is active unless it says otherwise.
                    Dim activeSpecified = e.GetType().GetProperty("ActiveSpecified")
                    If activeSpecified IsNot Nothing AndAlso Not CBool(activeSpecified.GetValue(e)) Then
                        e.GetType().GetProperty("Active").SetValue(e, True)
                        activeSpecified.SetValue(e, True)
                    End If
                    session.List(e.GetType()).Add(e)
                    Compute(session, e)
                    Return CompanyStore.Copy(e)
                End Function, True)
        End Function

        Public Function Update(Of T As Intuit.Ipp.Data.IntuitEntity)(ByVal entity As T) As T
            Return _context.OpenCompany().Use(
                Function(session)
                    Dim list = session.List(entity.GetType())
                    Dim i As Integer = list.FindIndex(Function(x) x.Id = entity.Id AndAlso Not x.Deleted)
                    If i < 0 Then Throw New Intuit.Ipp.Exception.ValidationException("Object Not Found", "610", $"Object Not Found : Something you're trying to use has been made inactive or deleted. ({entity.GetType().Name} {entity.Id})")
                    Dim stored = list(i)
                    If stored.SyncToken <> entity.SyncToken Then
                        Throw New Intuit.Ipp.Exception.ValidationException("Stale Object Error", "5010", $"Stale Object Error : You and {entity.GetType().Name} {entity.Id} were working on this at the same time.")
                    End If
                    Dim e As T = CompanyStore.Copy(entity)
                    If e.sparse Then e = Merge(DirectCast(stored, T), e)
                    Validate(session, e)
                    e.SyncToken = (CInt(stored.SyncToken) + 1).ToString()
                    e.MetaData = New Intuit.Ipp.Data.ModificationMetaData With {.CreateTime = stored.MetaData.CreateTime, .LastUpdatedTime = Date.Now, .LastUpdatedTimeSpecified = True}
                    e.sparse = False
                    list(i) = e
                    Compute(session, e)
                    Return CompanyStore.Copy(e)
                End Function, True)
        End Function

        ''' <summary>
        ''' Here any entity type can be marked deleted, list entities such as customers and items
        ''' included. QuickBooks Online refuses delete for name-list entities; those are made
        ''' inactive with Active set to false instead.
        ''' </summary>
        Public Function Delete(Of T As Intuit.Ipp.Data.IntuitEntity)(ByVal entity As T) As T
            Return Change(entity, Sub(e) e.Deleted = True)
        End Function

        ''' <summary>A voided transaction keeps its lines with zero amounts and a note.</summary>
        Public Function Void(Of T As Intuit.Ipp.Data.IntuitEntity)(ByVal entity As T) As T
            Return Change(entity, AddressOf VoidEntity)
        End Function

        Private Shared Sub VoidEntity(ByVal e As Intuit.Ipp.Data.IntuitEntity)
            Dim tx = TryCast(e, Intuit.Ipp.Data.Transaction)
            If tx Is Nothing Then Throw New Intuit.Ipp.Exception.ValidationException("Operation Void is not supported.", "2010", e.GetType().Name & " can't be voided.")
            If tx.Line IsNot Nothing Then
                For Each l In tx.Line
                    l.Amount = 0
                    Dim d = TryCast(l.AnyIntuitObject, Intuit.Ipp.Data.SalesItemLineDetail)
                    If d IsNot Nothing Then d.Qty = 0
                Next
            End If
            If tx.TxnTaxDetail IsNot Nothing Then tx.TxnTaxDetail.TotalTax = 0
            tx.PrivateNote = "Voided" & If(String.IsNullOrEmpty(tx.PrivateNote), "", " - " & tx.PrivateNote)
            tx.Voided = True
        End Sub

        Private Function Change(Of T As Intuit.Ipp.Data.IntuitEntity)(ByVal entity As T, ByVal what As Action(Of Intuit.Ipp.Data.IntuitEntity)) As T
            Return _context.OpenCompany().Use(
                Function(session)
                    Dim e = session.Find(entity.GetType(), entity.Id)
                    If e Is Nothing Then Throw New Intuit.Ipp.Exception.ValidationException("Object Not Found", "610", $"Object Not Found : {entity.GetType().Name} {entity.Id}")
                    If entity.SyncToken IsNot Nothing AndAlso e.SyncToken <> entity.SyncToken Then
                        Throw New Intuit.Ipp.Exception.ValidationException("Stale Object Error", "5010", $"Stale Object Error : {entity.GetType().Name} {entity.Id}")
                    End If
                    what(e)
                    e.SyncToken = (CInt(e.SyncToken) + 1).ToString()
                    e.MetaData.LastUpdatedTime = Date.Now
                    Compute(session, e)
                    Return DirectCast(CompanyStore.Copy(e), T)
                End Function, True)
        End Function

        ''' <summary>Not found is an error, as the service answers it.</summary>
        Public Function FindById(Of T As Intuit.Ipp.Data.IntuitEntity)(ByVal entity As T) As T
            Return _context.OpenCompany().Use(
                Function(session)
                    Dim e = session.Find(entity.GetType(), entity.Id)
                    If e Is Nothing Then Throw New Intuit.Ipp.Exception.ValidationException("Object Not Found", "610", $"Object Not Found : Something you're trying to use has been made inactive or deleted. ({entity.GetType().Name} {entity.Id})")
                    Return DirectCast(CompanyStore.Copy(e), T)
                End Function, False)
        End Function

        ''' <summary>Page of the entities of entity's type; startPosition counts from 1.</summary>
        Public Function FindAll(Of T As Intuit.Ipp.Data.IntuitEntity)(ByVal entity As T, Optional ByVal startPosition As Integer = 1, Optional ByVal maxResults As Integer = 100) As ReadOnlyCollection(Of T)
            Return _context.OpenCompany().Use(
                Function(session) New ReadOnlyCollection(Of T)(session.List(entity.GetType()).Where(Function(x) Not x.Deleted).Skip(Math.Max(0, startPosition - 1)).Take(maxResults).Select(Function(x) DirectCast(CompanyStore.Copy(x), T)).ToList()), False)
        End Function

        Public Function CreateNewBatch() As Batch
            Return New Batch(Me)
        End Function

        ''' <summary>
        ''' What the service works out: line ids and numbers, group amounts, the tax of the
        ''' transaction's tax code, totals, and the balances that payments leave on invoices.
        ''' </summary>
        Private Shared Sub Compute(ByVal session As StoreSession, ByVal e As Intuit.Ipp.Data.IntuitEntity)
            Dim cust = TryCast(e, Intuit.Ipp.Data.Customer)
            If cust IsNot Nothing Then
                Dim parent = TryCast(session.Find(GetType(Intuit.Ipp.Data.Customer), cust.ParentRef?.Value), Intuit.Ipp.Data.Customer)
                cust.FullyQualifiedName = If(parent Is Nothing, cust.DisplayName, parent.FullyQualifiedName & ":" & cust.DisplayName)
                cust.Level = If(parent Is Nothing, 0, parent.Level + 1)
                cust.LevelSpecified = True
                CustomerBalances(session)
                Return
            End If
            Dim tx = TryCast(e, Intuit.Ipp.Data.Transaction)
            If tx Is Nothing Then Return
            Dim lines = If(tx.Line, New Intuit.Ipp.Data.Line() {})
            Dim n As Integer = 0
            For Each l In lines
                n += 1
                If String.IsNullOrEmpty(l.Id) Then l.Id = n.ToString()
                l.LineNum = n.ToString()
                ' As the service answers, a line's item reference carries the item's name.
                Dim itemRefProperty = l.AnyIntuitObject?.GetType().GetProperty("ItemRef")
                Dim itemRef = If(itemRefProperty Is Nothing, Nothing, TryCast(itemRefProperty.GetValue(l.AnyIntuitObject), Intuit.Ipp.Data.ReferenceType))
                Dim item = TryCast(session.Find(GetType(Intuit.Ipp.Data.Item), itemRef?.Value), Intuit.Ipp.Data.Item)
                If item IsNot Nothing AndAlso String.IsNullOrEmpty(itemRef.name) Then itemRef.name = item.FullyQualifiedName
                Dim g = TryCast(l.AnyIntuitObject, Intuit.Ipp.Data.GroupLineDetail)
                If g IsNot Nothing AndAlso g.Line IsNot Nothing Then
                    For Each sl In g.Line
                        n += 1
                        If String.IsNullOrEmpty(sl.Id) Then sl.Id = n.ToString()
                    Next
                    l.Amount = g.Line.Sum(Function(sl) Signed(sl))
                    l.AmountSpecified = True
                End If
            Next
            Dim subtotal As Decimal = lines.Sum(Function(l) Signed(l))
            If tx.TxnTaxDetail IsNot Nothing AndAlso tx.TxnTaxDetail.TxnTaxCodeRef IsNot Nothing AndAlso Not tx.Voided Then
                tx.TxnTaxDetail.TotalTax = Math.Round(Taxable(lines) * TaxPercent(session, tx.TxnTaxDetail.TxnTaxCodeRef.Value) / 100D, 2, MidpointRounding.AwayFromZero)
                tx.TxnTaxDetail.TotalTaxSpecified = True
            End If
            Dim total As Decimal = subtotal + If(tx.TxnTaxDetail Is Nothing, 0D, tx.TxnTaxDetail.TotalTax)
            Dim st = TryCast(tx, Intuit.Ipp.Data.SalesTransaction)
            If st IsNot Nothing Then
                st.TotalAmt = total
                st.TotalAmtSpecified = True
                If TypeOf st Is Intuit.Ipp.Data.Invoice Then
                    st.Balance = total - st.AppliedAmount
                    st.BalanceSpecified = True
                End If
            End If
            If TypeOf tx Is Intuit.Ipp.Data.Payment Then ApplyPayments(session)
            If TypeOf tx Is Intuit.Ipp.Data.Invoice OrElse TypeOf tx Is Intuit.Ipp.Data.Payment Then CustomerBalances(session)
        End Sub

        ''' <summary>Each customer's open invoice balance, and with its jobs' balances.</summary>
        Private Shared Sub CustomerBalances(ByVal session As StoreSession)
            Dim customers = session.List(GetType(Intuit.Ipp.Data.Customer)).Cast(Of Intuit.Ipp.Data.Customer)().Where(Function(c) Not c.Deleted).ToList()
            Dim own = session.List(GetType(Intuit.Ipp.Data.Invoice)).Cast(Of Intuit.Ipp.Data.Invoice)().
                Where(Function(i) Not i.Deleted AndAlso i.CustomerRef IsNot Nothing).
                GroupBy(Function(i) i.CustomerRef.Value).ToDictionary(Function(g) g.Key, Function(g) g.Sum(Function(i) i.Balance))
            For Each c In customers
                c.Balance = If(own.ContainsKey(c.Id), own(c.Id), 0D)
                c.BalanceSpecified = True
            Next
            Dim withJobs As Func(Of Intuit.Ipp.Data.Customer, Decimal) = Nothing
            withJobs = Function(c) c.Balance + customers.Where(Function(j) j.ParentRef IsNot Nothing AndAlso j.ParentRef.Value = c.Id).Sum(Function(j) withJobs(j))
            For Each c In customers
                c.BalanceWithJobs = withJobs(c)
                c.BalanceWithJobsSpecified = True
            Next
        End Sub

        Private Shared Function Signed(ByVal l As Intuit.Ipp.Data.Line) As Decimal
            If l.DetailType = Intuit.Ipp.Data.LineDetailTypeEnum.SubTotalLineDetail Then Return 0D
            Dim g = TryCast(l.AnyIntuitObject, Intuit.Ipp.Data.GroupLineDetail)
            If g IsNot Nothing AndAlso g.Line IsNot Nothing Then Return g.Line.Sum(Function(sl) Signed(sl))
            Return If(l.DetailType = Intuit.Ipp.Data.LineDetailTypeEnum.DiscountLineDetail, -l.Amount, l.Amount)
        End Function

        ''' <summary>The lines whose tax code is TAX (or any code but NON in Canada), less taxable discounts.</summary>
        Private Shared Function Taxable(ByVal lines As IEnumerable(Of Intuit.Ipp.Data.Line)) As Decimal
            Dim sum As Decimal = 0D
            For Each l In lines
                Dim g = TryCast(l.AnyIntuitObject, Intuit.Ipp.Data.GroupLineDetail)
                If g IsNot Nothing Then
                    If g.Line IsNot Nothing Then sum += Taxable(g.Line)
                    Continue For
                End If
                Dim code As Intuit.Ipp.Data.ReferenceType = Nothing
                Dim s = TryCast(l.AnyIntuitObject, Intuit.Ipp.Data.SalesItemLineDetail)
                If s IsNot Nothing Then code = s.TaxCodeRef
                Dim d = TryCast(l.AnyIntuitObject, Intuit.Ipp.Data.DiscountLineDetail)
                If d IsNot Nothing Then code = d.TaxCodeRef
                If code IsNot Nothing AndAlso Not String.IsNullOrEmpty(code.Value) AndAlso Not code.Value.Equals("NON", StringComparison.OrdinalIgnoreCase) Then sum += Signed(l)
            Next
            Return sum
        End Function

        ''' <summary>The sum of the sales rates of the tax code.</summary>
        Private Shared Function TaxPercent(ByVal session As StoreSession, ByVal taxCodeId As String) As Decimal
            Dim code = TryCast(session.Find(GetType(Intuit.Ipp.Data.TaxCode), taxCodeId), Intuit.Ipp.Data.TaxCode)
            If code Is Nothing OrElse code.SalesTaxRateList Is Nothing OrElse code.SalesTaxRateList.TaxRateDetail Is Nothing Then Return 0D
            Dim pct As Decimal = 0D
            For Each d In code.SalesTaxRateList.TaxRateDetail
                Dim rate = TryCast(session.Find(GetType(Intuit.Ipp.Data.TaxRate), d.TaxRateRef?.Value), Intuit.Ipp.Data.TaxRate)
                If rate IsNot Nothing Then pct += rate.RateValue
            Next
            Return pct
        End Function

        ''' <summary>Every invoice's applied amount and balance again from the payments that link to it.</summary>
        Private Shared Sub ApplyPayments(ByVal session As StoreSession)
            Dim applied As New Dictionary(Of String, Decimal)
            For Each p In session.List(GetType(Intuit.Ipp.Data.Payment)).Cast(Of Intuit.Ipp.Data.Payment)()
                If p.Deleted OrElse p.Voided OrElse p.Line Is Nothing Then Continue For
                For Each l In p.Line
                    If l.LinkedTxn Is Nothing Then Continue For
                    For Each lt In l.LinkedTxn.Where(Function(x) String.Equals(x.TxnType, "Invoice", StringComparison.OrdinalIgnoreCase))
                        applied(lt.TxnId) = If(applied.ContainsKey(lt.TxnId), applied(lt.TxnId), 0D) + l.Amount
                    Next
                Next
            Next
            For Each inv In session.List(GetType(Intuit.Ipp.Data.Invoice)).Cast(Of Intuit.Ipp.Data.Invoice)()
                Dim a As Decimal = If(applied.ContainsKey(inv.Id), applied(inv.Id), 0D)
                If a <> inv.AppliedAmount Then
                    inv.AppliedAmount = a
                    inv.Balance = inv.TotalAmt - a
                    inv.BalanceSpecified = True
                End If
            Next
        End Sub

        Private Shared Sub Validate(ByVal session As StoreSession, ByVal e As Intuit.Ipp.Data.IntuitEntity)
            Dim st = TryCast(e, Intuit.Ipp.Data.SalesTransaction)
            If st IsNot Nothing AndAlso (st.CustomerRef Is Nothing OrElse String.IsNullOrEmpty(st.CustomerRef.Value)) Then
                Throw New Intuit.Ipp.Exception.ValidationException("Required param missing, need to supply the required value for the API", "2020", "Required parameter CustomerRef is missing in the request")
            End If
            If TypeOf e Is Intuit.Ipp.Data.Transaction OrElse TypeOf e Is Intuit.Ipp.Data.TimeActivity Then CheckReferences(session, e)
        End Sub

        ''' <summary>The entity lists that a transaction's references (its own and its lines') name.</summary>
        Private Shared ReadOnly ReferenceLists As New Dictionary(Of String, Type) From {
            {"CustomerRef", GetType(Intuit.Ipp.Data.Customer)}, {"ItemRef", GetType(Intuit.Ipp.Data.Item)}, {"GroupItemRef", GetType(Intuit.Ipp.Data.Item)},
            {"VendorRef", GetType(Intuit.Ipp.Data.Vendor)}, {"EmployeeRef", GetType(Intuit.Ipp.Data.Employee)}}

        ''' <summary>As the service does, a reference to a customer, item, vendor or employee not in the company is refused.</summary>
        Private Shared Sub CheckReferences(ByVal session As StoreSession, ByVal o As Object)
            If o Is Nothing Then Return
            For Each kv In ReferenceLists
                Dim p = o.GetType().GetProperty(kv.Key)
                Dim r = If(p Is Nothing, Nothing, TryCast(p.GetValue(o), Intuit.Ipp.Data.ReferenceType))
                If r IsNot Nothing AndAlso Not String.IsNullOrEmpty(r.Value) AndAlso session.Find(kv.Value, r.Value) Is Nothing Then
                    Throw New Intuit.Ipp.Exception.ValidationException("Invalid Reference Id", "2500", $"Invalid Reference Id : {kv.Value.Name} {r.Value} does not exist in this company ({kv.Key}).")
                End If
            Next
            Dim lines = TryCast(o.GetType().GetProperty("Line")?.GetValue(o), Intuit.Ipp.Data.Line())
            If lines IsNot Nothing Then
                For Each l In lines
                    CheckReferences(session, l.AnyIntuitObject)
                Next
            End If
        End Sub

        ''' <summary>A sparse update changes only the properties it carries.</summary>
        Private Shared Function Merge(Of T As Intuit.Ipp.Data.IntuitEntity)(ByVal stored As T, ByVal changes As T) As T
            Dim result As T = CompanyStore.Copy(stored)
            For Each p In changes.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If Not p.CanWrite OrElse p.GetIndexParameters().Length > 0 Then Continue For
                Dim v = p.GetValue(changes)
                If p.Name.EndsWith("Specified") Then
                    If CBool(v) Then
                        p.SetValue(result, True)
                        Dim valueProp = changes.GetType().GetProperty(p.Name.Substring(0, p.Name.Length - 9))
                        If valueProp IsNot Nothing Then valueProp.SetValue(result, valueProp.GetValue(changes))
                    End If
                ElseIf Not p.PropertyType.IsValueType AndAlso v IsNot Nothing Then
                    p.SetValue(result, v)
                End If
            Next
            Return result
        End Function

        Friend Sub RunBatchItem(ByVal entity As Intuit.Ipp.Data.IntuitEntity, ByVal op As Intuit.Ipp.Data.OperationEnum, ByVal optionsData As List(Of String))
            Select Case op
                Case Intuit.Ipp.Data.OperationEnum.create
                    Add(entity)
                Case Intuit.Ipp.Data.OperationEnum.update
                    If optionsData IsNot Nothing AndAlso optionsData.Contains("void") Then
                        Void(entity)
                    Else
                        Update(entity)
                    End If
                Case Intuit.Ipp.Data.OperationEnum.delete
                    Delete(entity)
            End Select
        End Sub

    End Class

    ''' <summary>Operations collected and sent together.</summary>
    Public Class Batch
        Private ReadOnly _service As DataService
        Private ReadOnly _items As New List(Of Tuple(Of Intuit.Ipp.Data.IntuitEntity, String, Intuit.Ipp.Data.OperationEnum, List(Of String)))
        Friend Sub New(ByVal service As DataService)
            _service = service
        End Sub
        ''' <summary>
        ''' The id is stored but never read again, so no result is keyed by it. In the real SDK each
        ''' batch item's id names its response, and the caller reads the outcome of each item by
        ''' that id after Execute.
        ''' </summary>
        Public Sub Add(ByVal entity As Intuit.Ipp.Data.IntuitEntity, ByVal id As String, ByVal operation As Intuit.Ipp.Data.OperationEnum, Optional ByVal optionsData As List(Of String) = Nothing)
            _items.Add(Tuple.Create(entity, id, operation, optionsData))
        End Sub
        ''' <summary>
        ''' Each item runs as a separate DataService call with its own read and save of the company
        ''' file. An item that throws therefore stops the rest, and the items before it stay saved.
        ''' An item whose operation is query matches no case in RunBatchItem and does nothing. The
        ''' real SDK sends the whole batch as one request, reports each item's fault in that item's
        ''' own response rather than throwing, and runs queries added to the batch.
        ''' </summary>
        Public Sub Execute()
            For Each i In _items
                _service.RunBatchItem(i.Item1, i.Item3, i.Item4)
            Next
        End Sub
    End Class

End Namespace

Namespace Global.Intuit.Ipp.QueryFilter

    Public Enum QueryOperationType
        query
        report
    End Enum

    ''' <summary>Evaluates the query text the code sends on the stored entities of type T.</summary>
    Public Class QueryService(Of T)

        Private ReadOnly _context As Intuit.Ipp.Core.ServiceContext

        Public Sub New(ByVal context As Intuit.Ipp.Core.ServiceContext)
            _context = context
        End Sub

        Public Function ExecuteIdsQuery(ByVal query As String, Optional ByVal operationType As QueryOperationType = QueryOperationType.query) As ReadOnlyCollection(Of T)
            Dim q As New ParsedQuery(query)
            Dim entityType As Type = GetType(Intuit.Ipp.Data.IntuitEntity).Assembly.GetTypes().FirstOrDefault(
                Function(x) String.Equals(x.Name, q.Entity, StringComparison.OrdinalIgnoreCase) AndAlso GetType(Intuit.Ipp.Data.IntuitEntity).IsAssignableFrom(x))
            If entityType Is Nothing Then Throw New Intuit.Ipp.Exception.ValidationException("QueryParserError", "4000", "Invalid entity: " & q.Entity)
            Return _context.OpenCompany().Use(
                Function(session)
                    ' As the service does, a query that says nothing of Active finds active entities only.
                    Dim activeProp = entityType.GetProperty("Active")
                    Dim found = session.List(entityType).Where(Function(x) Not x.Deleted AndAlso q.Matches(x) AndAlso
                                                                   (activeProp Is Nothing OrElse q.Names("Active") OrElse CBool(activeProp.GetValue(x)))).Skip(q.StartPosition - 1).Take(q.MaxResults)
                    Return New ReadOnlyCollection(Of T)(found.Select(Function(x) DirectCast(CObj(Intuit.Ipp.DataService.CompanyStore.Copy(x)), T)).ToList())
                End Function, False)
        End Function

    End Class

    ''' <summary>select fields from Entity [where a op v [and ...]] [orderby ...] [StartPosition n] [MaxResults m]</summary>
    Friend Class ParsedQuery

        Public Entity As String
        Public StartPosition As Integer = 1
        Public MaxResults As Integer = 100
        Private ReadOnly _conditions As New List(Of Tuple(Of String, String, List(Of String)))

        Public Sub New(ByVal query As String)
            ' The select list and any orderby clause are matched here but never used afterwards.
            ' Whole entities come back in the order they are stored. QuickBooks Online sorts
            ' results by the orderby fields and fills in only the selected fields.
            Dim m = Regex.Match(query,
                "^\s*select\s+.+?\s+from\s+(\w+)(?:\s+where\s+(.+?))?(?:\s+orderby\s+.+?)?(?:\s+startposition\s+(\d+))?(?:\s+maxresults\s+(\d+))?\s*$",
                RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New Intuit.Ipp.Exception.ValidationException("QueryParserError", "4000", "Encountered an error parsing the query: " & query)
            Entity = m.Groups(1).Value
            If m.Groups(3).Success Then StartPosition = Math.Max(1, Integer.Parse(m.Groups(3).Value))
            If m.Groups(4).Success Then MaxResults = Math.Min(1000, Integer.Parse(m.Groups(4).Value))
            If m.Groups(2).Success Then
                For Each c In Regex.Split(m.Groups(2).Value, "\s+and\s+", RegexOptions.IgnoreCase)
                    Dim cm = Regex.Match(c.Trim(), "^([\w.]+)\s*(>=|<=|!=|=|<|>|\bin\b|\blike\b)\s*(.+)$", RegexOptions.IgnoreCase)
                    If Not cm.Success Then Throw New Intuit.Ipp.Exception.ValidationException("QueryParserError", "4000", "Encountered an error parsing the condition: " & c)
                    Dim values As New List(Of String)
                    Dim v As String = cm.Groups(3).Value.Trim()
                    If v.StartsWith("(") Then v = v.Trim("("c, ")"c)
                    For Each part In Regex.Matches(v, "'((?:\\'|[^'])*)'|([^,\s]+)")
                        Dim pm = DirectCast(part, Match)
                        values.Add(If(pm.Groups(1).Success, pm.Groups(1).Value.Replace("\'", "'"), pm.Groups(2).Value))
                    Next
                    _conditions.Add(Tuple.Create(cm.Groups(1).Value, cm.Groups(2).Value.ToLowerInvariant(), values))
                Next
            End If
        End Sub

        Public Function Names(ByVal field As String) As Boolean
            Return _conditions.Any(Function(c) String.Equals(c.Item1, field, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Matches(ByVal e As Object) As Boolean
            For Each c In _conditions
                Dim v As Object = Resolve(e, c.Item1)
                If Not Test(v, c.Item2, c.Item3) Then Return False
            Next
            Return True
        End Function

        Private Shared Function Resolve(ByVal e As Object, ByVal path As String) As Object
            Dim cur As Object = e
            For Each part In path.Split("."c)
                If cur Is Nothing Then Return Nothing
                Dim p = cur.GetType().GetProperty(part, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
                If p Is Nothing Then Throw New Intuit.Ipp.Exception.ValidationException("QueryValidationError", "4001", "Property " & part & " not found for Entity " & e.GetType().Name)
                cur = p.GetValue(cur)
            Next
            If TypeOf cur Is Intuit.Ipp.Data.ReferenceType Then cur = DirectCast(cur, Intuit.Ipp.Data.ReferenceType).Value
            Return cur
        End Function

        Private Shared Function Test(ByVal v As Object, ByVal op As String, ByVal values As List(Of String)) As Boolean
            If op = "in" Then Return values.Any(Function(x) Compare(v, x) = 0)
            If op = "like" Then
                Dim pattern = "^" & Regex.Escape(values(0)).Replace("%", ".*") & "$"
                Return v IsNot Nothing AndAlso Regex.IsMatch(v.ToString(), pattern, RegexOptions.IgnoreCase)
            End If
            Dim r As Integer? = Compare(v, values(0))
            If Not r.HasValue Then Return op = "!="
            Select Case op
                Case "=" : Return r = 0
                Case "!=" : Return r <> 0
                Case "<" : Return r < 0
                Case ">" : Return r > 0
                Case "<=" : Return r <= 0
                Case Else : Return r >= 0
            End Select
        End Function

        Private Shared Function Compare(ByVal v As Object, ByVal s As String) As Integer?
            If v Is Nothing Then Return Nothing
            If TypeOf v Is Boolean Then Return CBool(v).CompareTo(Boolean.Parse(s))
            If TypeOf v Is Date Then Return CDate(v).CompareTo(DateTimeOffset.Parse(s, Globalization.CultureInfo.InvariantCulture).LocalDateTime)
            If TypeOf v Is Decimal OrElse TypeOf v Is Integer OrElse TypeOf v Is Double Then Return CDec(v).CompareTo(Decimal.Parse(s, Globalization.CultureInfo.InvariantCulture))
            If TypeOf v Is [Enum] Then
                Dim wire = TryCast(Attribute.GetCustomAttribute(v.GetType().GetField(v.ToString()), GetType(Runtime.Serialization.EnumMemberAttribute)), Runtime.Serialization.EnumMemberAttribute)
                Return String.Compare(If(wire Is Nothing, v.ToString(), wire.Value), s, StringComparison.OrdinalIgnoreCase)
            End If
            Return String.Compare(v.ToString(), s, StringComparison.OrdinalIgnoreCase)
        End Function

    End Class

End Namespace
