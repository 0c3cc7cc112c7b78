' Defines the client side of a stop-optimization web service: a RouteOutput result type that
' DataContractSerializer reads and writes, and a client class that forwards each of three
' operations to a channel held by ClientBase. A caller builds the client with one of its
' constructors, then calls GetStopOpt, GetOptimizedRoute or GetStopOptString, and gets back either
' a RouteOutput or a plain string. The client keeps no state between calls apart from the channel
' the base class manages. RouteOutput raises PropertyChanged from any setter that detects a
' change, so a bound view can follow results as they are assigned.
Namespace OTStopOpt
    
    ''' <summary>
    ''' Wire names come from the attribute's Name, not from the VB class name, so renaming the class
    ''' leaves the XML unchanged. Each DataMember here gives no Name, so renaming a property changes
    ''' its element name and breaks matching with the service.
    ''' </summary>
    <System.Serializable(),  _
     System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://schemas.datacontract.org/2004/07/OnTerraStopOpt", Name:="RouteOutput")>  _
    Public Class RouteOutput
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds XML elements the serializer could not map to a member, so they are written back
        ''' out if this object is sent again. NonSerialized keeps this field out of the legacy
        ''' binary format.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets legacy binary deserialization accept a stream that lacks this field;
        ''' a missing ErrorCode then stays 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ErrorCodeField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OutputLocationsField() As Location
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OutputMessageField As String
        
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ErrorCode() As Integer
            Get
                Return Me.ErrorCodeField
            End Get
            Set
                ' Compares values, so assigning the current code again raises no event; for
                ' example, assigning 0 to a fresh object raises nothing.
                If (Me.ErrorCodeField.Equals(value) <> true) Then
                    Me.ErrorCodeField = value
                    Me.RaisePropertyChanged("ErrorCode")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property OutputLocations() As Location()
            Get
                Return Me.OutputLocationsField
            End Get
            Set
                ' Compares references, not contents. If elements of the stored array are edited
                ' and that same array is assigned again, no event is raised, while a new array
                ' with equal elements does raise PropertyChanged.
                If (Object.ReferenceEquals(Me.OutputLocationsField, value) <> true) Then
                    Me.OutputLocationsField = value
                    Me.RaisePropertyChanged("OutputLocations")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property OutputMessage() As String
            Get
                Return Me.OutputMessageField
            End Get
            Set
                ' A different String instance holding the same text still raises the event, while
                ' assigning Nothing over Nothing does not.
                If (Object.ReferenceEquals(Me.OutputMessageField, value) <> true) Then
                    Me.OutputMessageField = value
                    Me.RaisePropertyChanged("OutputMessage")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent does nothing when no handler is attached, so the setters need no null
            ' check before calling this.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Every operation goes through MyBase.Channel, which ClientBase opens on first use from the
    ''' binding and address given to the constructor. Communication errors and service faults reach
    ''' the caller unchanged, because no method here catches them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class OnTerraStopOptClient
        Inherits System.ServiceModel.ClientBase(Of Global.ObraVan.OTStopOpt.IOnTerraStopOpt)
        Implements Global.ObraVan.OTStopOpt.IOnTerraStopOpt
        
        ''' <summary>
        ''' Uses the configured client endpoint for this contract. If the configuration holds no
        ''' such endpoint, or more than one, construction fails.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' remoteAddress replaces the address from the named endpoint configuration, while the
        ''' binding still comes from that configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file, because both the binding and the address are supplied in
        ''' code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Function GetStopOpt(ByVal Locations() As Global.ObraVan.OTStopOpt.Location, ByVal Parameters As RouteParameter) As Global.ObraVan.OTStopOpt.RouteOutput Implements Global.ObraVan.OTStopOpt.IOnTerraStopOpt.GetStopOpt
            ' Sends the structured location array and the parameters in one request and returns
            ' the service's RouteOutput as received.
            Return MyBase.Channel.GetStopOpt(Locations, Parameters)
        End Function
        
        Public Function GetStopOptString(ByVal Locations As String, ByVal AppId As String, ByVal RouteType As Integer, ByVal StartLocation As String, ByVal EndLocation As String) As String Implements Global.ObraVan.OTStopOpt.IOnTerraStopOpt.GetStopOptString
            ' Takes the same primitive arguments as GetOptimizedRoute below, but the reply is a
            ' raw string that the caller must interpret itself.
            Return MyBase.Channel.GetStopOptString(Locations, AppId, RouteType, StartLocation, EndLocation)
        End Function
        
        Public Function GetOptimizedRoute(ByVal Locations As String, ByVal AppId As String, ByVal RouteType As Integer, ByVal StartLocation As String, ByVal EndLocation As String) As Global.ObraVan.OTStopOpt.RouteOutput Implements Global.ObraVan.OTStopOpt.IOnTerraStopOpt.GetOptimizedRoute
            Return MyBase.Channel.GetOptimizedRoute(Locations, AppId, RouteType, StartLocation, EndLocation)
        End Function
    End Class
    
End Namespace
