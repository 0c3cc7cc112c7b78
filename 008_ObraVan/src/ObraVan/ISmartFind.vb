' Declares a dual COM interface of five Show calls, each returning an Integer. They name their
' subject by a customer GUID, a customer id string or a ByRef map-data array, and three of them
' also take a window handle. IsBingGoodConfidence returns a Boolean for one customer GUID.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("C168AE85-CA8D-40f3-854C-A842F405325E"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISmartFind

        <DispId(1)> Function ShowSmartFind(ByVal pOdbcConnectionString As String, ByVal pCustomerGuid As String) As Integer
        <DispId(10)> Function ShowSmartFindBing(ByVal pCustomerGuid As String) As Integer
        <DispId(30)> Function ShowJobBingMap(ByVal pAccessHWnd As Integer, ByVal userId As Integer, ByVal pCustomerGuid As String) As Integer
        <DispId(50)> Function ShowRouteMap(ByVal pAccessHWnd As Integer, ByVal userId As Integer, ByVal pCustomerIds As String) As Integer
        <DispId(60)> Function ShowRouteMapEx(ByVal pAccessHWnd As Integer, ByRef mapData() As String) As Integer
        <DispId(70)> Function IsBingGoodConfidence(ByVal pCustomerGuid As String) As Boolean

    End Interface

End Namespace
