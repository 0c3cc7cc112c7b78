' Declares the COM surface of an info component. It has an IDispatch-only error event interface
' with a matching delegate, and a dual interface covering assembly location, initialization from
' an ODBC connection string and window handle, backup checks, time conversion and URI escaping.
' The dual interface also covers SMS, campaign and survey queries, and a database-name check
' followed by table upload.
Imports System.Runtime.InteropServices

Namespace ObraVan

    ''' <summary>
    ''' IDispatch-only event interface. Clients bind ObraVanInfoError by DispId 500, so keep that
    ''' id fixed.
    ''' </summary>
    <Guid("BD1A979D-13F0-4430-BAB1-8E43535CC284"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface IObraVanInfoEvents
        <DispId(500)> Sub ObraVanInfoError(ByVal errorMsg As String)
    End Interface

    ''' <summary>
    ''' Must match ObraVanInfoError in IObraVanInfoEvents parameter for parameter, or the event
    ''' cannot reach COM sinks.
    ''' </summary>
    Public Delegate Sub ObraVanInfoErrorDelegate(ByVal errorMsg As String)

    ''' <summary>
    ''' Dual, so callers may bind early through the vtable or late through DispIds 1 to 25, which
    ''' run without gaps.
    ''' </summary>
    <Guid("0098C3A5-33ED-4ab3-B463-C1A4848CC8E9"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface IObraVanInfo

        <DispId(1)> Function AssemblyDirectory() As String
        <DispId(2)> Function AssemblyFileName() As String
        ''' <summary>
        ''' The window handle is passed as a 32-bit Integer, as in AuthorizeQbo.
        ''' </summary>
        <DispId(3)> Sub Initialize(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer)
        <DispId(4)> Sub BasicWebServicesExchange(ByVal cylerexVersion As String)
        <DispId(5)> Function MachineName() As String
        <DispId(6)> Sub AuthorizeQbo(ByVal pAccessHWnd As Integer)
        <DispId(7)> Function EscapeDataString(ByVal str As String) As String
        <DispId(8)> Function EscapeUriString(ByVal str As String) As String
        <DispId(9)> Function TestBackupFolder() As Boolean
        <DispId(10)> Function BackupDatabase() As Boolean
        <DispId(11)> Function BackupIsDue() As Boolean
        <DispId(12)> Function BackupInProgressDate() As DateTime
        ''' <summary>
        ''' SendSMS and the Is queries below return String rather than Boolean, so callers compare
        ''' the returned text.
        ''' </summary>
        <DispId(13)> Function SendSMS(ByVal MsgIdGuid As String) As String
        <DispId(14)> Function IsSMSAuthorized() As String
        ''' <summary>
        ''' UTCtoLocal and LocalToUTC take and return Date, which is System.DateTime in Visual
        ''' Basic.
        ''' </summary>
        <DispId(15)> Function UTCtoLocal(ByVal utcDate As Date) As Date
        <DispId(16)> Function LocalToUTC(ByVal localDate As Date) As Date
        <DispId(17)> Function IsSMSEnabled() As String
        <DispId(18)> Function IsSMSPaid() As String
        <DispId(19)> Function SendBusinessProfile(ByVal ein As String) As String
        <DispId(20)> Function IsCampaignValid() As String
        <DispId(21)> Function GetInfoFromServer(ByVal infoKey As String) As String
        <DispId(22)> Function IsSurveyOn() As String
        <DispId(23)> Function SendSurveyResults(ByVal ssdVersion As String, ByVal appUserName As String, ByVal surveyRating As Integer) As String
        ''' <summary>
        ''' approvedName is ByRef so CheckDbName can hand a name back beside its String result.
        ''' </summary>
        <DispId(24)> Function CheckDbName(ByVal targetDbName As String, ByRef approvedName As String, ByVal overrideWarning As Boolean) As String
        ''' <summary>
        ''' Uploads one table to the hosted database that CheckDbName approved; returns the mover's report.
        ''' </summary>
        <DispId(25)> Function UploadTable(ByVal tableName As String, ByVal resetTable As Boolean) As String

    End Interface

End Namespace
