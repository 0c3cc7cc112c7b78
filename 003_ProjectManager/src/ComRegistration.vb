Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' Called from the control's ComRegisterFunction / ComUnregisterFunction (regasm, regsvr32): adds or
''' removes the registry entries under HKEY_CLASSES_ROOT\CLSID\{ClassId} that mark the class as an
''' ActiveX control a host such as Access can insert.
''' </summary>
Friend Module ComRegistration

    ' OLEMISC_RECOMPOSEONRESIZE | OLEMISC_CANTLINKINSIDE | OLEMISC_INSIDEOUT | OLEMISC_ACTIVATEWHENVISIBLE | OLEMISC_SETCLIENTSITEFIRST
    Private Const MiscStatusValue As String = "131457"

    ''' <summary>
    ''' The "B" format wraps the GUID in braces, so the path reads CLSID\{xxxxxxxx-xxxx-...}.
    ''' </summary>
    Private Function ClsidKeyName(ByVal t As Type) As String
        Return "CLSID\" & t.GUID.ToString("B")
    End Function

    Friend Sub RegisterControl(ByVal t As Type)
        Try
            ' CreateSubKey opens the key if it already exists, so registering twice overwrites the
            ' values instead of raising.
            Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(ClsidKeyName(t))
                ' The empty Control subkey is only a marker, so it is closed at once.
                key.CreateSubKey("Control").Close()
                Using misc As RegistryKey = key.CreateSubKey("MiscStatus")
                    ' An empty value name sets the key's default value.
                    misc.SetValue("", MiscStatusValue)
                End Using
                Using typeLib As RegistryKey = key.CreateSubKey("TypeLib")
                    typeLib.SetValue("", Marshal.GetTypeLibGuidForAssembly(t.Assembly).ToString("B"))
                End Using
                Using version As RegistryKey = key.CreateSubKey("Version")
                    Dim v As Version = t.Assembly.GetName().Version
                    version.SetValue("", String.Format("{0}.{1}", v.Major, v.Minor))
                End Using
            End Using
        Catch ex As Exception
            ' Any exception is wrapped with the type name, and the original is kept as the inner
            ' exception.
            Throw New ComRegistrationException("Registering " & t.FullName & " as an ActiveX control failed.", ex)
        End Try
    End Sub

    Friend Sub UnregisterControl(ByVal t As Type)
        Try
            Using key As RegistryKey = Registry.ClassesRoot.OpenSubKey(ClsidKeyName(t), True)
                ' A class that was never registered has no key, so there is nothing to remove.
                If key Is Nothing Then Return
                For Each name As String In {"Control", "MiscStatus", "TypeLib", "Version"}
                    ' False skips a missing subkey instead of raising, so a partial registration
                    ' can still be removed. The CLSID key itself stays.
                    key.DeleteSubKeyTree(name, False)
                Next
            End Using
        Catch ex As Exception
            Throw New ComRegistrationException("Unregistering " & t.FullName & " as an ActiveX control failed.", ex)
        End Try
    End Sub

End Module
