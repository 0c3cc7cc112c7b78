' Client-side contract for a second stop-optimization web service over WCF. Callers send a
' Location array and a RouteParameter, then receive either a RouteOutput or a
' RouteOutputWithRouteDetails. OptimizeType and RouteType repeat the member names and values used
' in the OTStopOpt namespace. They are still distinct types in their own namespace, so a value
' from one must be converted, for example by its number, before use with the other. Each
' operation's Action and ReplyAction must match the service, or calls will not be dispatched.
Imports ObraVan.RSRealRoadStopOpt
Imports System.ServiceModel

Namespace RSRealRoadStopOpt
''' <summary>
''' Serialized by member name because EnumMember sets no Value, so renaming a member changes the
''' wire form.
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
''' Six route shapes numbered 0 to 5, serialized by member name.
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
''' ConfigurationName must match the contract name in the client endpoint configuration for WCF to
''' find the endpoint.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="RSRealRoadStopOpt.IRouteSavvyRealRoad")>  _
Public Interface IRouteSavvyRealRoad
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IRouteSavvyRealRoad/GetStopOpt", ReplyAction:="http://tempuri.org/IRouteSavvyRealRoad/GetStopOptResponse")>  _
    Function GetStopOpt(ByVal Locations() As Global.ObraVan.RSRealRoadStopOpt.Location, ByVal Parameters As Global.ObraVan.RSRealRoadStopOpt.RouteParameter) As Global.ObraVan.RSRealRoadStopOpt.RouteOutput
    
    ''' <summary>
    ''' Takes the same inputs as GetStopOpt but returns a result type that carries route details.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IRouteSavvyRealRoad/GetStopOptWithRouteDetails", ReplyAction:="http://tempuri.org/IRouteSavvyRealRoad/GetStopOptWithRouteDetailsResponse")>  _
    Function GetStopOptWithRouteDetails(ByVal Locations() As Global.ObraVan.RSRealRoadStopOpt.Location, ByVal Parameters As Global.ObraVan.RSRealRoadStopOpt.RouteParameter) As Global.ObraVan.RSRealRoadStopOpt.RouteOutputWithRouteDetails
End Interface
End Namespace
