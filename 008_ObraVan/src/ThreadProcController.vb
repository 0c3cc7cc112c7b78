''' <summary>
''' Prepares the calling thread for the web-service exchanges: the TLS version the services need.
''' </summary>
Public Module ThreadProcController
    Public Sub Initialize()
        Net.ServicePointManager.SecurityProtocol = My.MyExtensions.TLSVersion
    End Sub
End Module
