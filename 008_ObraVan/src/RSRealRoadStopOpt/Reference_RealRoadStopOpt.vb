' Defines the data contracts exchanged with a stop-optimization service, all under one XML
' contract namespace. Location and RouteParameter describe a request. RouteOutput and
' RouteOutputWithRouteDetails carry the result, and the latter adds an array of RouteLeg records,
' each with names and coordinates for both ends plus drive figures. Location, RouteParameter and
' RouteLeg are Structures, so every assignment or array read copies them, whereas the two output
' classes are shared by reference. Each type keeps unmatched XML in ExtensionData and raises
' PropertyChanged from setters that compare value-typed members with Equals and strings and arrays
' by reference.
Namespace RSRealRoadStopOpt
	
	''' <summary>
	''' As a Structure, each assignment copies all fields, so setting a property on a copy changes
	''' only that copy, not the original. Copies include values returned by another property and For
	''' Each iteration variables. To change an element of a Location array, write to it by index.
	''' </summary>
	<System.Serializable(),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
	 System.Runtime.Serialization.DataContractAttribute(Name:="Location", [Namespace]:="http://schemas.datacontract.org/2004/07/OnTerraStopOpt")>  _
	Public Structure Location
		Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
		
		''' <summary>
		''' Keeps elements the serializer could not match, so a Location read from the service and
		''' sent back still carries them.
		''' </summary>
		<System.NonSerializedAttribute()>  _
		Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
		
		''' <summary>
		''' Coordinates travel as text. Nothing here parses or validates them, so the caller must
		''' produce whatever format the service accepts.
		''' </summary>
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private LatitudeField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private LocationNameField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private LongitudeField As String
		
		''' <summary>
		''' Stays 0 when the element is absent from the message or was never assigned.
		''' </summary>
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private VisitDurationInMinutesField As Integer
		
		''' <summary>
		''' An unset VisitTime holds Date.MinValue (year 1), not Nothing, because Date is a value
		''' type. A caller therefore cannot tell "not sent" apart from that value.
		''' </summary>
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private VisitTimeField As Date
		
		Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
			Get
				Return Me.extensionDataField
			End Get
			Set
				Me.extensionDataField = value
			End Set
		End Property
		
		''' <summary>
		''' Because DataMember gives no Name, the property name becomes the XML element name, so
		''' renaming Latitude changes what the service receives. With no Order given, members are
		''' written in alphabetical order, so moving the declarations does not change the XML.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property Latitude() As String
			Get
				Return Me.LatitudeField
			End Get
			Set
				' Compares references: the same text in a new String instance still raises
				' PropertyChanged.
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
				' Compares values with Integer.Equals. Setting 15 twice in a row raises one event,
				' on the first assignment only.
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
				' Date.Equals compares ticks only, so a value that differs from the stored one
				' only in Kind counts as unchanged and raises nothing.
				If (Me.VisitTimeField.Equals(value) <> true) Then
					Me.VisitTimeField = value
					Me.RaisePropertyChanged("VisitTime")
				End If
			End Set
		End Property
		
		''' <summary>
		''' The handler list behind this event lives inside the structure and is copied with it.
		''' Handlers added before a copy is made stay attached to both copies; handlers added
		''' afterwards stay only on the copy they were added to.
		''' </summary>
		Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		''' <summary>
		''' This is Public rather than Protected because a Structure cannot declare Protected
		''' members. As a result, any code can raise PropertyChanged with any property name.
		''' </summary>
		Public Sub RaisePropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End Sub
	End Structure
	
	''' <summary>
	''' Bundles the options sent alongside a location list: an application id, start and end
	''' locations as text, and two enum choices. When an enum choice is never assigned or absent
	''' from the message, it holds the value 0 of its type.
	''' </summary>
	<System.Serializable(),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
	 System.Runtime.Serialization.DataContractAttribute(Name:="RouteParameter", [Namespace]:="http://schemas.datacontract.org/2004/07/OnTerraStopOpt")>  _
	Public Structure RouteParameter
		Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
		
		<System.NonSerializedAttribute()>  _
		Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private AppIdField As String
		
		''' <summary>
		''' The start and end locations are plain strings, separate from the Location structures,
		''' and their expected format is not defined here.
		''' </summary>
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private EndLocationField As String
		
		''' <summary>
		''' Holds the value 0 of OptimizeType when never assigned or absent from the message.
		''' </summary>
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private OptimizeTypeField As OptimizeType
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private RouteTypeField As RouteType
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private StartLocationField As String
		
		Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
			Get
				Return Me.extensionDataField
			End Get
			Set
				Me.extensionDataField = value
			End Set
		End Property
		
		''' <summary>
		''' Sent as text with each request. This type does not check that it is set, so a Nothing
		''' AppId is written as a nil element.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property AppId() As String
			Get
				Return Me.AppIdField
			End Get
			Set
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
				' Compares enum values with Equals, so reassigning the current choice raises
				' nothing.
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
				' Compares references, like the other String setters here, so an equal string
				' built separately raises PropertyChanged again.
				If (Object.ReferenceEquals(Me.StartLocationField, value) <> true) Then
					Me.StartLocationField = value
					Me.RaisePropertyChanged("StartLocation")
				End If
			End Set
		End Property
		
		Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		''' <summary>
		''' Public for the same reason as in Location, since Structure members cannot be Protected.
		''' </summary>
		Public Sub RaisePropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End Sub
	End Structure
	
	''' <summary>
	''' Has the same data contract name and namespace as RouteOutput in ObraVan.OTStopOpt. It
	''' matches the same XML but is a separate .NET type, so instances cannot be assigned across the
	''' two namespaces.
	''' </summary>
	<System.Serializable(),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
	 System.Runtime.Serialization.DataContractAttribute(Name:="RouteOutput", [Namespace]:="http://schemas.datacontract.org/2004/07/OnTerraStopOpt")>  _
	Public Class RouteOutput
		Inherits Object
		Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
		
		<System.NonSerializedAttribute()>  _
		Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private ErrorCodeField As Integer
		
		''' <summary>
		''' The elements are Location values. The property returns the stored array itself, so edits
		''' made by index are seen by every holder of this RouteOutput and raise no event.
		''' </summary>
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
				' Compares values, so assigning the same ErrorCode again raises nothing.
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
				If (Object.ReferenceEquals(Me.OutputMessageField, value) <> true) Then
					Me.OutputMessageField = value
					Me.RaisePropertyChanged("OutputMessage")
				End If
			End Set
		End Property
		
		Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		''' <summary>
		''' Protected here, unlike in the structures, because a class can be derived from. Outside
		''' code therefore cannot raise this event directly.
		''' </summary>
		Protected Sub RaisePropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End Sub
	End Class
	
	''' <summary>
	''' Repeats the three RouteOutput members instead of inheriting them, so the two classes share
	''' no base type besides Object. Code that accepts RouteOutput needs its own path, or a copy of
	''' ErrorCode, OutputLocations and OutputMessage, to handle this type. Its distinct contract
	''' name also makes the serializer treat it as a separate XML type.
	''' </summary>
	<System.Serializable(),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
	 System.Runtime.Serialization.DataContractAttribute(Name:="RouteOutputWithRouteDetails", [Namespace]:="http://schemas.datacontract.org/2004/07/OnTerraStopOpt")>  _
	Public Class RouteOutputWithRouteDetails
		Inherits Object
		Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
		
		<System.NonSerializedAttribute()>  _
		Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private ErrorCodeField As Integer
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private OutputLocationsField() As Location
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private OutputMessageField As String
		
		''' <summary>
		''' RouteLegs and OutputLocations are independent arrays, and nothing here ties their
		''' lengths or order to each other.
		''' </summary>
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private RouteLegsField() As RouteLeg
		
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
				If (Object.ReferenceEquals(Me.OutputMessageField, value) <> true) Then
					Me.OutputMessageField = value
					Me.RaisePropertyChanged("OutputMessage")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property RouteLegs() As RouteLeg()
			Get
				Return Me.RouteLegsField
			End Get
			Set
				' Replacing the array raises RouteLegs, but editing a RouteLeg inside the stored
				' array does not.
				If (Object.ReferenceEquals(Me.RouteLegsField, value) <> true) Then
					Me.RouteLegsField = value
					Me.RaisePropertyChanged("RouteLegs")
				End If
			End Set
		End Property
		
		Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		Protected Sub RaisePropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End Sub
	End Class
	
	''' <summary>
	''' Describes one leg by the names and coordinates of its two ends plus a drive distance and
	''' drive time. All of these are strings with no unit or format fixed here, so summing over
	''' several legs requires the caller to parse each value first.
	''' </summary>
	<System.Serializable(),  _
	 System.Diagnostics.DebuggerStepThrough(),  _
	 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
	 System.Runtime.Serialization.DataContractAttribute(Name:="RouteLeg", [Namespace]:="http://schemas.datacontract.org/2004/07/OnTerraStopOpt")>  _
	Public Structure RouteLeg
		Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
		
		<System.NonSerializedAttribute()>  _
		Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private DriveDistanceField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private DriveTimeField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private FromLocationLatitudeField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private FromLocationLongitudeField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private FromLocationNameField As String
		
		''' <summary>
		''' LegId is text, and nothing in this type checks that it is unique within RouteLegs.
		''' </summary>
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private LegIdField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private ToLocationLatitudeField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private ToLocationLongitudeField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private ToLocationNameField As String
		
		Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
			Get
				Return Me.extensionDataField
			End Get
			Set
				Me.extensionDataField = value
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property DriveDistance() As String
			Get
				Return Me.DriveDistanceField
			End Get
			Set
				' Compares references: for example, assigning a newly built "12.5" over a stored
				' "12.5" raises DriveDistance again.
				If (Object.ReferenceEquals(Me.DriveDistanceField, value) <> true) Then
					Me.DriveDistanceField = value
					Me.RaisePropertyChanged("DriveDistance")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property DriveTime() As String
			Get
				Return Me.DriveTimeField
			End Get
			Set
				If (Object.ReferenceEquals(Me.DriveTimeField, value) <> true) Then
					Me.DriveTimeField = value
					Me.RaisePropertyChanged("DriveTime")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property FromLocationLatitude() As String
			Get
				Return Me.FromLocationLatitudeField
			End Get
			Set
				If (Object.ReferenceEquals(Me.FromLocationLatitudeField, value) <> true) Then
					Me.FromLocationLatitudeField = value
					Me.RaisePropertyChanged("FromLocationLatitude")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property FromLocationLongitude() As String
			Get
				Return Me.FromLocationLongitudeField
			End Get
			Set
				If (Object.ReferenceEquals(Me.FromLocationLongitudeField, value) <> true) Then
					Me.FromLocationLongitudeField = value
					Me.RaisePropertyChanged("FromLocationLongitude")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property FromLocationName() As String
			Get
				Return Me.FromLocationNameField
			End Get
			Set
				If (Object.ReferenceEquals(Me.FromLocationNameField, value) <> true) Then
					Me.FromLocationNameField = value
					Me.RaisePropertyChanged("FromLocationName")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property LegId() As String
			Get
				Return Me.LegIdField
			End Get
			Set
				If (Object.ReferenceEquals(Me.LegIdField, value) <> true) Then
					Me.LegIdField = value
					Me.RaisePropertyChanged("LegId")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property ToLocationLatitude() As String
			Get
				Return Me.ToLocationLatitudeField
			End Get
			Set
				If (Object.ReferenceEquals(Me.ToLocationLatitudeField, value) <> true) Then
					Me.ToLocationLatitudeField = value
					Me.RaisePropertyChanged("ToLocationLatitude")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property ToLocationLongitude() As String
			Get
				Return Me.ToLocationLongitudeField
			End Get
			Set
				If (Object.ReferenceEquals(Me.ToLocationLongitudeField, value) <> true) Then
					Me.ToLocationLongitudeField = value
					Me.RaisePropertyChanged("ToLocationLongitude")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute()>  _
		Public Property ToLocationName() As String
			Get
				Return Me.ToLocationNameField
			End Get
			Set
				If (Object.ReferenceEquals(Me.ToLocationNameField, value) <> true) Then
					Me.ToLocationNameField = value
					Me.RaisePropertyChanged("ToLocationName")
				End If
			End Set
		End Property
		
		''' <summary>
		''' As in Location, the handler list is part of the structure and is copied on each
		''' assignment, including when an element is read out of the RouteLegs array.
		''' </summary>
		Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		''' <summary>
		''' Public because members of a Structure cannot be Protected.
		''' </summary>
		Public Sub RaisePropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End Sub
	End Structure
	
End Namespace
