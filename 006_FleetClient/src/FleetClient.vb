' Offers two COM entry points that each run one sync. Each logs the start and builds a
' ClientRequest from the force flags, the folder, and either a numeric user id or a user name and
' password. It then calls Send_Request and logs success.
Imports System.Runtime.InteropServices

''' <summary>
''' COM callers create this class by ProgId. ClassInterfaceType.None exposes only RaldaViaClient.
''' </summary>
<Guid("20663D39-4952-4066-AFCF-435900EFE27F")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("FleetClient.WebClient")>
Public Class FleetClient
   Implements RaldaViaClient

   Public Sub SyncNow(pUserId As Integer, pForceSetup As Boolean, pForceJobs As Boolean, pMdeFolder As String) Implements RaldaViaClient.SyncNow
      Try
         EventLog.Log_This("Sync Started.")
         Dim lRequest As New ClientRequest(pUserId, pForceSetup, pForceJobs, pMdeFolder)
         lRequest.Send_Request()
         EventLog.Log_This("Sync was successful!")
      Catch ex As Exception
         ' On failure the full exception text is logged, shown in a message box, then thrown again
         ' as a new Exception carrying that text, so the caller still sees the sync fail.
         EventLog.Log_This_Error(ex.ToString)
         MsgBox(ex.ToString & vbCrLf & vbCrLf & "This was logged in the system event log.")
         Throw New Exception(ex.ToString)
      End Try
   End Sub

   Public Sub SyncNowEx(pUserName As String, pUserPwd As String, pForceSetup As Boolean, pForceJobs As Boolean, pMdeFolder As String) Implements RaldaViaClient.SyncNowEx
      Try
         EventLog.Log_This("Sync Started.")
         Dim lRequest As New ClientRequest(pUserName, pUserPwd, pForceSetup, pForceJobs, pMdeFolder)
         lRequest.Send_Request()
         EventLog.Log_This("Sync was successful!")
      Catch ex As Exception
         EventLog.Log_This_Error(ex.ToString)
         MsgBox(ex.ToString & vbCrLf & vbCrLf & "This was logged in the system event log.")
         Throw New Exception(ex.ToString)
      End Try
   End Sub
End Class
