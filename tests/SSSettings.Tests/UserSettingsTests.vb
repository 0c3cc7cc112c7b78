Imports System.Configuration
Imports System.IO

' The settings file lives under LocalApplicationData; under Mono that is $XDG_DATA_HOME, pointed
' here at a fresh folder so the tests don't touch the user's own file.
Public Class UserSettingsTests

    ''' <summary>
    ''' The expected path of the settings file under the per-test data folder; the second test reads
    ''' it directly to see what is stored on disk.
    ''' </summary>
    Private ReadOnly m_File As String

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own GUID-named folder; the
    ''' variable is process-wide and is set before any UserSettings exists.
    ''' </summary>
    Public Sub New()
        Dim home As String = Path.Combine(Path.GetTempPath(), "SSSettingsTests_" & Guid.NewGuid().ToString("N"))
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", home)
        m_File = Path.Combine(home, "Smart Service", "UserSettings.config")
    End Sub

    <Fact>
    Public Sub App_setting_is_read_back_by_a_new_instance_after_Save_and_Dispose()
        ' Created late-bound by ProgId; the values set after Save are still expected back, so
        ' Dispose must write them as well.
        Dim s = CreateObject("SSSettings.UserSettings")
        s.AppSetting("SyncServerUrl") = "http://127.0.0.1:1/sync"
        s.Save()
        s.AppSetting("SyncServerUrl") = "http://127.0.0.1:2/sync"
        s.AppSetting("Other") = "v"
        s.Dispose()
        Using again As New SSSettings.UserSettings
            Assert.Equal("http://127.0.0.1:2/sync", again.AppSetting("SyncServerUrl"))
            Assert.Equal("v", again.AppSetting("Other"))
            Assert.Null(again.AppSetting("Missing"))
        End Using
    End Sub

    <Fact>
    Public Sub Connection_string_is_stored_encrypted_and_read_back_plain()
        Const cs As String = "Data Source=.\cylaren;Password=secret"
        Using s As New SSSettings.UserSettings
            s("Fleet") = New ConnectionStringSettings("Fleet", cs, "System.Data.SqlClient")
        End Using
        ' The raw file is searched for the password text, so the connection string must not be
        ' kept in plain form on disk.
        Assert.DoesNotContain("secret", File.ReadAllText(m_File))
        Using s As New SSSettings.UserSettings
            Assert.Equal(cs, s("Fleet").ConnectionString)
            Assert.Equal("System.Data.SqlClient", s("Fleet").ProviderName)
            Assert.Null(s("None"))
        End Using
    End Sub

End Class
