' COM entry point that stores the caller's ODBC connection string in the shared extension setting
' and then runs the log upload.
Namespace ObraVan

<System.Runtime.InteropServices.Guid("FA89165F-B09D-4c23-AF48-C4A309F29567")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("ObraVan.UploadFiles")> _
Public Class UploadFiles
    Implements IUploadFiles

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub UploadLogs(ByVal pOdbcConnectionString As String) Implements IUploadFiles.UploadLogs
        My.MyExtensions.ConnectionString = pOdbcConnectionString
        Help.UploadLogs.Do_It_Now()
    End Sub

End Class

End Namespace
