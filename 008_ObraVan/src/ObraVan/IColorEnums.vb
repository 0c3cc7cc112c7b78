' Dual COM interface for reading the current menu and form colors, looking up any scheme's colors,
' or switching the current scheme. Late-bound callers depend on the fixed DispIds.
Imports System.Runtime.InteropServices

Namespace ObraVan
<Guid("AAD2E946-4BF9-4B0C-989D-8AE61CD12585"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface IColorEnums
    <DispId(1)> ReadOnly Property MenuColor As MenuColor
    <DispId(2)> ReadOnly Property FormColor As FormColor
    <DispId(3)> Function GetMenuColor(color As ColorSchemesEnum) As MenuColor
    <DispId(4)> Function GetFormColor(color As ColorSchemesEnum) As FormColor
    <DispId(5)> Sub SetColorScheme(color As ColorSchemesEnum)
End Interface
End Namespace
