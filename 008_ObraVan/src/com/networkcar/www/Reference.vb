' A SOAP client for a remote GPS service that offers six RPC-style operations, each returning one
' string. Each operation has a blocking method that passes its arguments in a fixed order to
' Invoke and casts the first result element. It also has two Async overloads that create a
' completion callback on first use and hand the same argument array to InvokeAsync. When the call
' ends, that callback copies the outcome into the operation's own CompletedEventArgs class and
' raises the matching event. The Url and UseDefaultCredentials properties share a flag so that
' credentials switched on for a localhost endpoint are switched off again when the endpoint moves
' elsewhere.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.networkcar.www
    
    ''' <summary>
    ''' Proxy class bound to the GpsInfoSoapBinding. Every public operation runs through the base
    ''' class's Invoke or InvokeAsync, so timeouts, proxies and the endpoint are all taken from the
    ''' inherited protocol settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="GpsInfoSoapBinding", [Namespace]:="http://www.networkcar.com")>  _
    Public Class GpsInfo
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion delegate for the getGpsTrack async path. It stays Nothing until the first
        ''' async call, then is reused for every later call; the five fields below follow the same
        ''' pattern for their operations.
        ''' </summary>
        Private getGpsTrackOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getGpsTrackAdvancedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getGpsTrackExtendedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getFleetGpsInfoExtendedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getFleetGpsInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getGpsInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the credential choice must no longer be changed automatically. It is set by
        ''' the constructor for a non-local endpoint, and by any assignment to
        ''' UseDefaultCredentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from application settings, then enables default credentials only for
        ''' a localhost endpoint on a high port.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigns through the shadowed Url setter rather than the base property, so the
            ' setter's credential check also runs here.
            Me.Url = My.MySettings.Default.ObraVan_com_networkcar_www_GpsInfo
            ' Example: a settings URL with host localhost and port 8080 passes the test, so
            ' default credentials are turned on but left non-explicit. A later move to a remote
            ' host can then undo them. With port 443 the test fails and the flag is set to true
            ' instead.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can withdraw credentials that were
        ''' only enabled automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current endpoint is local, nobody set
                ' credentials explicitly, and the new endpoint is not local. Moving from
                ' localhost:8080 to a remote host clears default credentials, while moving from
                ' localhost:8080 to localhost:9090 keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, which leaves
                    ' useDefaultCredentialsSetExplicitly false; going through the shadowed setter
                    ' would mark it explicit.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new value is stored after the check, because the check must still see the
                ' old endpoint in MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any caller assignment, even of the current value,
        ''' counts as an explicit choice that the Url setter will not override.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once this is true, no later Url change touches UseDefaultCredentials again.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only for calls started through getGpsTrackAsync; the blocking getGpsTrack method
        ''' never raises it.
        ''' </summary>
        Public Event getGpsTrackCompleted As getGpsTrackCompletedEventHandler
        
        Public Event getGpsTrackAdvancedCompleted As getGpsTrackAdvancedCompletedEventHandler
        
        Public Event getGpsTrackExtendedCompleted As getGpsTrackExtendedCompletedEventHandler
        
        Public Event getFleetGpsInfoExtendedCompleted As getFleetGpsInfoExtendedCompletedEventHandler
        
        Public Event getFleetGpsInfoCompleted As getFleetGpsInfoCompletedEventHandler
        
        Public Event getGpsInfoCompleted As getGpsInfoCompletedEventHandler
        
        ''' <summary>
        ''' RPC/literal binding: the parameter order below sets the order of the request elements,
        ''' and the reply's "return" element becomes results(0).
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getGpsTrack", RequestNamespace:="http://www.networkcar.com", ResponseNamespace:="http://www.networkcar.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal)>  _
        Public Function getGpsTrack(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String) As <System.Xml.Serialization.XmlElementAttribute("return")> String
            ' The argument array must match the method signature in count and order. A SOAP fault
            ' or transport error is thrown from Invoke rather than returned.
            Dim results() As Object = Me.Invoke("getGpsTrack", New Object() {username, password, vin, fromDate, toDate, keyOffFlag})
            ' If the service sends no value, CType of Nothing yields Nothing rather than an empty
            ' string.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getGpsTrackAsync(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String)
            ' Convenience overload that passes Nothing as the user state, so callers cannot tell
            ' its completion apart from other calls without state.
            Me.getGpsTrackAsync(username, password, vin, fromDate, toDate, keyOffFlag, Nothing)
        End Sub
        
        Public Overloads Sub getGpsTrackAsync(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String, ByVal userState As Object)
            ' The delegate is created once and cached, so repeated async calls do not allocate a
            ' new delegate each time.
            If (Me.getGpsTrackOperationCompleted Is Nothing) Then
                Me.getGpsTrackOperationCompleted = AddressOf Me.OngetGpsTrackOperationCompleted
            End If
            ' Returns at once. The outcome, including any error or cancellation, comes back later
            ' only through OngetGpsTrackOperationCompleted.
            Me.InvokeAsync("getGpsTrack", New Object() {username, password, vin, fromDate, toDate, keyOffFlag}, Me.getGpsTrackOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion callback handed to InvokeAsync; arg is the InvokeCompletedEventArgs built by
        ''' the base class.
        ''' </summary>
        Private Sub OngetGpsTrackOperationCompleted(ByVal arg As Object)
            ' With no subscriber the result is dropped silently, including any exception the call
            ' produced.
            If (Not (Me.getGpsTrackCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Repackages the raw results together with Error, Cancelled and UserState, so the
                ' handler reads a typed Result instead of an object array.
                RaiseEvent getGpsTrackCompleted(Me, New getGpsTrackCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request as getGpsTrack plus fixCount and sortDirection, sent in that order after
        ''' keyOffFlag.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getGpsTrackAdvanced", RequestNamespace:="http://www.networkcar.com", ResponseNamespace:="http://www.networkcar.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal)>  _
        Public Function getGpsTrackAdvanced(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String, ByVal fixCount As Integer, ByVal sortDirection As String) As <System.Xml.Serialization.XmlElementAttribute("return")> String
            ' fixCount is boxed as an Integer in the argument array and serialized as an int
            ' element, while every other argument travels as a string.
            Dim results() As Object = Me.Invoke("getGpsTrackAdvanced", New Object() {username, password, vin, fromDate, toDate, keyOffFlag, fixCount, sortDirection})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getGpsTrackAdvancedAsync(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String, ByVal fixCount As Integer, ByVal sortDirection As String)
            ' Supplies Nothing as userState; the nine-argument overload does the actual work.
            Me.getGpsTrackAdvancedAsync(username, password, vin, fromDate, toDate, keyOffFlag, fixCount, sortDirection, Nothing)
        End Sub
        
        Public Overloads Sub getGpsTrackAdvancedAsync(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String, ByVal fixCount As Integer, ByVal sortDirection As String, ByVal userState As Object)
            If (Me.getGpsTrackAdvancedOperationCompleted Is Nothing) Then
                Me.getGpsTrackAdvancedOperationCompleted = AddressOf Me.OngetGpsTrackAdvancedOperationCompleted
            End If
            ' Argument order must stay identical to the blocking getGpsTrackAdvanced, because both
            ' build the request from the same positional array.
            Me.InvokeAsync("getGpsTrackAdvanced", New Object() {username, password, vin, fromDate, toDate, keyOffFlag, fixCount, sortDirection}, Me.getGpsTrackAdvancedOperationCompleted, userState)
        End Sub
        
        Private Sub OngetGpsTrackAdvancedOperationCompleted(ByVal arg As Object)
            ' Handlers attached after the call started still receive this event, because the
            ' subscriber check happens only when the call completes.
            If (Not (Me.getGpsTrackAdvancedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getGpsTrackAdvancedCompleted(Me, New getGpsTrackAdvancedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Like getGpsTrackAdvanced but without sortDirection, leaving seven arguments with
        ''' fixCount last.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getGpsTrackExtended", RequestNamespace:="http://www.networkcar.com", ResponseNamespace:="http://www.networkcar.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal)>  _
        Public Function getGpsTrackExtended(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String, ByVal fixCount As Integer) As <System.Xml.Serialization.XmlElementAttribute("return")> String
            ' The seven-element array must keep fixCount in the seventh position to match the SOAP
            ' parameter order.
            Dim results() As Object = Me.Invoke("getGpsTrackExtended", New Object() {username, password, vin, fromDate, toDate, keyOffFlag, fixCount})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getGpsTrackExtendedAsync(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String, ByVal fixCount As Integer)
            Me.getGpsTrackExtendedAsync(username, password, vin, fromDate, toDate, keyOffFlag, fixCount, Nothing)
        End Sub
        
        Public Overloads Sub getGpsTrackExtendedAsync(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal fromDate As String, ByVal toDate As String, ByVal keyOffFlag As String, ByVal fixCount As Integer, ByVal userState As Object)
            If (Me.getGpsTrackExtendedOperationCompleted Is Nothing) Then
                Me.getGpsTrackExtendedOperationCompleted = AddressOf Me.OngetGpsTrackExtendedOperationCompleted
            End If
            ' Shares the cached completion delegate across all pending getGpsTrackExtended calls;
            ' each call is told apart only by its userState.
            Me.InvokeAsync("getGpsTrackExtended", New Object() {username, password, vin, fromDate, toDate, keyOffFlag, fixCount}, Me.getGpsTrackExtendedOperationCompleted, userState)
        End Sub
        
        Private Sub OngetGpsTrackExtendedOperationCompleted(ByVal arg As Object)
            ' The event field is read once here; if a handler is removed during the call, the
            ' result is discarded.
            If (Not (Me.getGpsTrackExtendedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getGpsTrackExtendedCompleted(Me, New getGpsTrackExtendedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Fleet-wide query taking only the login pair, with no vehicle identifier.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getFleetGpsInfoExtended", RequestNamespace:="http://www.networkcar.com", ResponseNamespace:="http://www.networkcar.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal)>  _
        Public Function getFleetGpsInfoExtended(ByVal username As String, ByVal password As String) As <System.Xml.Serialization.XmlElementAttribute("return")> String
            ' A two-element argument array; results(0) holds the service's string reply.
            Dim results() As Object = Me.Invoke("getFleetGpsInfoExtended", New Object() {username, password})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getFleetGpsInfoExtendedAsync(ByVal username As String, ByVal password As String)
            Me.getFleetGpsInfoExtendedAsync(username, password, Nothing)
        End Sub
        
        Public Overloads Sub getFleetGpsInfoExtendedAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
            If (Me.getFleetGpsInfoExtendedOperationCompleted Is Nothing) Then
                Me.getFleetGpsInfoExtendedOperationCompleted = AddressOf Me.OngetFleetGpsInfoExtendedOperationCompleted
            End If
            ' Both async overloads of getFleetGpsInfoExtended end up at this single InvokeAsync
            ' call.
            Me.InvokeAsync("getFleetGpsInfoExtended", New Object() {username, password}, Me.getFleetGpsInfoExtendedOperationCompleted, userState)
        End Sub
        
        Private Sub OngetFleetGpsInfoExtendedOperationCompleted(ByVal arg As Object)
            ' The cast on the next line assumes the base class always passes
            ' InvokeCompletedEventArgs, which is what InvokeAsync supplies to its callback.
            If (Not (Me.getFleetGpsInfoExtendedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getFleetGpsInfoExtendedCompleted(Me, New getFleetGpsInfoExtendedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same parameters as getFleetGpsInfoExtended but a different SOAP operation name, so the
        ''' reply may differ in content.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getFleetGpsInfo", RequestNamespace:="http://www.networkcar.com", ResponseNamespace:="http://www.networkcar.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal)>  _
        Public Function getFleetGpsInfo(ByVal username As String, ByVal password As String) As <System.Xml.Serialization.XmlElementAttribute("return")> String
            ' The operation name string must match the name in the SoapRpcMethod attribute above
            ' for the request to be routed correctly.
            Dim results() As Object = Me.Invoke("getFleetGpsInfo", New Object() {username, password})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getFleetGpsInfoAsync(ByVal username As String, ByVal password As String)
            Me.getFleetGpsInfoAsync(username, password, Nothing)
        End Sub
        
        Public Overloads Sub getFleetGpsInfoAsync(ByVal username As String, ByVal password As String, ByVal userState As Object)
            If (Me.getFleetGpsInfoOperationCompleted Is Nothing) Then
                Me.getFleetGpsInfoOperationCompleted = AddressOf Me.OngetFleetGpsInfoOperationCompleted
            End If
            ' Sends the username and password pair for getFleetGpsInfo.
            Me.InvokeAsync("getFleetGpsInfo", New Object() {username, password}, Me.getFleetGpsInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OngetFleetGpsInfoOperationCompleted(ByVal arg As Object)
            ' Completion for getFleetGpsInfo is routed to its own event, separate from the
            ' extended variant, even though the two share a signature.
            If (Not (Me.getFleetGpsInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getFleetGpsInfoCompleted(Me, New getFleetGpsInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Single-vehicle query identified by vin.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getGpsInfo", RequestNamespace:="http://www.networkcar.com", ResponseNamespace:="http://www.networkcar.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal)>  _
        Public Function getGpsInfo(ByVal username As String, ByVal password As String, ByVal vin As String) As <System.Xml.Serialization.XmlElementAttribute("return")> String
            ' Three positional arguments: username, password and vin.
            Dim results() As Object = Me.Invoke("getGpsInfo", New Object() {username, password, vin})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getGpsInfoAsync(ByVal username As String, ByVal password As String, ByVal vin As String)
            Me.getGpsInfoAsync(username, password, vin, Nothing)
        End Sub
        
        ''' <summary>
        ''' The caller's userState comes back unchanged in the event args, which lets overlapping
        ''' getGpsInfo calls be matched to their results.
        ''' </summary>
        Public Overloads Sub getGpsInfoAsync(ByVal username As String, ByVal password As String, ByVal vin As String, ByVal userState As Object)
            If (Me.getGpsInfoOperationCompleted Is Nothing) Then
                Me.getGpsInfoOperationCompleted = AddressOf Me.OngetGpsInfoOperationCompleted
            End If
            Me.InvokeAsync("getGpsInfo", New Object() {username, password, vin}, Me.getGpsInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OngetGpsInfoOperationCompleted(ByVal arg As Object)
            ' Same dispatch pattern as the other five operations, specialised to
            ' getGpsInfoCompletedEventArgs.
            If (Not (Me.getGpsInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getGpsInfoCompleted(Me, New getGpsInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending async call registered under this userState. Its completion event
        ''' then reports Cancelled, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local: the host must be localhost (ignoring case)
        ''' and the port 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing is rejected before reaching the Uri constructor, which would throw on a null
            ' argument.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed string makes the Uri constructor throw UriFormatException,
            ' so a bad endpoint fails in the constructor or in the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Example: localhost on port 8080 gives true, localhost on port 80 gives false, and
            ' any other host on port 8080 gives false. A URL with no port takes its scheme's
            ' default, such as 80 for http.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Event data for getGpsTrackCompleted, holding the raw result array next to the standard
    ''' error, cancellation and user state.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getGpsTrackCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Kept as the untyped array from the invoke call; only its first element is ever read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend constructor, so only code in this assembly (the proxy's completion callbacks)
        ''' creates instances.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so Result returns a value only after
                ' a successful completion.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for getGpsTrackAdvancedCompleted; its layout matches the other five args classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getGpsTrackAdvancedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result after an error rethrows that error wrapped in another exception;
                ' handlers should check Error or Cancelled first.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for getGpsTrackExtendedCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getGpsTrackExtendedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Casts element zero to String; a missing reply value comes back as Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for getFleetGpsInfoExtendedCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getFleetGpsInfoExtendedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Cancellation also makes this getter throw, not only a failed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for getFleetGpsInfoCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getFleetGpsInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Result is evaluated each time it is read, repeating the exception check before
                ' casting the stored first element.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Event data for getGpsInfoCompleted, the single-vehicle query.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getGpsInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' The same guard as the other Result getters: Error and Cancelled are checked
                ' before results is touched.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
