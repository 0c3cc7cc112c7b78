' Declares a dual COM interface with a Show call that returns a Boolean, plus the printer name and
' copy count as read-only properties.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("3C7B7B4F-3FFF-43ec-BE83-5C8C3B7B514E"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISSPrintDialog

        <DispId(1)> Function Show() As Boolean
        <DispId(2)> ReadOnly Property PrinterName() As String
        <DispId(3)> ReadOnly Property Copies() As Integer

    End Interface

End Namespace
