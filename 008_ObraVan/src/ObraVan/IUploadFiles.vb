Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("751033BA-9ECD-489c-B11B-2DC6D07C1692"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface IUploadFiles
        ''' <summary>
        ''' A single sub that receives an ODBC connection string and returns nothing.
        ''' </summary>
        <DispId(1)> Sub UploadLogs(ByVal pOdbcConnectionString As String)
    End Interface

End Namespace
