' Declares two IDispatch-only COM interfaces. The first is a notification interface with three
' single-string members at DispIds 100 to 102. The second exposes read-only account, calendar and
' token strings, plus two authorize calls that take a window handle as an Integer.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("b11ffbae-70af-474d-bbe4-de1867e58c33"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ISSXGoogleEvents
        <DispId(100)> Sub CYLEREXGoogleError(ByVal errorMsg As String)
        <DispId(101)> Sub GmailAuthorizationError(ByVal errorMsg As String)
        <DispId(102)> Sub GmailAuthorizationToken(ByVal token As String)
    End Interface

    <Guid("02c706ed-f295-46ed-88f3-ec5773c2c193"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ISSXGoogle

        <DispId(1)> ReadOnly Property RefreshToken() As String
        <DispId(2)> ReadOnly Property CalendarId() As String
        <DispId(3)> Function Authorize(ByVal accessHWnd As Integer) As Boolean
        <DispId(4)> ReadOnly Property Account() As String
        <DispId(5)> ReadOnly Property CalendarName() As String
        <DispId(6)> Sub AuthorizeOAuth(ByVal accessHWnd As Integer, smtpHost As String)

    End Interface

End Namespace
