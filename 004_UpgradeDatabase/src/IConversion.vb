' Dual COM interface with fixed dispatch IDs that exposes a source and target Database and calls
' to create a blank database and insert default reports.
Imports System.Runtime.InteropServices

<Guid("872D80B1-45E7-492b-A836-850C236573DD"),
InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface IConversion

    <DispId(1)>
    Function Create_Blank_Database(pInsertDefaultData As Boolean) As Boolean

    <DispId(2)>
    Property SourceDb As Database
    <DispId(3)>
    Property TargetDb As Database
    <DispId(4)>
    Function Insert_Default_Reports() As Boolean
End Interface
