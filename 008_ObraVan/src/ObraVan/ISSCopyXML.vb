' Declares a dual COM interface whose connection string can be set but not read back. It also has
' an XML copy call that takes the XML by reference, two table-processing subs and a Boolean table
' check.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("ED1210FE-76BA-47f2-AB20-B823ED76ADE5"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISSCopyXML

        <DispId(1)> WriteOnly Property ConnectionString As String
        <DispId(2)> Function CopyXML(ByRef XMLString As String, ByVal XMLType As String) As Boolean
        <DispId(3)> Sub ProcessTables()
        <DispId(4)> Sub PerProcessTables()
        <DispId(5)> Function CheckTables() As Boolean

    End Interface

End Namespace
