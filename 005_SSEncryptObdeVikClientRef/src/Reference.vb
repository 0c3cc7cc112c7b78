' Wraps six remote SOAP operations in a client class built on SoapHttpClientProtocol, so callers
' can run each one synchronously or asynchronously. A synchronous call packs its arguments into an
' object array in parameter order, passes it to Invoke with the operation name, and casts the
' first returned element to the declared return type. An asynchronous call sends the same array
' through InvokeAsync with a completion callback created on first use. That callback wraps the
' outcome in an operation-specific event-args object whose Result rethrows any error or
' cancellation before casting. The class also records whether UseDefaultCredentials was chosen by
' the caller, so that moving Url away from a local endpoint can switch default credentials off.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="ClientSoap", [Namespace]:="http://ObdeVik.net/")>  _
Public Class Client
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Completion callbacks, one per async operation, each created on the first call of that
    ''' operation and reused afterwards; each points to the matching On...OperationCompleted method.
    ''' </summary>
    Private GetInfoOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetLicensingExAOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetLicensingExOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetLicensingOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetHppPaymentsOperationCompleted As System.Threading.SendOrPostCallback
    
    Private GetMSIdsOperationCompleted As System.Threading.SendOrPostCallback
    
    ''' <summary>
    ''' True once the caller has set UseDefaultCredentials, or when the starting URL is not local.
    ''' While it is false, the Url setter may turn default credentials off by itself when leaving a
    ''' local endpoint.
    ''' </summary>
    Private useDefaultCredentialsSetExplicitly As Boolean
    
    '''<remarks/>
    Public Sub New()
        MyBase.New
        ' Goes through the shadowed Url setter, whose credential reset fires only when the
        ' previous base URL was local.
        Me.Url = My.MySettings.Default.SSEncrypt_ObdeVikClientRef_Client
        ' A localhost endpoint on port 1024 or above gets default credentials automatically,
        ' without the caller asking for them.
        If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
            Me.UseDefaultCredentials = true
            ' The assignment above runs the shadowed setter, which marks the flag true, so it must
            ' be reset to false afterwards; swapping these two lines would leave the flag true and
            ' stop a later switch to a remote URL from undoing the automatic credentials.
            Me.useDefaultCredentialsSetExplicitly = false
        Else
            ' For a non-local endpoint the current credential setting counts as deliberate, so
            ' later Url changes leave it alone.
            Me.useDefaultCredentialsSetExplicitly = true
        End If
    End Sub
    
    ''' <summary>
    ''' Shadows the base Url to undo automatic credentials. For example, with the flag false, moving
    ''' from localhost port 8080 to a remote host turns default credentials off, while moving from
    ''' localhost port 8080 to localhost port 9090 leaves them on.
    ''' </summary>
    Public Shadows Property Url() As String
        Get
            Return MyBase.Url
        End Get
        Set
            If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                        AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                        AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                ' Writes the base property directly so the explicit flag stays false, which
                ' writing through the shadowed property would not do.
                MyBase.UseDefaultCredentials = false
            End If
            ' The new URL is stored after the check, because the check must compare the old base
            ' URL with the incoming value.
            MyBase.Url = value
        End Set
    End Property
    
    ''' <summary>
    ''' Shadows the base property so that any assignment by a caller marks the choice as explicit,
    ''' which stops the Url setter from overriding it later.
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
    
    '''<remarks/>
    Public Event GetInfoCompleted As GetInfoCompletedEventHandler
    
    '''<remarks/>
    Public Event GetLicensingExACompleted As GetLicensingExACompletedEventHandler
    
    '''<remarks/>
    Public Event GetLicensingExCompleted As GetLicensingExCompletedEventHandler
    
    '''<remarks/>
    Public Event GetLicensingCompleted As GetLicensingCompletedEventHandler
    
    '''<remarks/>
    Public Event GetHppPaymentsCompleted As GetHppPaymentsCompletedEventHandler
    
    '''<remarks/>
    Public Event GetMSIdsCompleted As GetMSIdsCompletedEventHandler
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/GetInfo", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetInfo(ByVal dbid As System.Guid, ByVal jstr As String) As String
        ' Sends the GUID and the string as the request's two parameters in declared order. The
        ' call blocks until the reply arrives, and a SOAP fault or transport failure surfaces as
        ' an exception from Invoke. Element 0 of the result array is the single return value.
        Dim results() As Object = Me.Invoke("GetInfo", New Object() {dbid, jstr})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetInfoAsync(ByVal dbid As System.Guid, ByVal jstr As String)
        ' Passes Nothing as user state, so completion events for calls made through this overload
        ' carry no token that tells them apart.
        Me.GetInfoAsync(dbid, jstr, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetInfoAsync(ByVal dbid As System.Guid, ByVal jstr As String, ByVal userState As Object)
        ' The delegate is built once per client instance and reused for every later GetInfo call.
        If (Me.GetInfoOperationCompleted Is Nothing) Then
            Me.GetInfoOperationCompleted = AddressOf Me.OnGetInfoOperationCompleted
        End If
        ' Starts the request without blocking. The userState given here comes back in the event
        ' args and is the key CancelAsync uses to find this call.
        Me.InvokeAsync("GetInfo", New Object() {dbid, jstr}, Me.GetInfoOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetInfoOperationCompleted(ByVal arg As Object)
        ' Raises the event only if at least one handler is attached; otherwise the completion,
        ' including any error, goes unreported.
        If (Not (Me.GetInfoCompletedEvent) Is Nothing) Then
            ' The library passes an InvokeCompletedEventArgs as the untyped argument; its Results,
            ' Error, Cancelled and UserState are copied into the typed event args.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetInfoCompleted(Me, New GetInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/GetLicensingExA", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetLicensingExA(ByVal dbid As System.Guid, ByVal jstr As String) As String
        ' Same request shape as GetInfo: GUID first, then the string, with element 0 of the reply
        ' returned as a string.
        Dim results() As Object = Me.Invoke("GetLicensingExA", New Object() {dbid, jstr})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetLicensingExAAsync(ByVal dbid As System.Guid, ByVal jstr As String)
        ' Forwards with Nothing as user state.
        Me.GetLicensingExAAsync(dbid, jstr, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetLicensingExAAsync(ByVal dbid As System.Guid, ByVal jstr As String, ByVal userState As Object)
        ' Lazily binds the callback to OnGetLicensingExAOperationCompleted, as the other
        ' operations do.
        If (Me.GetLicensingExAOperationCompleted Is Nothing) Then
            Me.GetLicensingExAOperationCompleted = AddressOf Me.OnGetLicensingExAOperationCompleted
        End If
        ' The operation name passed here must match the one in the SoapDocumentMethod attribute
        ' above for the request to reach the right service method.
        Me.InvokeAsync("GetLicensingExA", New Object() {dbid, jstr}, Me.GetLicensingExAOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetLicensingExAOperationCompleted(ByVal arg As Object)
        ' Skips building event args when no handler is attached.
        If (Not (Me.GetLicensingExACompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetLicensingExACompleted(Me, New GetLicensingExACompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/GetLicensingEx", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetLicensingEx(ByVal dbid As System.Guid, ByVal jstr As String) As String
        ' Sends the GUID, then the string, and casts element 0 of the reply to a string.
        Dim results() As Object = Me.Invoke("GetLicensingEx", New Object() {dbid, jstr})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetLicensingExAsync(ByVal dbid As System.Guid, ByVal jstr As String)
        ' Forwards with Nothing as user state.
        Me.GetLicensingExAsync(dbid, jstr, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetLicensingExAsync(ByVal dbid As System.Guid, ByVal jstr As String, ByVal userState As Object)
        ' Creates the callback once, then reuses it for later GetLicensingEx calls.
        If (Me.GetLicensingExOperationCompleted Is Nothing) Then
            Me.GetLicensingExOperationCompleted = AddressOf Me.OnGetLicensingExOperationCompleted
        End If
        ' Non-blocking. Completion arrives through OnGetLicensingExOperationCompleted.
        Me.InvokeAsync("GetLicensingEx", New Object() {dbid, jstr}, Me.GetLicensingExOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetLicensingExOperationCompleted(ByVal arg As Object)
        ' Raises GetLicensingExCompleted only when a handler is attached.
        If (Not (Me.GetLicensingExCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetLicensingExCompleted(Me, New GetLicensingExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/GetLicensing", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetLicensing(ByVal dbid As System.Guid) As String
        ' Sends only the GUID, so this request carries a single parameter.
        Dim results() As Object = Me.Invoke("GetLicensing", New Object() {dbid})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetLicensingAsync(ByVal dbid As System.Guid)
        ' Forwards with Nothing as user state.
        Me.GetLicensingAsync(dbid, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetLicensingAsync(ByVal dbid As System.Guid, ByVal userState As Object)
        If (Me.GetLicensingOperationCompleted Is Nothing) Then
            Me.GetLicensingOperationCompleted = AddressOf Me.OnGetLicensingOperationCompleted
        End If
        ' The one-element argument array must match the single GUID parameter of the synchronous
        ' form.
        Me.InvokeAsync("GetLicensing", New Object() {dbid}, Me.GetLicensingOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetLicensingOperationCompleted(ByVal arg As Object)
        ' Raises GetLicensingCompleted only when a handler is attached.
        If (Not (Me.GetLicensingCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetLicensingCompleted(Me, New GetLicensingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/GetHppPayments", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetHppPayments(ByVal dbid As System.Guid, ByVal merchid As String, ByVal utcdate As Date) As String
        ' Sends the GUID, the string and the date as three parameters in that order; reordering
        ' the array would send values under the wrong parameter names.
        Dim results() As Object = Me.Invoke("GetHppPayments", New Object() {dbid, merchid, utcdate})
        Return CType(results(0),String)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetHppPaymentsAsync(ByVal dbid As System.Guid, ByVal merchid As String, ByVal utcdate As Date)
        ' Forwards with Nothing as user state.
        Me.GetHppPaymentsAsync(dbid, merchid, utcdate, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetHppPaymentsAsync(ByVal dbid As System.Guid, ByVal merchid As String, ByVal utcdate As Date, ByVal userState As Object)
        If (Me.GetHppPaymentsOperationCompleted Is Nothing) Then
            Me.GetHppPaymentsOperationCompleted = AddressOf Me.OnGetHppPaymentsOperationCompleted
        End If
        ' Uses the same three-element argument order as the synchronous GetHppPayments.
        Me.InvokeAsync("GetHppPayments", New Object() {dbid, merchid, utcdate}, Me.GetHppPaymentsOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetHppPaymentsOperationCompleted(ByVal arg As Object)
        ' Raises GetHppPaymentsCompleted only when a handler is attached.
        If (Not (Me.GetHppPaymentsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetHppPaymentsCompleted(Me, New GetHppPaymentsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ObdeVik.net/GetMSIds", RequestNamespace:="http://ObdeVik.net/", ResponseNamespace:="http://ObdeVik.net/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
    Public Function GetMSIds(ByVal callerId As System.Guid, ByVal dbid As System.Guid, ByVal hash As String) As ValueTupleOfStringStringString
        ' Sends two GUIDs and a string. The reply is deserialized into
        ' ValueTupleOfStringStringString, whose Item1, Item2 and Item3 properties hold the three
        ' returned strings.
        Dim results() As Object = Me.Invoke("GetMSIds", New Object() {callerId, dbid, hash})
        Return CType(results(0),ValueTupleOfStringStringString)
    End Function
    
    '''<remarks/>
    Public Overloads Sub GetMSIdsAsync(ByVal callerId As System.Guid, ByVal dbid As System.Guid, ByVal hash As String)
        ' Forwards with Nothing as user state.
        Me.GetMSIdsAsync(callerId, dbid, hash, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub GetMSIdsAsync(ByVal callerId As System.Guid, ByVal dbid As System.Guid, ByVal hash As String, ByVal userState As Object)
        If (Me.GetMSIdsOperationCompleted Is Nothing) Then
            Me.GetMSIdsOperationCompleted = AddressOf Me.OnGetMSIdsOperationCompleted
        End If
        ' Keeps callerId before dbid, matching the synchronous form; both are GUIDs, so swapping
        ' them would still compile but send each value as the other parameter.
        Me.InvokeAsync("GetMSIds", New Object() {callerId, dbid, hash}, Me.GetMSIdsOperationCompleted, userState)
    End Sub
    
    Private Sub OnGetMSIdsOperationCompleted(ByVal arg As Object)
        ' Raises GetMSIdsCompleted only when a handler is attached.
        If (Not (Me.GetMSIdsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetMSIdsCompleted(Me, New GetMSIdsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        ' Cancels the pending async call registered under this userState. Its completion event
        ' then reports Cancelled as true, and reading Result throws.
        MyBase.CancelAsync(userState)
    End Sub
    
    Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
        ' Nothing and the empty string count as non-local and never reach the Uri constructor.
        If ((url Is Nothing)  _
                    OrElse (url Is String.Empty)) Then
            Return false
        End If
        ' A relative or malformed URL makes the Uri constructor throw, so such a value raises an
        ' exception here rather than returning false.
        Dim wsUri As System.Uri = New System.Uri(url)
        If ((wsUri.Port >= 1024)  _
                    AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
            Return true
        End If
        Return false
    End Function
End Class

'''<remarks/>
<System.SerializableAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://ObdeVik.net/")>  _
Public Class ValueTupleOfStringStringString
    
    ''' <summary>
    ''' Backing fields for the three serialized properties. Each stays Nothing if the reply lacks
    ''' its element, so callers of GetMSIds should expect any item to be Nothing.
    ''' </summary>
    Private item1Field As String
    
    Private item2Field As String
    
    Private item3Field As String
    
    '''<remarks/>
    Public Property Item1() As String
        Get
            Return Me.item1Field
        End Get
        Set
            Me.item1Field = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Item2() As String
        Get
            Return Me.item2Field
        End Get
        Set
            Me.item2Field = value
        End Set
    End Property
    
    '''<remarks/>
    Public Property Item3() As String
        Get
            Return Me.item3Field
        End Get
        Set
            Me.item3Field = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetInfoCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Raw reply array from the completed call; index 0 holds the operation's return value when the
    ''' call succeeded.
    ''' </summary>
    Private results() As Object
    
    ''' <summary>
    ''' Friend, so outside code cannot build these with its own results. Exception, cancelled and
    ''' userState go to the base class, which Result relies on.
    ''' </summary>
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Throws the call's error wrapped in a TargetInvocationException, or an
            ' InvalidOperationException if the call was cancelled, before the result array is
            ' read, since after a failure it may hold no value.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetLicensingExACompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Reply array for GetLicensingExA; only element 0 is read.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        ' Stores the array as given, without copying it.
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Rethrows a failure or cancellation before the cast, so a handler sees the error only
            ' when it reads Result.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetLicensingExCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Reply array for GetLicensingEx; only element 0 is read.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Rethrows a failure or cancellation before element 0 is cast to a string.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetLicensingCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Reply array for GetLicensing; element 0 is the returned string.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' On a cancelled call this throws instead of returning a value, so handlers should
            ' check Cancelled first.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetHppPaymentsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Reply array for GetHppPayments; element 0 is the returned string.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As String
        Get
            ' Rethrows any error from the call before reading the reply.
            Me.RaiseExceptionIfNecessary
            Return CType(Me.results(0),String)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code")>  _
Public Class GetMSIdsCompletedEventArgs
    Inherits System.ComponentModel.AsyncCompletedEventArgs
    
    ''' <summary>
    ''' Reply array for GetMSIds; element 0 is the deserialized three-string result object.
    ''' </summary>
    Private results() As Object
    
    Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
        MyBase.New(exception, cancelled, userState)
        Me.results = results
    End Sub
    
    '''<remarks/>
    Public ReadOnly Property Result() As ValueTupleOfStringStringString
        Get
            ' Rethrows a failure or cancellation before the cast, matching the other event-args
            ' classes.
            Me.RaiseExceptionIfNecessary
            ' Returns the same object the deserializer produced; Result does not copy it.
            Return CType(Me.results(0),ValueTupleOfStringStringString)
        End Get
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub GetInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetInfoCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub GetLicensingExACompletedEventHandler(ByVal sender As Object, ByVal e As GetLicensingExACompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub GetLicensingExCompletedEventHandler(ByVal sender As Object, ByVal e As GetLicensingExCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub GetLicensingCompletedEventHandler(ByVal sender As Object, ByVal e As GetLicensingCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub GetHppPaymentsCompletedEventHandler(ByVal sender As Object, ByVal e As GetHppPaymentsCompletedEventArgs)

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")>  _
Public Delegate Sub GetMSIdsCompletedEventHandler(ByVal sender As Object, ByVal e As GetMSIdsCompletedEventArgs)
