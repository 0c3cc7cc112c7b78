' A SOAP client for a remote message service, built on SoapHttpClientProtocol. Each of eight
' operations has a blocking method that posts a document/literal wrapped request and casts the
' first returned value to String. Each also has Async overloads that send the same request without
' blocking and report back through an event. On the async path, an Async overload passes a lazily
' created SendOrPostCallback to the base InvokeAsync, whose completion reaches an
' On...OperationCompleted method that raises the matching ...Completed event with a typed args
' object. The endpoint comes from application settings, and the shadowed Url and
' UseDefaultCredentials properties share one flag that decides when default credentials switched
' on for a localhost endpoint are switched off again.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ClientMessageRef
    
    ''' <summary>
    ''' The binding attribute ties the operations below to the ClientMessageSoap binding, and every
    ''' SoapDocumentMethod attribute uses the same namespace for request and response elements, so
    ''' all messages share one XML namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ClientMessageSoap", [Namespace]:="http://ObdeVik.net/")>  _
    Public Class ClientMessage
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One completion delegate per operation, created on the first async call and reused
        ''' afterwards, so repeated async calls do not allocate a new delegate each time.
        ''' </summary>
        Private RegistrationProfileOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SendMsgOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetMsgOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsCampaignValidOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsAuthorizedExOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsAuthorizedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsEnabledOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsPaidOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while default credentials were turned on by the constructor's localhost rule;
        ''' any assignment through the public UseDefaultCredentials property, or a non-local
        ''' starting URL, makes it true and stops the Url setter from changing credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Order matters: Url is set first, then credentials are decided from that URL, and the
        ''' flag is written last.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Goes through the shadowing Url setter, but the base URL is not yet local at this
            ' point, so the setter only stores the value.
            Me.Url = Global.ObraVan.My.MySettings.Default.ObraVan_localhost_SendMessage
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must follow the previous line, because the UseDefaultCredentials setter just
                ' forced the flag to true; resetting it marks the credentials as automatic so a
                ' later non-local Url can undo them.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local starting URL counts as an explicit choice, so later Url changes
                ' never touch credentials for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so a URL change can also undo automatic credentials; code that
        ''' reaches the base class property directly bypasses this logic.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays false; going through the
                    ' shadowed setter would mark the credentials as explicitly chosen.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any write here counts as the caller's own choice, after which Url changes no longer
        ''' adjust credentials.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event is raised only for calls started through the matching Async overload, never
        ''' by the blocking methods.
        ''' </summary>
        Public Event RegistrationProfileCompleted As RegistrationProfileCompletedEventHandler
        
        Public Event SendMsgCompleted As SendMsgCompletedEventHandler
        
        Public Event GetMsgCompleted As GetMsgCompletedEventHandler
        
        Public Event IsCampaignValidCompleted As IsCampaignValidCompletedEventHandler
        
        Public Event IsAuthorizedExCompleted As IsAuthorizedExCompletedEventHandler
        
        Public Event IsAuthorizedCompleted As IsAuthorizedCompletedEventHandler
        
        Public Event IsEnabledCompleted As IsEnabledCompletedEventHandler
        
        Public Event IsPaidCompleted As IsPaidCompletedEventHandler
        
        ''' <summary>
        ''' The SOAPAction and the request element name must match the service's contract; renaming
        ''' the method string passed to Invoke without updating this attribute breaks the call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/RegistrationProfile", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RegistrationProfile(ByVal dbid As System.Guid, ByVal jstr As String) As String
            ' Invoke blocks until the response arrives, serializes the arguments in array order as
            ' child elements, and throws a SoapException for a SOAP fault or a WebException for
            ' transport failures.
            Dim results() As Object = Me.Invoke("RegistrationProfile", New Object() {dbid, jstr})
            ' Element 0 holds the operation's return value; if the server sends no value or nil,
            ' CType yields Nothing rather than an empty string.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as the user state, so this call cannot be told apart from other stateless
        ''' calls when cancelling or in the completed handler.
        ''' </summary>
        Public Overloads Sub RegistrationProfileAsync(ByVal dbid As System.Guid, ByVal jstr As String)
            Me.RegistrationProfileAsync(dbid, jstr, Nothing)
        End Sub
        
        ''' <summary>
        ''' userState travels unchanged to the completed event and is the key CancelAsync uses to
        ''' find this call.
        ''' </summary>
        Public Overloads Sub RegistrationProfileAsync(ByVal dbid As System.Guid, ByVal jstr As String, ByVal userState As Object)
            ' Lazy creation; the check is not locked, so two threads starting the first call
            ' together may each create a delegate, which is harmless because both point to the
            ' same method.
            If (Me.RegistrationProfileOperationCompleted Is Nothing) Then
                Me.RegistrationProfileOperationCompleted = AddressOf Me.OnRegistrationProfileOperationCompleted
            End If
            ' Returns at once; the base class later invokes the callback through the
            ' synchronization context that was current when this call started, so UI handlers run
            ' on the calling thread.
            Me.InvokeAsync("RegistrationProfile", New Object() {dbid, jstr}, Me.RegistrationProfileOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the base class's untyped completion argument into the operation-specific event
        ''' args.
        ''' </summary>
        Private Sub OnRegistrationProfileOperationCompleted(ByVal arg As Object)
            ' Tests the event's backing delegate so nothing is built when no handler is attached;
            ' results are then silently dropped.
            If (Not (Me.RegistrationProfileCompletedEvent) Is Nothing) Then
                ' The cast relies on the base class always passing InvokeCompletedEventArgs to
                ' this callback.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error and Cancelled are forwarded rather than thrown here; a failure surfaces
                ' only when a handler reads Result.
                RaiseEvent RegistrationProfileCompleted(Me, New RegistrationProfileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes two GUIDs plus a string payload, unlike the other operations, which take the
        ''' database GUID and at most one more value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/SendMsg", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendMsg(ByVal dbid As System.Guid, ByVal msgid As System.Guid, ByVal jstr As String) As String
            ' Argument order must match the service's parameter order: dbid, msgid, then jstr.
            Dim results() As Object = Me.Invoke("SendMsg", New Object() {dbid, msgid, jstr})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub SendMsgAsync(ByVal dbid As System.Guid, ByVal msgid As System.Guid, ByVal jstr As String)
            Me.SendMsgAsync(dbid, msgid, jstr, Nothing)
        End Sub
        
        Public Overloads Sub SendMsgAsync(ByVal dbid As System.Guid, ByVal msgid As System.Guid, ByVal jstr As String, ByVal userState As Object)
            If (Me.SendMsgOperationCompleted Is Nothing) Then
                Me.SendMsgOperationCompleted = AddressOf Me.OnSendMsgOperationCompleted
            End If
            Me.InvokeAsync("SendMsg", New Object() {dbid, msgid, jstr}, Me.SendMsgOperationCompleted, userState)
        End Sub
        
        Private Sub OnSendMsgOperationCompleted(ByVal arg As Object)
            If (Not (Me.SendMsgCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendMsgCompleted(Me, New SendMsgCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/GetMsg", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetMsg(ByVal dbid As System.Guid, ByVal utcDateOrNewer As Date) As String
            Dim results() As Object = Me.Invoke("GetMsg", New Object() {dbid, utcDateOrNewer})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetMsgAsync(ByVal dbid As System.Guid, ByVal utcDateOrNewer As Date)
            Me.GetMsgAsync(dbid, utcDateOrNewer, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy delegate and InvokeAsync pattern as the other operations, keyed to the GetMsg
        ''' completion field.
        ''' </summary>
        Public Overloads Sub GetMsgAsync(ByVal dbid As System.Guid, ByVal utcDateOrNewer As Date, ByVal userState As Object)
            If (Me.GetMsgOperationCompleted Is Nothing) Then
                Me.GetMsgOperationCompleted = AddressOf Me.OnGetMsgOperationCompleted
            End If
            Me.InvokeAsync("GetMsg", New Object() {dbid, utcDateOrNewer}, Me.GetMsgOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetMsgOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetMsgCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetMsgCompleted(Me, New GetMsgCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a String rather than a Boolean; callers must interpret the text the service
        ''' sends.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/IsCampaignValid", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsCampaignValid(ByVal dbid As System.Guid) As String
            Dim results() As Object = Me.Invoke("IsCampaignValid", New Object() {dbid})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub IsCampaignValidAsync(ByVal dbid As System.Guid)
            Me.IsCampaignValidAsync(dbid, Nothing)
        End Sub
        
        Public Overloads Sub IsCampaignValidAsync(ByVal dbid As System.Guid, ByVal userState As Object)
            If (Me.IsCampaignValidOperationCompleted Is Nothing) Then
                Me.IsCampaignValidOperationCompleted = AddressOf Me.OnIsCampaignValidOperationCompleted
            End If
            Me.InvokeAsync("IsCampaignValid", New Object() {dbid}, Me.IsCampaignValidOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises IsCampaignValidCompleted only when a handler is attached, wrapping results,
        ''' error, cancel flag and user state.
        ''' </summary>
        Private Sub OnIsCampaignValidOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsCampaignValidCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsCampaignValidCompleted(Me, New IsCampaignValidCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Differs from IsAuthorized only in operation name; both send just the GUID and return a
        ''' string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/IsAuthorizedEx", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsAuthorizedEx(ByVal dbid As System.Guid) As String
            Dim results() As Object = Me.Invoke("IsAuthorizedEx", New Object() {dbid})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub IsAuthorizedExAsync(ByVal dbid As System.Guid)
            Me.IsAuthorizedExAsync(dbid, Nothing)
        End Sub
        
        Public Overloads Sub IsAuthorizedExAsync(ByVal dbid As System.Guid, ByVal userState As Object)
            If (Me.IsAuthorizedExOperationCompleted Is Nothing) Then
                Me.IsAuthorizedExOperationCompleted = AddressOf Me.OnIsAuthorizedExOperationCompleted
            End If
            Me.InvokeAsync("IsAuthorizedEx", New Object() {dbid}, Me.IsAuthorizedExOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsAuthorizedExOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsAuthorizedExCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsAuthorizedExCompleted(Me, New IsAuthorizedExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends only dbid; the returned string is not parsed here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/IsAuthorized", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsAuthorized(ByVal dbid As System.Guid) As String
            Dim results() As Object = Me.Invoke("IsAuthorized", New Object() {dbid})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub IsAuthorizedAsync(ByVal dbid As System.Guid)
            Me.IsAuthorizedAsync(dbid, Nothing)
        End Sub
        
        Public Overloads Sub IsAuthorizedAsync(ByVal dbid As System.Guid, ByVal userState As Object)
            If (Me.IsAuthorizedOperationCompleted Is Nothing) Then
                Me.IsAuthorizedOperationCompleted = AddressOf Me.OnIsAuthorizedOperationCompleted
            End If
            Me.InvokeAsync("IsAuthorized", New Object() {dbid}, Me.IsAuthorizedOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsAuthorizedOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsAuthorizedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsAuthorizedCompleted(Me, New IsAuthorizedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as the other single-GUID checks; a fault raises an exception from the
        ''' blocking call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/IsEnabled", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsEnabled(ByVal dbid As System.Guid) As String
            Dim results() As Object = Me.Invoke("IsEnabled", New Object() {dbid})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub IsEnabledAsync(ByVal dbid As System.Guid)
            Me.IsEnabledAsync(dbid, Nothing)
        End Sub
        
        Public Overloads Sub IsEnabledAsync(ByVal dbid As System.Guid, ByVal userState As Object)
            If (Me.IsEnabledOperationCompleted Is Nothing) Then
                Me.IsEnabledOperationCompleted = AddressOf Me.OnIsEnabledOperationCompleted
            End If
            Me.InvokeAsync("IsEnabled", New Object() {dbid}, Me.IsEnabledOperationCompleted, userState)
        End Sub
        
        Private Sub OnIsEnabledOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsEnabledCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsEnabledCompleted(Me, New IsEnabledCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Like the other checks, the answer arrives as a string, so any yes/no meaning is decided
        ''' by the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/IsPaid", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsPaid(ByVal dbid As System.Guid) As String
            Dim results() As Object = Me.Invoke("IsPaid", New Object() {dbid})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub IsPaidAsync(ByVal dbid As System.Guid)
            Me.IsPaidAsync(dbid, Nothing)
        End Sub
        
        Public Overloads Sub IsPaidAsync(ByVal dbid As System.Guid, ByVal userState As Object)
            If (Me.IsPaidOperationCompleted Is Nothing) Then
                Me.IsPaidOperationCompleted = AddressOf Me.OnIsPaidOperationCompleted
            End If
            ' Shares the base class's pending-call tracking with every other async call on this
            ' instance, so the same userState should not be reused for two calls still running.
            Me.InvokeAsync("IsPaid", New Object() {dbid}, Me.IsPaidOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Builds IsPaidCompletedEventArgs from the InvokeCompletedEventArgs fields and raises
        ''' IsPaidCompleted.
        ''' </summary>
        Private Sub OnIsPaidOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsPaidCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsPaidCompleted(Me, New IsPaidCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which cancels the pending call started with this same
        ''' userState; the completed event still fires with Cancelled set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as a local development endpoint: true only for host
        ''' localhost (any letter case) on port 1024 or above.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Is String.Empty compares references, so only the shared empty instance is caught
            ' here; other empty strings reach the Uri constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws UriFormatException for a relative or malformed string, so
            ' a bad settings value fails the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Completed-event payload for RegistrationProfile; the other args classes below follow the
    ''' same pattern.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RegistrationProfileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw result array from the SOAP call; element 0 is the returned string.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend so only code in this assembly, such as the client's completion callback, can
        ''' create it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result on a failed or cancelled call throws instead of returning a value.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                ' Throws InvalidOperationException if the call was cancelled, or a
                ' TargetInvocationException wrapping Error if it failed, so the cast below runs
                ' only on success.
                Me.RaiseExceptionIfNecessary
                ' Same cast as the blocking method; a missing or nil value comes back as Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern for SendMsg: Result rethrows the error or cancellation before returning element
    ''' 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SendMsgCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern for GetMsg; handlers should check Error or Cancelled first to avoid the
    ''' exception from Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetMsgCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern for IsCampaignValid, holding the raw result array until Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IsCampaignValidCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
End Namespace
