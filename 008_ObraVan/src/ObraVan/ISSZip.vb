' Declares a dual COM interface with one call that builds a zip file from a file-name collection
' passed as Object and returns an Integer.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("D3CAE1C0-F16A-4c1e-BB85-D60EB52BD013"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISSZip

        <DispId(1)> Function CreateZipFile(ByVal pZipFileName As String, ByVal pFileNameCollection As Object) As Integer

    End Interface

End Namespace
