' Unpacks the server's reply: decrypts the bytes with DownloadKey, then reads every zip entry
' fully into memory. Entries whose names start with "datatable_", in any case, go into DataTables
' as DownloadedDataFile; all others go into Attachments. Both lists are keyed by entry name and
' kept sorted.
Imports System.IO
Imports System.Data.SqlClient
Imports SSEncrypt

''' <summary>
''' Import the data files created by the Server
''' </summary>
Public Class DownloadedFiles

    Public DataTables As New SortedList(Of String, DownloadedDataFile)
    Public Attachments As New SortedList(Of String, DownloadedFile)
    ''' <summary>
    ''' ClientRequest encrypts uploads with UploadKey, while the constructor decrypts replies with
    ''' DownloadKey.
    ''' </summary>
    Public Shared UploadKey As Integer = 3
    Public Shared DownloadKey As Integer = 4

    Public Sub New(ByVal pEncryptedBytes As Byte())
        Dim enc As New Encryption
        extract_Files(enc.DecryptEx(pEncryptedBytes, DownloadKey))
    End Sub
    Private Sub extract_Files(ByVal pDecryptedBytes() As Byte)
        Dim zipFs As ICSharpCode.SharpZipLib.Zip.ZipInputStream = Nothing
        Dim entry As ICSharpCode.SharpZipLib.Zip.ZipEntry = Nothing
        Dim outputStream As MemoryStream = Nothing

        Try
            zipFs = New ICSharpCode.SharpZipLib.Zip.ZipInputStream(New MemoryStream(pDecryptedBytes))
            entry = zipFs.GetNextEntry()
            While Not entry Is Nothing
                outputStream = New MemoryStream()
                Dim cnt As Integer = 2048
                Dim cache As Byte() = New Byte(2047) {}
                ' Reads the current entry in 2048-byte chunks until Read returns 0.
                While True
                    cnt = zipFs.Read(cache, 0, cache.Length)
                    If cnt <= 0 Then Exit While
                    outputStream.Write(cache, 0, cnt)
                End While

                ' GetBuffer can be longer than the data, so only Length bytes are copied; an empty
                ' entry gives an empty array.
                Dim fileByts(CInt(outputStream.Length - 1)) As Byte
                Array.ConstrainedCopy(outputStream.GetBuffer(), 0, fileByts, 0, fileByts.Length)
                Dim fl As New DownloadedFile(entry.Name)
                fl.Contents = fileByts
                If fl.FileType = DownloadedFile.FileTypeEnum.DataTable Then
                    ' A duplicate entry name makes SortedList.Add throw.
                    DataTables.Add(entry.Name, New DownloadedDataFile(fl))
                ElseIf fl.FileType = DownloadedFile.FileTypeEnum.Attachment Then
                    Attachments.Add(entry.Name, fl)
                End If
                outputStream.Close()
                entry = zipFs.GetNextEntry()
            End While
        Finally
            entry = Nothing
            ' Runs even when reading fails; errors from Close are swallowed so the original
            ' exception is not replaced.
            If Not zipFs Is Nothing Then
                Try
                    zipFs.Close()
                Catch ex As Exception

                End Try
                zipFs = Nothing
            End If
            outputStream = Nothing
        End Try
    End Sub
End Class

Public Class DownloadedFile
    Public Enum FileTypeEnum As Int16
        DataTable = 0
        Attachment = 1
    End Enum

    Public Name As String = String.Empty
    Public ReadOnly Property FileType() As FileTypeEnum
        Get
            ' "userlogin.txt" or "C1\photo.jpg" would be classed as attachments.
            If Me.Name.ToLower.StartsWith("datatable_") Then
                Return FileTypeEnum.DataTable
            End If
            Return FileTypeEnum.Attachment
        End Get
    End Property
    Public Contents As Byte()
    Public Sub New(ByVal pName As String)
        Me.Name = pName
    End Sub
    ''' <summary>
    ''' Decodes Contents as UTF-8 text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim tempString As String
        Dim unicode As New System.Text.UTF8Encoding()
        Try
            tempString = unicode.GetString(Me.Contents)
        Finally
            unicode = Nothing
        End Try
        Return tempString
    End Function

End Class
