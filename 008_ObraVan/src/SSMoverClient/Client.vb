Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SSMoverClient
    
    ''' <summary>
    ''' SOAP proxy for the ClientSoap binding. Each service operation has a blocking method, two
    ''' async overloads and a completion event. The async overloads find the blocking method's SOAP
    ''' attribute by operation name, so that attribute governs both forms.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ClientSoap", [Namespace]:="http://SSMover.net/")>  _
    Public Class Client
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One cached completion callback per operation, created lazily by the matching async
        ''' method.
        ''' </summary>
        Private CheckCopySpbDbTo365StatusOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Like the field above, this stays Nothing until CopySpbDbTo365Async first runs. The
        ''' blocking CopySpbDbTo365 never reads or sets it.
        ''' </summary>
        Private CopySpbDbTo365OperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckDbNameOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateNewSpbDbOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsUploadReadyOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UploadDataTableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMigrateLogsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunMigrateProceduresExOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunMigrateProceduresOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is the last of the ten callback fields. Each pairs with exactly one
        ''' four-or-more-argument async method and one OnXxxOperationCompleted handler, so a new
        ''' operation needs its own field here.
        ''' </summary>
        Private UploadDataBlobOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once credentials are treated as chosen by the caller. The Url setter only clears
        ''' default credentials while this is false.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Runs the credential rule once, at construction. The starting URL comes from application
        ''' settings, and whether it counts as local decides two things: the first
        ''' UseDefaultCredentials value, and whether later Url changes may clear it.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so MyBase.Url is still empty when the shadowed Url
            ' setter below reads it as the previous URL.
            MyBase.New
            ' This assignment goes through the shadowed Url setter. The base URL is still unset at
            ' this point, so that setter's local check is false and credentials are left alone.
            Me.Url = My.MySettings.Default.ObraVan_SSMoverClient_Client
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Default credentials send the identity the process runs under with each request,
                ' so this only applies while the proxy points at a local URL.
                Me.UseDefaultCredentials = true
                ' This must follow the assignment above. The shadowed setter marks the value as
                ' explicit, and resetting the flag here keeps it marked as implied by the local
                ' URL, so a later move to a remote URL can withdraw it.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' With a non-local starting URL the flag is set as if chosen by the caller. Later
                ' URL changes then never alter credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base property only for code typed as this class. Setting Url through a
        ''' base-class reference skips the credential rule.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads the base value directly, so it also returns a URL that was set through a
                ' base-class reference, bypassing the setter below.
                Return MyBase.Url
            End Get
            Set
                ' The old URL is read before it is overwritten, because the rule depends on moving
                ' away from a local address. Default credentials are dropped only when three
                ' things hold: the previous URL was local, the caller never set
                ' UseDefaultCredentials, and the new URL is not local. The base property is
                ' written directly so the explicit flag stays false.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                ' AndAlso stops at the first false test, so the new value is parsed as a Uri only
                ' when the old URL was local and the flag is false. In every other case it is
                ' stored without any parse. When it is parsed and throws, this line never runs and
                ' the old URL stays.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, including one that repeats the current value, marks the choice as
        ''' explicit. After that, Url changes never touch credentials.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                ' Reads the base value, which the Url setter may have cleared without touching the
                ' explicit flag.
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Setting false counts as explicit too, so a later local-to-remote move leaves
                ' false in place. Setting true on a proxy with a remote URL keeps true across
                ' every later Url change.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' VB backs this event with a hidden delegate field,
        ''' CheckCopySpbDbTo365StatusCompletedEvent. The completion handler tests that field for
        ''' Nothing before raising. The event is raised only from that handler, with this proxy as
        ''' sender, and never by the blocking method.
        ''' </summary>
        Public Event CheckCopySpbDbTo365StatusCompleted As CheckCopySpbDbTo365StatusCompletedEventHandler
        
        ''' <summary>
        ''' Subscribers are checked when the completion callback runs, not when the call starts. A
        ''' handler attached after CopySpbDbTo365Async is called but before the response arrives
        ''' still receives the result.
        ''' </summary>
        Public Event CopySpbDbTo365Completed As CopySpbDbTo365CompletedEventHandler
        
        Public Event CheckDbNameCompleted As CheckDbNameCompletedEventHandler
        
        Public Event CreateNewSpbDbCompleted As CreateNewSpbDbCompletedEventHandler
        
        Public Event IsUploadReadyCompleted As IsUploadReadyCompletedEventHandler
        
        Public Event UploadDataTableCompleted As UploadDataTableCompletedEventHandler
        
        Public Event GetMigrateLogsCompleted As GetMigrateLogsCompletedEventHandler
        
        Public Event RunMigrateProceduresExCompleted As RunMigrateProceduresExCompletedEventHandler
        
        Public Event RunMigrateProceduresCompleted As RunMigrateProceduresCompletedEventHandler
        
        ''' <summary>
        ''' All ten Completed events follow one pattern. Each fires at most once per async call of
        ''' its operation and carries the userState passed to that call, so several pending calls of
        ''' one operation are told apart by that value.
        ''' </summary>
        Public Event UploadDataBlobCompleted As UploadDataBlobCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/CheckCopySpbDbTo365Status", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckCopySpbDbTo365Status(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String) As String
            ' The string must match this method's name, and the array must list the arguments in
            ' the same order and number as its parameters. The base class uses both to find the
            ' SOAP metadata and build the message. The return value comes back as the first
            ' element.
            Dim results() As Object = Me.Invoke("CheckCopySpbDbTo365Status", New Object() {dbid, callerId, targetDbName})
            ' Results holds the return value followed by any out parameters. This operation has
            ' none, so only element 0 is read. Under Option Strict Off the CType accepts a Nothing
            ' result and returns Nothing.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Equivalent to the five-argument overload with Nothing, so completion handlers see
        ''' UserState as Nothing for calls started here.
        ''' </summary>
        Public Overloads Sub CheckCopySpbDbTo365StatusAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String)
            ' Starts the call with no userState.
            Me.CheckCopySpbDbTo365StatusAsync(dbid, callerId, targetDbName, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState is returned in the completion args and is the key CancelAsync uses to find
        ''' this pending call.
        ''' </summary>
        Public Overloads Sub CheckCopySpbDbTo365StatusAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal userState As Object)
            If (Me.CheckCopySpbDbTo365StatusOperationCompleted Is Nothing) Then
                ' The delegate is created once on first use and reused for every later call of
                ' this operation on this instance.
                Me.CheckCopySpbDbTo365StatusOperationCompleted = AddressOf Me.OnCheckCopySpbDbTo365StatusOperationCompleted
            End If
            ' The operation name and argument order must match the blocking method exactly, since
            ' the same metadata builds the request.
            Me.InvokeAsync("CheckCopySpbDbTo365Status", New Object() {dbid, callerId, targetDbName}, Me.CheckCopySpbDbTo365StatusOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the InvokeCompletedEventArgs that the base class built for this call, passed as
        ''' Object to fit the SendOrPostCallback signature.
        ''' </summary>
        Private Sub OnCheckCopySpbDbTo365StatusOperationCompleted(ByVal arg As Object)
            ' With no subscriber the completion is dropped, including any error. An async call
            ' made without a handler fails silently.
            If (Not (Me.CheckCopySpbDbTo365StatusCompletedEvent) Is Nothing) Then
                ' Results, Error, Cancelled and UserState are copied unchanged into the
                ' operation-specific args. This is the only shaping the outcome gets before
                ' handlers see it.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The base class posts this callback through the synchronization context captured
                ' when the call began, so handlers run on that context rather than the network
                ' thread.
                RaiseEvent CheckCopySpbDbTo365StatusCompleted(Me, New CheckCopySpbDbTo365StatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same binding settings as the other operations. Only the SOAPAction and wrapper name
        ''' differ, and the request gains a sourceDbName element after targetDbName.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/CopySpbDbTo365", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CopySpbDbTo365(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal sourceDbName As String) As String
            ' Invoke blocks the calling thread until the response arrives or the base Timeout
            ' elapses. A SOAP fault returned by the service surfaces here as a SoapException
            ' rather than as a returned string.
            Dim results() As Object = Me.Invoke("CopySpbDbTo365", New Object() {dbid, callerId, targetDbName, sourceDbName})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, so a call started this way has no value of its own that a
        ''' caller could later hand to CancelAsync.
        ''' </summary>
        Public Overloads Sub CopySpbDbTo365Async(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal sourceDbName As String)
            Me.CopySpbDbTo365Async(dbid, callerId, targetDbName, sourceDbName, Nothing)
        End Sub
        
        Public Overloads Sub CopySpbDbTo365Async(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal sourceDbName As String, ByVal userState As Object)
            If (Me.CopySpbDbTo365OperationCompleted Is Nothing) Then
                Me.CopySpbDbTo365OperationCompleted = AddressOf Me.OnCopySpbDbTo365OperationCompleted
            End If
            ' The four-element array mirrors the blocking method, with sourceDbName last. A
            ' mismatch in count or order would serialize values under the wrong element names.
            Me.InvokeAsync("CopySpbDbTo365", New Object() {dbid, callerId, targetDbName, sourceDbName}, Me.CopySpbDbTo365OperationCompleted, userState)
        End Sub
        
        Private Sub OnCopySpbDbTo365OperationCompleted(ByVal arg As Object)
            ' Mirrors the first handler: the test is on the hidden CopySpbDbTo365CompletedEvent
            ' field. With no subscriber, no args object is built and any error or cancellation
            ' goes unreported.
            If (Not (Me.CopySpbDbTo365CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CopySpbDbTo365Completed(Me, New CopySpbDbTo365CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same three arguments as CheckCopySpbDbTo365Status, so only the operation name and
        ''' SOAPAction tell the two requests apart.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/CheckDbName", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckDbName(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String) As String
            Dim results() As Object = Me.Invoke("CheckDbName", New Object() {dbid, callerId, targetDbName})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub CheckDbNameAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String)
            Me.CheckDbNameAsync(dbid, callerId, targetDbName, Nothing)
        End Sub
        
        Public Overloads Sub CheckDbNameAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal userState As Object)
            If (Me.CheckDbNameOperationCompleted Is Nothing) Then
                Me.CheckDbNameOperationCompleted = AddressOf Me.OnCheckDbNameOperationCompleted
            End If
            ' The cached delegate is shared by all pending CheckDbName calls. Each completion
            ' arrives with its own InvokeCompletedEventArgs, whose UserState identifies which call
            ' finished.
            Me.InvokeAsync("CheckDbName", New Object() {dbid, callerId, targetDbName}, Me.CheckDbNameOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckDbNameOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckDbNameCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckDbNameCompleted(Me, New CheckDbNameCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same argument shape as CheckDbName. The result comes back as a plain string through
        ''' element 0, exactly as in the other string-returning operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/CreateNewSpbDb", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateNewSpbDb(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String) As String
            Dim results() As Object = Me.Invoke("CreateNewSpbDb", New Object() {dbid, callerId, targetDbName})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub CreateNewSpbDbAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String)
            Me.CreateNewSpbDbAsync(dbid, callerId, targetDbName, Nothing)
        End Sub
        
        Public Overloads Sub CreateNewSpbDbAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal userState As Object)
            If (Me.CreateNewSpbDbOperationCompleted Is Nothing) Then
                Me.CreateNewSpbDbOperationCompleted = AddressOf Me.OnCreateNewSpbDbOperationCompleted
            End If
            Me.InvokeAsync("CreateNewSpbDb", New Object() {dbid, callerId, targetDbName}, Me.CreateNewSpbDbOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateNewSpbDbOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateNewSpbDbCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateNewSpbDbCompleted(Me, New CreateNewSpbDbCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' IsUploadReady is the first operation to take ntVersion and dbVersion. UploadDataTable,
        ''' GetMigrateLogs, both RunMigrateProcedures operations and UploadDataBlob send that pair
        ''' in the same order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/IsUploadReady", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsUploadReady(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String) As String
            ' Five arguments go out in parameter order, and a single string result is read back
            ' from element 0.
            Dim results() As Object = Me.Invoke("IsUploadReady", New Object() {dbid, callerId, targetDbName, ntVersion, dbVersion})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub IsUploadReadyAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String)
            Me.IsUploadReadyAsync(dbid, callerId, targetDbName, ntVersion, dbVersion, Nothing)
        End Sub
        
        Public Overloads Sub IsUploadReadyAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal userState As Object)
            If (Me.IsUploadReadyOperationCompleted Is Nothing) Then
                Me.IsUploadReadyOperationCompleted = AddressOf Me.OnIsUploadReadyOperationCompleted
            End If
            Me.InvokeAsync("IsUploadReady", New Object() {dbid, callerId, targetDbName, ntVersion, dbVersion}, Me.IsUploadReadyOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsUploadReadyOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsUploadReadyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsUploadReadyCompleted(Me, New IsUploadReadyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' resetTable travels as a boolean element between targetDbName and the version strings,
        ''' and the DataTable is the last element of the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/UploadDataTable", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadDataTable(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal resetTable As Boolean, ByVal ntVersion As String, ByVal dbVersion As String, ByVal dt As System.Data.DataTable) As String
            ' The DataTable is sent through XML serialization inside the SOAP body, so the request
            ' grows with the table's rows.
            Dim results() As Object = Me.Invoke("UploadDataTable", New Object() {dbid, callerId, targetDbName, resetTable, ntVersion, dbVersion, dt})
            ' Only a string comes back. The uploaded table is not returned, so any change the
            ' service makes to it is not visible to the caller.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub UploadDataTableAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal resetTable As Boolean, ByVal ntVersion As String, ByVal dbVersion As String, ByVal dt As System.Data.DataTable)
            Me.UploadDataTableAsync(dbid, callerId, targetDbName, resetTable, ntVersion, dbVersion, dt, Nothing)
        End Sub
        
        ''' <summary>
        ''' The DataTable is written as XML when the request is built. A table with an empty
        ''' TableName cannot be serialized that way, so it fails on the client before anything
        ''' reaches the service.
        ''' </summary>
        Public Overloads Sub UploadDataTableAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal resetTable As Boolean, ByVal ntVersion As String, ByVal dbVersion As String, ByVal dt As System.Data.DataTable, ByVal userState As Object)
            If (Me.UploadDataTableOperationCompleted Is Nothing) Then
                Me.UploadDataTableOperationCompleted = AddressOf Me.OnUploadDataTableOperationCompleted
            End If
            Me.InvokeAsync("UploadDataTable", New Object() {dbid, callerId, targetDbName, resetTable, ntVersion, dbVersion, dt}, Me.UploadDataTableOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadDataTableOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadDataTableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UploadDataTableCompleted(Me, New UploadDataTableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' After the version strings come logId, lastRecordCreated and lastSequence.
        ''' lastRecordCreated is written as xs:dateTime: a Local value carries its offset, a Utc
        ''' value ends in Z, and an Unspecified value carries neither, so the Kind passed in affects
        ''' how the service reads the time.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/GetMigrateLogs", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMigrateLogs(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid, ByVal lastRecordCreated As Date, ByVal lastSequence As Integer) As ValueTupleOfStringDataTable
            Dim results() As Object = Me.Invoke("GetMigrateLogs", New Object() {dbid, callerId, targetDbName, ntVersion, dbVersion, logId, lastRecordCreated, lastSequence})
            ' The result is cast to the tuple type declared for this operation. A response of any
            ' other shape fails the cast here.
            Return CType(results(0),ValueTupleOfStringDataTable)
        End Function
        
        ''' <summary>
        ''' Forwards all eight values unchanged and adds Nothing as userState, matching the other
        ''' short overloads.
        ''' </summary>
        Public Overloads Sub GetMigrateLogsAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid, ByVal lastRecordCreated As Date, ByVal lastSequence As Integer)
            Me.GetMigrateLogsAsync(dbid, callerId, targetDbName, ntVersion, dbVersion, logId, lastRecordCreated, lastSequence, Nothing)
        End Sub
        
        Public Overloads Sub GetMigrateLogsAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid, ByVal lastRecordCreated As Date, ByVal lastSequence As Integer, ByVal userState As Object)
            If (Me.GetMigrateLogsOperationCompleted Is Nothing) Then
                Me.GetMigrateLogsOperationCompleted = AddressOf Me.OnGetMigrateLogsOperationCompleted
            End If
            Me.InvokeAsync("GetMigrateLogs", New Object() {dbid, callerId, targetDbName, ntVersion, dbVersion, logId, lastRecordCreated, lastSequence}, Me.GetMigrateLogsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The typed args wrap the raw Results array. A handler reads the tuple from there rather
        ''' than receiving it as a direct return value.
        ''' </summary>
        Private Sub OnGetMigrateLogsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMigrateLogsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMigrateLogsCompleted(Me, New GetMigrateLogsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' RunMigrateProceduresEx takes the same six arguments as RunMigrateProcedures. The two
        ''' differ only in operation name and result type: this one returns a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/RunMigrateProceduresEx", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RunMigrateProceduresEx(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid) As String
            Dim results() As Object = Me.Invoke("RunMigrateProceduresEx", New Object() {dbid, callerId, targetDbName, ntVersion, dbVersion, logId})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub RunMigrateProceduresExAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid)
            Me.RunMigrateProceduresExAsync(dbid, callerId, targetDbName, ntVersion, dbVersion, logId, Nothing)
        End Sub
        
        Public Overloads Sub RunMigrateProceduresExAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid, ByVal userState As Object)
            If (Me.RunMigrateProceduresExOperationCompleted Is Nothing) Then
                Me.RunMigrateProceduresExOperationCompleted = AddressOf Me.OnRunMigrateProceduresExOperationCompleted
            End If
            Me.InvokeAsync("RunMigrateProceduresEx", New Object() {dbid, callerId, targetDbName, ntVersion, dbVersion, logId}, Me.RunMigrateProceduresExOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunMigrateProceduresExOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunMigrateProceduresExCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunMigrateProceduresExCompleted(Me, New RunMigrateProceduresExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/RunMigrateProcedures", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RunMigrateProcedures(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid) As ValueTupleOfStringDataTable
            ' The six arguments match RunMigrateProceduresEx one for one, so a caller can switch
            ' between the two without changing the values it passes.
            Dim results() As Object = Me.Invoke("RunMigrateProcedures", New Object() {dbid, callerId, targetDbName, ntVersion, dbVersion, logId})
            ' Same cast as GetMigrateLogs. This operation returns a tuple, while
            ' RunMigrateProceduresEx returns only a string.
            Return CType(results(0),ValueTupleOfStringDataTable)
        End Function
        
        Public Overloads Sub RunMigrateProceduresAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid)
            Me.RunMigrateProceduresAsync(dbid, callerId, targetDbName, ntVersion, dbVersion, logId, Nothing)
        End Sub
        
        Public Overloads Sub RunMigrateProceduresAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal ntVersion As String, ByVal dbVersion As String, ByVal logId As System.Guid, ByVal userState As Object)
            If (Me.RunMigrateProceduresOperationCompleted Is Nothing) Then
                Me.RunMigrateProceduresOperationCompleted = AddressOf Me.OnRunMigrateProceduresOperationCompleted
            End If
            Me.InvokeAsync("RunMigrateProcedures", New Object() {dbid, callerId, targetDbName, ntVersion, dbVersion, logId}, Me.RunMigrateProceduresOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunMigrateProceduresOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunMigrateProceduresCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunMigrateProceduresCompleted(Me, New RunMigrateProceduresCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The XmlElement attribute sends tblBytes as base64 text, which needs four characters for
        ''' every three bytes. For example, a 3,000-byte table becomes 4,000 characters inside the
        ''' request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://SSMover.net/UploadDataBlob", RequestNamespace:="http://SSMover.net/", ResponseNamespace:="http://SSMover.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadDataBlob(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal resetTable As Boolean, ByVal ntVersion As String, ByVal dbVersion As String, ByVal createStr As String, ByVal tblVersion As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal tblBytes() As Byte) As String
            ' createStr and tblVersion go before the bytes, giving nine elements in the same order
            ' as the parameters.
            Dim results() As Object = Me.Invoke("UploadDataBlob", New Object() {dbid, callerId, targetDbName, resetTable, ntVersion, dbVersion, createStr, tblVersion, tblBytes})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub UploadDataBlobAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal resetTable As Boolean, ByVal ntVersion As String, ByVal dbVersion As String, ByVal createStr As String, ByVal tblVersion As Integer, ByVal tblBytes() As Byte)
            Me.UploadDataBlobAsync(dbid, callerId, targetDbName, resetTable, ntVersion, dbVersion, createStr, tblVersion, tblBytes, Nothing)
        End Sub
        
        Public Overloads Sub UploadDataBlobAsync(ByVal dbid As System.Guid, ByVal callerId As System.Guid, ByVal targetDbName As String, ByVal resetTable As Boolean, ByVal ntVersion As String, ByVal dbVersion As String, ByVal createStr As String, ByVal tblVersion As Integer, ByVal tblBytes() As Byte, ByVal userState As Object)
            If (Me.UploadDataBlobOperationCompleted Is Nothing) Then
                Me.UploadDataBlobOperationCompleted = AddressOf Me.OnUploadDataBlobOperationCompleted
            End If
            ' The base64 encoding declared on the blocking method also applies here, because the
            ' request is built from that method's metadata.
            Me.InvokeAsync("UploadDataBlob", New Object() {dbid, callerId, targetDbName, resetTable, ntVersion, dbVersion, createStr, tblVersion, tblBytes}, Me.UploadDataBlobOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Same pattern as the other handlers: the typed UploadDataBlob args are built only when
        ''' the hidden UploadDataBlobCompletedEvent field has a subscriber.
        ''' </summary>
        Private Sub OnUploadDataBlobOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadDataBlobCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UploadDataBlobCompleted(Me, New UploadDataBlobCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base method, which matches the pending call by its userState.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' The body only forwards to the base method. Calling CancelAsync through a base-class
            ' reference therefore behaves the same as calling it here.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL is local from the URL alone. The host must be the name localhost,
        ''' in any letter case, and the port must be 1024 or higher.
        ''' </summary>
        Private Overloads Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local, so no Uri is built from it.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' Returning false here means an unset URL never counts as local, so in the Url
                ' setter an empty previous URL stops the credential rule at its first test.
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw. That exception reaches
            ' the Url setter and the constructor.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Every other absolute URL ends here as not local, including remote hosts on high
            ' ports and localhost on ports below 1024.
            Return false
        End Function
    End Class
    
End Namespace
