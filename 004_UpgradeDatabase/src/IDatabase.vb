' Dual COM interface with fixed dispatch IDs for setting SQL Server connection details, checking a
' database against an ODBC connection string and an Access window handle, and running a named
' utility.
Imports System.Runtime.InteropServices

<Guid("1F1F2AC5-099B-48dc-9763-6EF2989D5737"),
InterfaceType(ComInterfaceType.InterfaceIsDual)>
Public Interface IDatabase

    <DispId(1)>
    Sub New_Sql_Server_Database(pDatabaseName As String)

    <DispId(2)>
    Property ServerName As String
    <DispId(3)>
    Property DatabaseName As String
    <DispId(4)>
    Property UserName As String
    <DispId(5)>
    Property Password As String
    <DispId(6)>
    Function Check_If_Up_To_Date(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) As VERSION_CHECK_RESULT

    <DispId(7)>
    Sub New_Fleet_Db(pIsOfflineFleet As Boolean)

    'for standalone utility
    <DispId(8)>
    Sub RunUtility(utilityName As String, pOdbcConnectionString As String, pAccessHWnd As Integer)
    ''' <summary>
    ''' Members are numbered from zero in order, so COM callers see OK as 0 and Override as 3.
    ''' </summary>
    Enum VERSION_CHECK_RESULT
        OK
        Mismatched
        Updated
        Override
    End Enum

End Interface
