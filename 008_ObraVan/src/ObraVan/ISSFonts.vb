' Declares a dual COM interface whose only member, FontListForComboBox, returns its list as one
' string.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("DFC4FD7E-2827-458d-8AB3-F3A22CB768AC"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISSFonts
        <DispId(1)> Function FontListForComboBox() As String
    End Interface

End Namespace
