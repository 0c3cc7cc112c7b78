' Client-side contract for a stop-optimization web service over WCF. Callers either send a
' Location array with a RouteParameter and get a RouteOutput back, or send locations and endpoints
' as strings and get a string or RouteOutput back. The two enums carry data-contract names, so
' they serialize under those wire names when used in route data. Each operation's Action and
' ReplyAction must match what the service expects, or calls will not be dispatched.
Imports ObraVan.OTStopOpt
Imports System.ServiceModel

Namespace OTStopOpt
''' <summary>
''' Members are serialized by name because EnumMember sets no Value, so renaming time or distance
''' changes what goes over the wire.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="OptimizeType", [Namespace]:="http://schemas.datacontract.org/2004/07/")>  _
Public Enum OptimizeType
    
    <System.Runtime.Serialization.EnumMember()>  _
    time = 0
    
    <System.Runtime.Serialization.EnumMember()>  _
    distance = 1
    
    <System.Runtime.Serialization.EnumMember()>  _
    timeWithTraffic = 2
    
    <System.Runtime.Serialization.EnumMember()>  _
    timeAvoidClosure = 3
End Enum

''' <summary>
''' Six route shapes, numbered 0 to 5. As with OptimizeType, serialization uses the member names.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="RouteType", [Namespace]:="http://schemas.datacontract.org/2004/07/")>  _
Public Enum RouteType
    
    <System.Runtime.Serialization.EnumMember()>  _
    RoundTrip = 0
    
    <System.Runtime.Serialization.EnumMember()>  _
    FixedStartOpenEnd = 1
    
    <System.Runtime.Serialization.EnumMember()>  _
    FixedStartFixedEnd = 2
    
    <System.Runtime.Serialization.EnumMember()>  _
    FixedStartFarthestEnd = 3
    
    <System.Runtime.Serialization.EnumMember()>  _
    FarthestStartFixedEnd = 4
    
    <System.Runtime.Serialization.EnumMember()>  _
    BestStartBestEnd = 5
End Enum

''' <summary>
''' ConfigurationName is the key WCF looks up in the client endpoint configuration, so it must match
''' the configured contract name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="OTStopOpt.IOnTerraStopOpt")>  _
Public Interface IOnTerraStopOpt
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOnTerraStopOpt/GetStopOpt", ReplyAction:="http://tempuri.org/IOnTerraStopOpt/GetStopOptResponse")>  _
    Function GetStopOpt(ByVal Locations() As Global.ObraVan.OTStopOpt.Location, ByVal Parameters As Global.ObraVan.OTStopOpt.RouteParameter) As Global.ObraVan.OTStopOpt.RouteOutput

    ''' <summary>
    ''' Here the route type travels as a raw Integer, so the contract does not restrict it to the
    ''' RouteType values 0 to 5.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOnTerraStopOpt/GetStopOptString", ReplyAction:="http://tempuri.org/IOnTerraStopOpt/GetStopOptStringResponse")> _
    Function GetStopOptString(ByVal Locations As String, ByVal AppId As String, ByVal RouteType As Integer, ByVal StartLocation As String, ByVal EndLocation As String) As String

    ''' <summary>
    ''' Takes the same string inputs as GetStopOptString but returns a structured RouteOutput
    ''' instead of a string.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IOnTerraStopOpt/GetOptimizedRoute", ReplyAction:="http://tempuri.org/IOnTerraStopOpt/GetOptimizedRouteResponse")> _
    Function GetOptimizedRoute(ByVal Locations As String, ByVal AppId As String, ByVal RouteType As Integer, ByVal StartLocation As String, ByVal EndLocation As String) As Global.ObraVan.OTStopOpt.RouteOutput
End Interface
End Namespace
