' Dispatch-only COM event interface that reports an email's send completion or failure, using the
' same id in both events.
Imports System.Runtime.InteropServices

Namespace ObraVan
<InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
<Guid("328927DF-0225-4FD7-830E-14A1622B1203")>
Public Interface IEmailEvents
    <DispId(500)> Sub SendAsyncCompleted(ByVal id As String)
    <DispId(520)> Sub EmailError(ByVal id As String, ByVal errorMsg As String)
End Interface
End Namespace
