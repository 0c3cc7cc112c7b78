' Calls a remote stop-optimisation service through WCF: each method hands its locations and route
' parameters to the channel that ClientBase builds from the endpoint configuration, binding or
' address given at construction, and returns the service's reply unchanged.
Option Strict On

Imports System.ServiceModel
Namespace RSRealRoadStopOpt
	''' <summary>
	''' The debugger steps over these members rather than into them.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough(), _
System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")> _
	Public Class RouteSavvyRealRoadClient
		Inherits System.ServiceModel.ClientBase(Of Global.ObraVan.RSRealRoadStopOpt.IRouteSavvyRealRoad)
		Implements Global.ObraVan.RSRealRoadStopOpt.IRouteSavvyRealRoad

		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal endpointConfigurationName As String)
			MyBase.New(endpointConfigurationName)
		End Sub

		Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
			MyBase.New(endpointConfigurationName, remoteAddress)
		End Sub

		Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
			MyBase.New(endpointConfigurationName, remoteAddress)
		End Sub

		''' <summary>
		''' Uses the given binding and address directly, with no configuration file entry.
		''' </summary>
		Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
			MyBase.New(binding, remoteAddress)
		End Sub

		Public Function GetStopOpt( Locations As Location(),  Parameters As RouteParameter) As RouteOutput Implements IRouteSavvyRealRoad.GetStopOpt
			' No error handling here: service faults and communication errors propagate to the
			' caller.
			Return Channel.GetStopOpt(Locations,Parameters)
		End Function

		Public Function GetStopOptWithRouteDetails( Locations As Location(),  Parameters As RouteParameter) As RouteOutputWithRouteDetails Implements IRouteSavvyRealRoad.GetStopOptWithRouteDetails
			Return Channel.GetStopOptWithRouteDetails(Locations,Parameters)
		End Function
	End Class
End Namespace
