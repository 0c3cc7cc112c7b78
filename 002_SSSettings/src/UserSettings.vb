' Keeps per-user connection strings and application settings in an XML config file under the
' user's local application data folder, creating the folder and a skeleton file on first use. The
' constructor loads the whole file into one XmlDocument, and get_Section locates the top-level
' section that each indexed property reads or edits in memory. Setters raise the shared m_Changed
' flag only when a stored value actually differs, and Save writes the file only while that flag is
' set. Connection strings are stored encrypted and decrypted on read, while app settings stay
' plain text. Disposing calls Save once, so a Using block persists pending edits.
Imports System.Xml
Imports System.Configuration
Imports SSEncrypt

#Region " UserSettings Class "

''' <summary>
''' Provides a way to store per-user settings in an XML file.
''' </summary>

Public Class UserSettings : Implements IDisposable

#Region " Member Variables "

    ''' <summary>
    ''' Full path of the settings file, fixed by the constructor and reused by create_New_File and
    ''' Save.
    ''' </summary>
    Private m_FileName As String

    ''' <summary>
    ''' Set by either property setter when the document is edited, and cleared only after Save
    ''' writes the file.
    ''' </summary>
    Private m_Changed As Boolean = False
    Private m_Doc As XmlDocument

    ''' <summary>
    ''' Lets repeated Dispose calls save only on the first call.
    ''' </summary>
    Private m_Disposed As Boolean = False

#End Region

#Region " Construction, Destruction "

    ''' <summary>
    ''' Constructs a new instance of the <see cref="UserSettings"></see> class, and loads the application settings.
    ''' </summary>

    Public Sub New()
        Dim appDataPath As String
        ' The backslash checks keep exactly one separator between parts, giving a path such as
        ' <local app data>\<folder>\UserSettings.config.
        appDataPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)
        If Not appDataPath.EndsWith("\") Then
            appDataPath &= "\"
        End If

        appDataPath &= "Smart Service"
        ' The folder must exist before create_New_File saves into it.
        If (Not System.IO.Directory.Exists(appDataPath)) Then
            System.IO.Directory.CreateDirectory(appDataPath)
        End If

        m_FileName = appDataPath
        If Not m_FileName.EndsWith("\") Then
            m_FileName &= "\"
        End If

        m_FileName &= "UserSettings.config"

        ' Only a missing file gets the skeleton; an existing file is loaded as is, so a malformed
        ' one makes Load throw.
        If Not System.IO.File.Exists(m_FileName) Then create_New_File()
        m_Doc = New XmlDocument
        m_Doc.Load(m_FileName)
    End Sub

    ''' <summary>
    ''' Writes a configuration root holding an empty connectionStrings element. No appSettings
    ''' section is created here; the AppSetting setter adds it on demand.
    ''' </summary>
    Private Sub create_New_File()
        Dim doc As New XmlDocument
        doc.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><configuration></configuration>")
        doc.DocumentElement.AppendChild(doc.CreateNode(XmlNodeType.Element, "connectionStrings", ""))
        doc.Save(m_FileName)
    End Sub

    ''' <summary>
    ''' Scans only the root's direct children by exact name and returns the first match, or Nothing
    ''' so setters can create the section.
    ''' </summary>
    Private Function get_Section(ByVal pSectionName As String) As XmlNode
        For Each node As XmlNode In m_Doc.DocumentElement.ChildNodes
            If node.Name = pSectionName Then Return node
        Next
        Return Nothing
    End Function

#End Region

#Region " Public Access Properties "

    ''' <summary>
    ''' Gets or sets a connection string setting
    ''' </summary>
    ''' <value>Connection String Setting</value>
    ''' <param name="pName">The name of the connection string to get or set</param>

    Default Public Property ConnectionStringSetting(ByVal pName As String) As ConnectionStringSettings
        Get
            Dim section As XmlNode = get_Section("connectionStrings")
            Dim enc As New Encryption
            ' A missing section is treated the same as a missing name.
            If section Is Nothing Then Return Nothing
            For Each member As XmlNode In section.ChildNodes
                ' Only add elements are considered, and a matched element must carry name,
                ' connectionString and providerName attributes, because each Value is read
                ' directly.
                If member.Name = "add" AndAlso member.Attributes("name").Value = pName Then
                    ' The stored text is decrypted with the same EncryptionLib.SSEncrypt option
                    ' the setter encrypts with.
                    Return New ConnectionStringSettings(member.Attributes("name").Value, enc.DecryptEx(member.Attributes("connectionString").Value, EncryptionLib.SSEncrypt), member.Attributes("providerName").Value)
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal value As ConnectionStringSettings)
            Dim section As XmlNode = get_Section("connectionStrings")
            Dim match As Boolean = False
            Dim enc As New Encryption
            If section Is Nothing Then
                ' AppendChild returns the added node, so section then refers to the new element.
                section = m_Doc.DocumentElement.AppendChild(m_Doc.CreateNode(XmlNodeType.Element, "connectionStrings", ""))
            End If
            For Each member As XmlNode In section.ChildNodes
                If member.Name = "add" AndAlso member.Attributes("name").Value = pName Then
                    match = True
                    ' Comparing decrypted text with the new value means re-setting an unchanged
                    ' string neither re-encrypts it nor flags a change.
                    If enc.DecryptEx(member.Attributes("connectionString").Value, EncryptionLib.SSEncrypt) <> value.ConnectionString Then
                        member.Attributes("connectionString").Value = enc.EncryptEx(value.ConnectionString, EncryptionLib.SSEncrypt)
                        m_Changed = True
                    End If
                    If member.Attributes("providerName").Value <> value.ProviderName Then
                        member.Attributes("providerName").Value = value.ProviderName
                        m_Changed = True
                    End If
                    ' Only the first matching entry is updated.
                    Exit For
                End If
            Next
            If Not match Then
                ' A new entry is appended at the end of the section.
                Dim item As XmlNode = section.AppendChild(m_Doc.CreateNode(XmlNodeType.Element, "add", ""))
                item.Attributes.Append(m_Doc.CreateAttribute("name")).Value = value.Name
                item.Attributes.Append(m_Doc.CreateAttribute("connectionString")).Value = enc.EncryptEx(value.ConnectionString, EncryptionLib.SSEncrypt)
                item.Attributes.Append(m_Doc.CreateAttribute("providerName")).Value = value.ProviderName
                m_Changed = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets an application setting
    ''' </summary>
    ''' <value>The value of the application setting</value>
    ''' <param name="pName">The name of the setting</param>

    Public Property AppSetting(ByVal pName As String) As String
        Get
            Dim section As XmlNode = get_Section("appSettings")
            If section Is Nothing Then Return Nothing
            For Each member As XmlNode In section.ChildNodes
                ' Lookup is by the key attribute, and entries must carry both key and value
                ' attributes.
                If member.Name = "add" AndAlso member.Attributes("key").Value = pName Then
                    Return member.Attributes("value").Value
                End If
            Next
            Return Nothing
        End Get
        Set(ByVal value As String)
            Dim section As XmlNode = get_Section("appSettings")
            Dim match As Boolean = False
            If section Is Nothing Then
                section = m_Doc.DocumentElement.AppendChild(m_Doc.CreateNode(XmlNodeType.Element, "appSettings", ""))
            End If
            For Each member As XmlNode In section.ChildNodes
                If member.Name = "add" AndAlso member.Attributes("key").Value = pName Then
                    match = True
                    If member.Attributes("value").Value <> value Then
                        member.Attributes("value").Value = value
                        m_Changed = True
                    End If
                    Exit For
                End If
            Next
            If Not match Then
                Dim item As XmlNode = section.AppendChild(m_Doc.CreateNode(XmlNodeType.Element, "add", ""))
                item.Attributes.Append(m_Doc.CreateAttribute("key")).Value = pName
                item.Attributes.Append(m_Doc.CreateAttribute("value")).Value = value
                m_Changed = True
            End If
        End Set
    End Property

#End Region

#Region " Public Saving Methods "

    ''' <summary>
    ''' Saves changes to the file system
    ''' </summary>

    Public Sub Save()
        ' An unchanged document skips the disk write; for example, setting AppSetting("x") to its
        ' current value and then calling Save writes nothing.
        If m_Changed Then
            m_Doc.Save(m_FileName)
            m_Changed = False
        End If
    End Sub

#End Region

#Region " Clean-up "

    ''' <summary>
    ''' Disposes of the object.
    ''' </summary>
    ''' <param name="disposing">True or false to clean-up managed objects</param>

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Pending edits are saved on the first call whatever the disposing argument is.
        If Not m_Disposed Then
            Save()
        End If
        m_Disposed = True
    End Sub

#End Region

#Region "IDisposable Implementation"

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

#End Region
