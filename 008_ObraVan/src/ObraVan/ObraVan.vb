' Exposes COM-visible helpers to a host that passes window handles as integers: one class runs
' Google authorization, one forwards encryption calls, one wraps file operations and common
' dialogs, and one lists installed fonts. The file class keeps a current file path; the open and
' save dialogs set it, and copy, delete, recycle and rename act on it. ResultOK is shared by the
' dialogs as a success flag. Authorization either blocks on a modal form and caches its results,
' or runs on a worker thread and reports only through events.
Option Explicit On 

Imports System.Runtime.InteropServices
Imports Google.Apis.Gmail.v1.Data
Imports System
Imports System.IO
Imports SSEncrypt
Imports SSSettings
Imports ObraVan.ObraVan.Utilities

Namespace ObraVan

#Region " CYLEREXGoogle "
<Guid("9052ef5a-a5e8-482b-b952-daca62f33dd1")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("ObraVan.CYLEREXGoogle")>
<ComSourceInterfaces(GetType(ISSXGoogleEvents))>
Public Class CYLEREXGoogle
    Implements ISSXGoogle

    ''' <summary>
    ''' These four values are filled only by a successful Authorize and stay empty until then;
    ''' AuthorizeOAuth never writes them.
    ''' </summary>
    Private mRefreshToken As String = String.Empty
    Private mCalendarId As String = String.Empty
    Private mAccount As String = String.Empty
    Private mCalendarName As String = String.Empty

    Private Shared mFieldDelimiter As Char() = {ChrW(&HFFFE)}
    Private Shared mRecordDelimiter As Char() = {ChrW(&HFFFD)}

    ''' <summary>
    ''' Each event carries a single string; Authorize raises CYLEREXGoogleError, and the two Gmail
    ''' events are relayed from the GoogleAuth helper started by AuthorizeOAuth.
    ''' </summary>
    Public Event CYLEREXGoogleError As GoogleErrorDelegate
    Public Event GmailAuthorizationError As GmailAuthErrorDelegate
    Public Event GmailAuthorizationToken As GmailAuthTokenDelegate

    Public ReadOnly Property CalendarName As String Implements ISSXGoogle.CalendarName
        Get
            Return mCalendarName
        End Get
    End Property

    Public ReadOnly Property CalendarId As String Implements ISSXGoogle.CalendarId
        Get
            Return mCalendarId
        End Get
    End Property

    Public ReadOnly Property Account As String Implements ISSXGoogle.Account
        Get
            Return mAccount
        End Get
    End Property

    Public ReadOnly Property RefreshToken As String Implements ISSXGoogle.RefreshToken
        Get
            Return mRefreshToken
        End Get
    End Property

    ''' <summary>
    ''' Returns as soon as the worker thread starts, so the caller gets no result from this call and
    ''' must listen for GmailAuthorizationToken or GmailAuthorizationError.
    ''' </summary>
    Public Sub AuthorizeOAuth(accessHWnd As Integer, smtpHost As String) Implements ISSXGoogle.AuthorizeOAuth
        Dim winhwnd = New HWndToIWin32Window(accessHWnd)
        Dim auth As New GoogleAuth
        ' Handlers are attached before the thread starts so no event from the helper can be
        ' missed.
        AddHandler auth.AuthorizeOAuthError, AddressOf AuthorizeOAuthError
        AddHandler auth.AuthorizeOAuthToken, AddressOf AuthorizeOAuthToken
        Dim _authTask As New System.Threading.Thread(
            Sub()
                ' The handlers are removed only after this call returns on the worker thread, so
                ' if it throws, the removal lines are skipped.
                auth.AuthorizeOAuth(winhwnd, smtpHost)
                RemoveHandler auth.AuthorizeOAuthError, AddressOf AuthorizeOAuthError
                RemoveHandler auth.AuthorizeOAuthToken, AddressOf AuthorizeOAuthToken
            End Sub)
        _authTask.Start()
    End Sub

    ''' <summary>
    ''' Relays the helper's error message unchanged to the COM event.
    ''' </summary>
    Private Sub AuthorizeOAuthError(errorMsg As String)
        RaiseEvent GmailAuthorizationError(errorMsg)
    End Sub

    ''' <summary>
    ''' Relays the helper's token unchanged to the COM event.
    ''' </summary>
    Private Sub AuthorizeOAuthToken(token As String)
        RaiseEvent GmailAuthorizationToken(token)
    End Sub


    ''' <summary>
    ''' Blocks on a modal form; returns True only when the form closes with OK and reports it is
    ''' authorized, and only then are the cached fields replaced.
    ''' </summary>
    Public Function Authorize(accessHWnd As Integer) As Boolean Implements ISSXGoogle.Authorize
        Try
            Dim winhwnd = New HWndToIWin32Window(accessHWnd)
            Using frmGAuth As New frmGoogleAuth
                ' The integer handle is wrapped so the form can be shown modally over the caller's
                ' window.
                frmGAuth.ShowDialog(winhwnd)
                ' On Cancel or an unauthorized OK the earlier refresh token, calendar and account
                ' values are kept as they were.
                If frmGAuth.DialogResult <> DialogResult.OK _
                    OrElse Not frmGAuth.Authorized Then Return False
                mRefreshToken = frmGAuth.RefreshToken
                mCalendarId = frmGAuth.CalendarId
                mAccount = frmGAuth.Account
                mCalendarName = frmGAuth.CalendarName
                Return True
            End Using
        Catch ex As Exception
            ' Any exception is reported through CYLEREXGoogleError and the call returns False rather
            ' than throwing into the COM caller.
            RaiseEvent CYLEREXGoogleError(ex.ToString)
        End Try
        Return False
    End Function

End Class
#End Region

#Region " SSEncryption "
<Guid("C838C759-BAA4-4450-B7DD-2422481AAE6A")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("ObraVan.SSEncryption")>
Public Class SSEncryption
    Implements ISSEncryption

    Public Function Encrypt(ByVal pStringToEncrypt As String) As String _
        Implements ISSEncryption.Encrypt

        ' Encrypt and Decrypt pass a fixed key of 1 to the Ex methods, so text from Encrypt
        ' decrypts with DecryptEx using key 1 as well as with Decrypt.
        Dim lEnc As New Encryption()
        Encrypt = lEnc.EncryptEx(pStringToEncrypt, 1)
        lEnc = Nothing
    End Function

    Public Function Decrypt(ByVal pStringToDecrypt As String) As String _
        Implements ISSEncryption.Decrypt

        Dim lEnc As New Encryption()
        Decrypt = lEnc.DecryptEx(pStringToDecrypt, 1)
        lEnc = Nothing
    End Function

    ''' <summary>
    ''' The key is passed through as given; the same key must be used for DecryptEx to reverse it.
    ''' </summary>
    Public Function EncryptEx(ByVal pStringToEncrypt As String, ByVal pKey As Int32) As String Implements _
        ISSEncryption.EncryptEx
        Dim lEnc As New Encryption()
        EncryptEx = lEnc.EncryptEx(pStringToEncrypt, pKey)
        lEnc = Nothing
    End Function

    Public Function DecryptEx(ByVal pStringToDecrypt As String, ByVal pKey As Int32) As String Implements _
        ISSEncryption.DecryptEx
        Dim lEnc As New Encryption()
        DecryptEx = lEnc.DecryptEx(pStringToDecrypt, pKey)
        lEnc = Nothing
    End Function

End Class
#End Region

#Region " SSFile "
<Guid("88E86249-A739-4210-A67F-DD8B2090EEA7")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("ObraVan.SSFile")>
Public Class SSFile
    Implements ISSFile

    Private m_Name As String
    Private m_Path As String
    Private m_FullPathAndName As String
    Private _ResultOK As Boolean

    ''' <summary>
    ''' Maps a fixed set of folder names to Environment.GetFolderPath; any name not listed,
    ''' including an empty string, returns String.Empty rather than throwing.
    ''' </summary>
    Public Function SpecialFolder(ByVal desc As String) _
        As String Implements ISSFile.SpecialFolder

        Select Case desc
            Case "ApplicationData"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.ApplicationData)
            Case "CommonApplicationData"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.CommonApplicationData)
            Case "CommonProgramFiles"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.CommonProgramFiles)
            Case "Cookies"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Cookies)
            Case "Desktop"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Desktop)
            Case "DesktopDirectory"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.DesktopDirectory)
            Case "Favorites"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Favorites)
            Case "History"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.History)
            Case "InternetCache"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.InternetCache)
            Case "LocalApplicationData"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.LocalApplicationData)
            Case "MyComputer"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.MyComputer)
            ' "MyDocuments" and "Personal" both resolve to the Personal folder, so either name
            ' gives the same path.
            Case "MyDocuments"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Personal)
            Case "MyMusic"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.MyMusic)
            Case "MyPictures"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.MyPictures)
            Case "Personal"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Personal)
            Case "ProgramFiles"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.ProgramFiles)
            Case "Programs"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Programs)
            Case "Recent"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Recent)
            Case "SendTo"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.SendTo)
            Case "StartMenu"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.StartMenu)
            Case "Startup"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Startup)
            Case "System"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.System)
            Case "Templates"
                SpecialFolder = _
                    Environment.GetFolderPath( _
                    Environment.SpecialFolder.Templates)
            Case Else
                SpecialFolder = String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Copies the current file to pNewName and leaves FullPathAndName pointing at the source.
    ''' </summary>
    Public Function CopyFile(ByVal pNewName As String, _
        ByVal pSilent As Boolean) As Int32 _
        Implements ISSFile.CopyFile

        ' When the source file is missing nothing is copied and 0 is returned, as Rename does.
        If IO.File.Exists(m_FullPathAndName) Then
            If pSilent Then
                ' This overload does not overwrite, so an existing destination makes the copy
                ' throw instead of returning 0.
                My.Computer.FileSystem.CopyFile(m_FullPathAndName, pNewName)
            Else
                ' With AllDialogs the user sees progress and replace prompts; cancelling throws
                ' OperationCanceledException, which propagates to the caller.
                My.Computer.FileSystem.CopyFile(m_FullPathAndName, _
                    pNewName, _
                    Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, _
                    Microsoft.VisualBasic.FileIO.UICancelOption.ThrowException)
            End If

            Return 1
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' There is no existence check here, so a missing file makes DeleteFile throw instead of
    ''' returning 0; 1 is returned whenever no exception occurs.
    ''' </summary>
    Public Function Delete(ByVal pSilent As Boolean) As Int32 Implements ISSFile.Delete
        ' Delete and Recycle call FileIO.FileSystem directly: Mono's My.Computer.FileSystem.DeleteFile
        ' with UI options deletes a directory of that name instead of the file.

        If pSilent Then
            ' Even the silent path uses OnlyErrorDialogs, so error dialogs can still appear.
            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(m_FullPathAndName, _
                Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
        Else
            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(m_FullPathAndName, _
                Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, _
                Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
        End If

        Return 1

    End Function

    ''' <summary>
    ''' Only the dialog methods set this, and only to True on OK; nothing in this class sets it back
    ''' to False, so the caller must reset it before each dialog to read one result.
    ''' </summary>
    Public Property ResultOK() As Boolean Implements ISSFile.ResultOK
        Get
            Return _ResultOK
        End Get
        Set(ByVal value As Boolean)
            _ResultOK = value
        End Set
    End Property

    ''' <summary>
    ''' Checked on each read against the current full path, so it follows changes made on disk.
    ''' </summary>
    Public ReadOnly Property Exists() As Boolean Implements ISSFile.Exists
        Get
            Return IO.File.Exists(m_FullPathAndName)
        End Get
    End Property

    ''' <summary>
    ''' Setting this goes through Set_Path_And_Name, which refills Path and Name, unlike setting
    ''' those two directly.
    ''' </summary>
    Public Property FullPathAndName() As String Implements ISSFile.FullPathAndName
        Get
            Return m_FullPathAndName
        End Get
        Set(ByVal Value As String)
            Set_Path_And_Name(Value)
        End Set
    End Property

    ''' <summary>
    ''' Writing Name or Path changes only that field; FullPathAndName, which every file operation
    ''' uses, stays the same.
    ''' </summary>
    Public Property Name() As String Implements ISSFile.Name
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public Property Path() As String Implements ISSFile.Path
        Get
            Return m_Path
        End Get
        Set(ByVal Value As String)
            m_Path = Value
        End Set
    End Property

    ''' <summary>
    ''' Same as Delete but sends the file to the recycle bin; a missing file also throws here.
    ''' </summary>
    Public Function Recycle(ByVal pSilent As Boolean) As Int32 Implements ISSFile.Recycle

        If pSilent Then
            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(m_FullPathAndName, _
                Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
        Else
            Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(m_FullPathAndName, _
                Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, _
                Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
        End If

        Return 1

    End Function

    ''' <summary>
    ''' After either branch FullPathAndName still holds the old path, so Exists reads False until
    ''' the caller sets the new one.
    ''' </summary>
    Public Function Rename(ByVal pNewName As String, _
        ByVal pSilent As Boolean) As Int32 Implements ISSFile.Rename

        If IO.File.Exists(m_FullPathAndName) Then
            If pSilent Then
                ' RenameFile takes a bare file name for the new name and keeps the file in its
                ' folder.
                My.Computer.FileSystem.RenameFile(m_FullPathAndName, pNewName)
            Else
                ' The interactive branch copies with dialogs, then deletes the original
                ' permanently; a cancelled copy throws before the delete, so the original is kept.
                Me.CopyFile(pNewName, False)
                Me.Delete(True)
            End If

            Return 1
        Else
            Return 0
        End If

    End Function

    Public Sub ShowOpenDialog(ByVal pTitle As String, _
        ByVal pFilter As String) Implements ISSFile.ShowOpenDialog

        ' On Cancel no fields change, so the earlier path and ResultOK value remain.
        Dim lOpenFileDialog As New OpenFileDialog()
        lOpenFileDialog.Title = pTitle
        ' Callers may separate filter parts with NUL characters; they are turned into the "|"
        ' separators the dialog expects, e.g. "Text" NUL "*.txt" becomes "Text|*.txt".
        lOpenFileDialog.Filter = pFilter.Replace(vbNullChar, "|")
        lOpenFileDialog.Multiselect = False

        If lOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Me.ResultOK = True

            Set_Path_And_Name(lOpenFileDialog.FileName)

        End If

        lOpenFileDialog = Nothing

    End Sub

    ''' <summary>
    ''' Like ShowOpenDialog; for a new file name that does not exist yet, Set_Path_And_Name leaves
    ''' Path and Name empty while FullPathAndName holds the chosen path.
    ''' </summary>
    Public Sub ShowSaveDialog(ByVal pTitle As String, _
          ByVal pFilter As String) Implements ISSFile.ShowSaveDialog

        Dim lSaveFileDialog As New SaveFileDialog()
        lSaveFileDialog.Title = pTitle
        lSaveFileDialog.Filter = pFilter.Replace(vbNullChar, "|")

        If lSaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Me.ResultOK = True

            Set_Path_And_Name(lSaveFileDialog.FileName)

        End If

        lSaveFileDialog = Nothing

    End Sub

    ''' <summary>
    ''' Returns the chosen folder, or String.Empty on Cancel; unlike the file dialogs it does not
    ''' change the current file path.
    ''' </summary>
    Public Function ShowFolderDialog(ByVal pTitle As String) As String Implements ISSFile.ShowFolderDialog

        Dim lFolderDialog As New Windows.Forms.FolderBrowserDialog
        lFolderDialog.Description = pTitle
        Dim lFolderDialogResult As DialogResult
        lFolderDialogResult = lFolderDialog.ShowDialog()

        If lFolderDialogResult <> DialogResult.OK Then

            lFolderDialog = Nothing
            Return (String.Empty)

        End If

        Me.ResultOK = True

        Return (lFolderDialog.SelectedPath)

    End Function

    ''' <summary>
    ''' The result always ends in a backslash, so callers can append a file name directly.
    ''' </summary>
    Public Function TempPath() As String Implements ISSFile.TempPath

        Dim lPath = IO.Path.GetTempPath

        If Not lPath.EndsWith("\") Then lPath &= "\"

        Return (lPath)

    End Function

    ''' <summary>
    ''' Returns the selected full paths joined by commas, e.g. two files give "C:\a.txt,C:\b.txt",
    ''' or String.Empty on Cancel; the current file path is not changed.
    ''' </summary>
    Public Function ShowMultiSelectOpenDialogCsv(pTitle As String, pFilter As String) As String Implements ISSFile.ShowMultiSelectOpenDialogCsv

        Dim lOpenFileDialog As New OpenFileDialog()

        Dim lFiles As String = String.Empty

        lOpenFileDialog.Title = pTitle
        lOpenFileDialog.Filter = pFilter.Replace(vbNullChar, "|")
        lOpenFileDialog.Multiselect = True

        If lOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Me.ResultOK = True

            lFiles = Join(lOpenFileDialog.FileNames, ",")

        End If

        Return (lFiles)

    End Function

    '10.26.2011
    Public Sub ShowOpenDialogEx(ByVal pTitle As String, ByVal pFilter As String, ByVal pDefaultFolder As String) Implements ISSFile.ShowOpenDialogEx

        Dim lOpenFileDialog As New OpenFileDialog()

        lOpenFileDialog.Title = pTitle
        lOpenFileDialog.Filter = pFilter.Replace(vbNullChar, "|")
        lOpenFileDialog.Multiselect = False
        ' Same as ShowOpenDialog except the dialog opens in pDefaultFolder.
        lOpenFileDialog.InitialDirectory = pDefaultFolder

        If lOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Me.ResultOK = True

            Me.Set_Path_And_Name(lOpenFileDialog.FileName)

        End If

        lOpenFileDialog = Nothing

    End Sub


    ''' <summary>
    ''' Always stores the given full path, but fills Path and Name only when the file already
    ''' exists, so for a missing file both become String.Empty.
    ''' </summary>
    Private Sub Set_Path_And_Name(ByVal pFileName As String)

        m_Path = String.Empty
        m_Name = String.Empty
        m_FullPathAndName = pFileName

        If IO.File.Exists(pFileName) Then

            Dim lFI As New IO.FileInfo(pFileName)

            m_Path = lFI.DirectoryName
            m_Name = lFI.Name

            lFI = Nothing

        End If

    End Sub

End Class
#End Region

#Region " SSFonts "
<Guid("A5409701-597C-4f85-996D-51C909A38C45")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("ObraVan.SSFonts")>
Public Class SSFonts
    Implements ISSFonts

    ''' <summary>
    ''' Builds a semicolon-separated list of installed font family names, e.g. three families give
    ''' "A;B;C", with no trailing separator; with no fonts installed it returns String.Empty.
    ''' </summary>
    Public Function FontListForComboBox() As String Implements ISSFonts.FontListForComboBox

        Using lInstalledFontCollection As New System.Drawing.Text.InstalledFontCollection
            Dim lFontList As String = String.Empty
            For Each lFontFamily In lInstalledFontCollection.Families
                ' The empty check keeps a leading separator off the first name.
                If lFontList = String.Empty Then
                    lFontList = lFontFamily.Name
                Else
                    lFontList &= ";" & lFontFamily.Name
                End If
            Next
            Return (lFontList)
        End Using

    End Function

End Class
#End Region

End Namespace
