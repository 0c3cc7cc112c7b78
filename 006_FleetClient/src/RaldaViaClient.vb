' Dual COM interface implemented by FleetClient; the DispId attributes fix the dispatch numbers
' that late-bound callers use for each method.
Imports System.Runtime.InteropServices

<Guid("E2E6531D-8315-4dee-9636-73F15D02315B")>
<InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface RaldaViaClient
   <DispId(1)>
   Sub SyncNow(ByVal pUserId As Integer, ByVal pForceSetup As Boolean, ByVal pForceJobs As Boolean, ByVal pMdeFolder As String)
   <DispId(2)>
   Sub SyncNowEx(ByVal pUserName As String, ByVal pUserPwd As String, ByVal pForceSetup As Boolean, ByVal pForceJobs As Boolean, ByVal pMdeFolder As String)
End Interface
