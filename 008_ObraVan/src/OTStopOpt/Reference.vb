' Data-contract value types exchanged with a stop-optimisation service. Location describes one
' stop: string coordinates, a name, a visit time and a duration in minutes. RouteParameter carries
' a request's start and end locations, optimisation and route-type enums, and an application id.
' Both serialize under the same contract namespace and keep unrecognised incoming members in
' ExtensionData so they survive a round trip. Each setter raises PropertyChanged only when its own
' comparison finds a change. Because both are Structures, assigning one to a variable copies it,
' so changes made through the copy leave the original untouched.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization

Namespace OTStopOpt
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="Location", [Namespace]:="http://schemas.datacontract.org/2004/07/OnTerraStopOpt"),  _
     System.SerializableAttribute()>  _
    Partial Public Structure Location
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Stores members from a received payload that this contract does not declare, so they can
        ''' be written back out unchanged. NonSerialized keeps it out of the Serializable-based
        ''' formatting path.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets streams that lack this member still deserialize under the
        ''' Serializable formatters. A missing string stays Nothing.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LatitudeField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LocationNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private LongitudeField As String
        
        ''' <summary>
        ''' When absent from the payload, this stays at the Integer default of 0.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VisitDurationInMinutesField As Integer
        
        ''' <summary>
        ''' When absent, this stays at the Date default, Date.MinValue.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private VisitTimeField As Date
        
        ''' <summary>
        ''' Hidden from property grids because it only carries unknown payload data.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Latitude() As String
            Get
                Return Me.LatitudeField
            End Get
            Set
                ' ReferenceEquals compares string identity, not content. Assigning an equal string
                ' held in another instance still stores it and raises the event. Assigning Nothing
                ' over Nothing raises nothing.
                If (Object.ReferenceEquals(Me.LatitudeField, value) <> true) Then
                    Me.LatitudeField = value
                    Me.RaisePropertyChanged("Latitude")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property LocationName() As String
            Get
                Return Me.LocationNameField
            End Get
            Set
                ' Uses the same identity test as Latitude, so a rename to identical text in a new
                ' string instance still notifies listeners.
                If (Object.ReferenceEquals(Me.LocationNameField, value) <> true) Then
                    Me.LocationNameField = value
                    Me.RaisePropertyChanged("LocationName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Longitude() As String
            Get
                Return Me.LongitudeField
            End Get
            Set
                ' Longitude is kept as text, so nothing here checks that it parses as a number or
                ' lies within a range.
                If (Object.ReferenceEquals(Me.LongitudeField, value) <> true) Then
                    Me.LongitudeField = value
                    Me.RaisePropertyChanged("Longitude")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VisitDurationInMinutes() As Integer
            Get
                Return Me.VisitDurationInMinutesField
            End Get
            Set
                ' Integer.Equals compares values: setting 30 while 30 is stored raises no event.
                ' Negative and zero durations are stored as given.
                If (Me.VisitDurationInMinutesField.Equals(value) <> true) Then
                    Me.VisitDurationInMinutesField = value
                    Me.RaisePropertyChanged("VisitDurationInMinutes")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property VisitTime() As Date
            Get
                Return Me.VisitTimeField
            End Get
            Set
                ' Date.Equals compares only the tick count and ignores Kind. A UTC and a Local
                ' value with the same ticks count as equal, so neither is stored and the original
                ' Kind stays.
                If (Me.VisitTimeField.Equals(value) <> true) Then
                    Me.VisitTimeField = value
                    Me.RaisePropertyChanged("VisitTime")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Handlers are held inside the structure value, so they travel with each copy of it.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Public, so callers can also raise a notification by hand. With no subscribers,
        ''' RaiseEvent does nothing.
        ''' </summary>
        Public Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Structure
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="RouteParameter", [Namespace]:="http://schemas.datacontract.org/2004/07/OnTerraStopOpt"),  _
     System.SerializableAttribute()>  _
    Partial Public Structure RouteParameter
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Plays the same round-trip role as in Location, preserving request members this contract
        ''' does not know.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private AppIdField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private EndLocationField As String
        
        ''' <summary>
        ''' Enum fields left unset by the payload default to the member whose underlying value is
        ''' zero.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OptimizeTypeField As OptimizeType
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private RouteTypeField As RouteType
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private StartLocationField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property AppId() As String
            Get
                Return Me.AppIdField
            End Get
            Set
                ' Identity comparison again: an equal but distinct AppId string still triggers a
                ' notification.
                If (Object.ReferenceEquals(Me.AppIdField, value) <> true) Then
                    Me.AppIdField = value
                    Me.RaisePropertyChanged("AppId")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property EndLocation() As String
            Get
                Return Me.EndLocationField
            End Get
            Set
                ' EndLocation is free text here; nothing ties it to a Location instance or checks
                ' its format.
                If (Object.ReferenceEquals(Me.EndLocationField, value) <> true) Then
                    Me.EndLocationField = value
                    Me.RaisePropertyChanged("EndLocation")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property OptimizeType() As OptimizeType
            Get
                Return Me.OptimizeTypeField
            End Get
            Set
                ' Enum Equals compares underlying values, so re-assigning the current optimisation
                ' mode is silent.
                If (Me.OptimizeTypeField.Equals(value) <> true) Then
                    Me.OptimizeTypeField = value
                    Me.RaisePropertyChanged("OptimizeType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property RouteType() As RouteType
            Get
                Return Me.RouteTypeField
            End Get
            Set
                ' Follows the same value comparison as OptimizeType; only a different RouteType
                ' member raises the event.
                If (Me.RouteTypeField.Equals(value) <> true) Then
                    Me.RouteTypeField = value
                    Me.RaisePropertyChanged("RouteType")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property StartLocation() As String
            Get
                Return Me.StartLocationField
            End Get
            Set
                ' StartLocation follows the same identity rule as EndLocation, so assigning
                ' Nothing when already Nothing raises no event.
                If (Object.ReferenceEquals(Me.StartLocationField, value) <> true) Then
                    Me.StartLocationField = value
                    Me.RaisePropertyChanged("StartLocation")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Declared separately from Location's event; subscribers to one type's event receive
        ''' nothing from the other.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Passes the structure itself as sender. Because a structure is boxed when passed as
        ''' Object, handlers receive a copy, and changing that sender does not alter the caller's
        ''' value.
        ''' </summary>
        Public Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Structure
    
End Namespace
