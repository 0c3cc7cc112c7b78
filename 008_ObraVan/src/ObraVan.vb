' Writes a timestamped service log and defines two data holders. LogFile's constructor opens
' SmartService.log in a SmartServiceLogs folder at the root of the drive holding the running
' assembly, keeps appending to it, and flushes every line. Dispose writes a closing line and
' releases the stream, so WriteLn must only be called between construction and Dispose. The upload
' classes are plain public fields, with one instance nesting the other through ExtraInfo.
Imports System.IO
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Mail
Imports MimeKit
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Gmail
Imports Google.Apis.Gmail.v1
Imports Google.Apis.Services
Imports Google.Apis.Util.Store
Imports GmailScopes = Google.Apis.Gmail.v1.GmailService.Scope
Public Class LogFile : Implements IDisposable
    Private LogStream As StreamWriter
    Public LogPath As String
    Public Sub New()
        ' GetLogFile sets LogStream, so it has to run before AutoFlush is set or the next lines
        ' fail on a null stream.
        Call GetLogFile()
        ' Each line reaches disk as it is written, so entries survive even if Dispose is never
        ' called.
        LogStream.AutoFlush = True
        ' The blank line separates this session from earlier ones in the same file.
        LogStream.WriteLine()
        WriteLn($"Log file opened.")

    End Sub
    Public Sub WriteLn(ByVal str As String, Optional ByVal withTime As Boolean = True)
        Dim s As String

        If withTime Then
            ' The time uses the current culture's default format, for example "3/4/2024 10:15:00
            ' AM: Log file opened.".
            s = $"{Now.ToString()}: {str}"
        Else
            s = str
        End If

        LogStream.WriteLine(s)
    End Sub
    Private Sub GetLogFile()
        Dim base As DirectoryInfo
        Dim ldir As String
        Dim finf As FileInfo

        ' decide where to log the file.
        base = New DirectoryInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        ' Root.Name of an assembly under C:\Apps gives "C:\", so the folder becomes
        ' C:\SmartServiceLogs.
        ldir = Path.Combine(base.Root.Name, "SmartServiceLogs")
        LogPath = Path.Combine(ldir, "SmartService.log")
        Directory.CreateDirectory(ldir)

        ' open the file for writing.
        finf = New FileInfo(LogPath)
        ' An existing file is appended to, so earlier sessions' entries are kept.
        If Not (finf.Exists) Then
            LogStream = finf.CreateText()
        Else
            LogStream = finf.AppendText()
        End If
    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes a second Dispose do nothing instead of writing to a closed stream.
        If Not Me.disposedValue Then
            If disposing Then
                LogStream.WriteLine(Now.ToString() & ": Log file closing.")
                LogStream.Close()
                ' Any WriteLn after this throws, because LogStream is now Nothing.
                LogStream = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region
End Class

Public Class CYLEREXInfoUpload
    Public DbBrokerGuid As Guid = New Guid
    Public DBVersion As String = Nothing
    Public CYLEREXVersion As String = Nothing
    ''' <summary>
    ''' Nothing on a DateTime gives DateTime.MinValue, not a null value.
    ''' </summary>
    Public DbCreateDate As DateTime = Nothing
    Public DBName As String = Nothing
    Public DBSqlServiceName As String = Nothing
    Public MachineName As String = Nothing
    Public CompanyName As String = Nothing
    Public IPAddresses As String = Nothing
    Public IsQBO As Boolean = False
    Public RealmId As String = Nothing
    Public SmartRoutesKey As String = Nothing
    Public SWorkstations As Integer = Nothing
    ''' <summary>
    ''' Stays Nothing until a CYLEREXInfoUploadExtra instance is assigned.
    ''' </summary>
    Public ExtraInfo As CYLEREXInfoUploadExtra = Nothing
End Class
Public Class CYLEREXInfoUploadExtra
    Public Id As String = Nothing
    Public InventoryKey As String = Nothing
    Public PJMgrKey As String = Nothing
    Public SmartLeadsKey As Guid = Nothing
    Public ServAgreeKey As String = Nothing
    Public QBCoName As String = Nothing
    Public QBUSorCA As String = Nothing
    Public SCompany As String = Nothing
    Public SAddr1 As String = Nothing
    Public SAddr2 As String = Nothing
    Public SCity As String = Nothing
    Public SState As String = Nothing
    Public SZip As String = Nothing
    Public SPhone1 As String = Nothing
    Public SPhone2 As String = Nothing
    Public SEmail As String = Nothing
    Public SWebsite As String = Nothing
End Class
