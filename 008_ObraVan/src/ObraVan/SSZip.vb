' Writes a zip archive of the listed files for COM callers, who pass any collection object
' exposing Count and a 1-based Item, reached by late binding. Each existing file is read whole
' into memory and stored deflated under its bare file name, stamped with the current time.
Namespace ObraVan

<System.Runtime.InteropServices.Guid("05EDC3DC-5BFD-45a9-99D5-E9B290B28DFC")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.ProgId("ObraVan.SSZip")> _
Public Class SSZip
    Implements ISSZip

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Count and Item are looked up by name through reflection, and items are read from index 1 to
    ''' Count. File.Create overwrites any existing archive with the same name.
    ''' </summary>
    Public Function CreateZipFile(pZipFileName As String, pSourceFileNameCollection As Object) As Integer Implements ISSZip.CreateZipFile
        Dim c As Type = pSourceFileNameCollection.GetType
        Dim FileCount As Integer = CInt(c.InvokeMember("Count", Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.GetProperty, Nothing, pSourceFileNameCollection, Nothing))
        Dim ReturnValue As Integer = 0
        Using zipFileStream As IO.FileStream = IO.File.Create(pZipFileName)
            Using ZipStream As ICSharpCode.SharpZipLib.Zip.ZipOutputStream = New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(zipFileStream)

                For I As Integer = 1 To FileCount
                    Dim aSourceFileName As String = CStr(c.InvokeMember("Item", Reflection.BindingFlags.InvokeMethod Or Reflection.BindingFlags.GetProperty, Nothing, pSourceFileNameCollection, New Object() {I}))
                    zip_File(aSourceFileName, ZipStream)
                    ' Counts every name, including files that zip_File skipped because they do not
                    ' exist, so the result is the number of names processed rather than entries
                    ' written.
                    ReturnValue += 1
                Next

                ' Finish writes the zip central directory; without it the archive cannot be read.
                ZipStream.Finish()
                ZipStream.Close()
                zipFileStream.Close()
            End Using
        End Using

        Return ReturnValue
    End Function

    ''' <summary>
    ''' A missing file is skipped silently. The entry name drops the folder, so two files with the
    ''' same name in different folders produce entries with the same name.
    ''' </summary>
    Private Sub zip_File(pSourceFileName As String, pZos As ICSharpCode.SharpZipLib.Zip.ZipOutputStream)
        Dim aFI As New IO.FileInfo(pSourceFileName)
        If aFI.Exists = True Then
            Using StreamToZip As New IO.FileStream(pSourceFileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                ' An upper bound of Length - 1 gives exactly Length bytes; for an empty file it is
                ' -1, which gives a zero-length array and an empty entry.
                Dim fileContents(CInt(StreamToZip.Length - 1)) As Byte
                StreamToZip.Read(fileContents, 0, CInt(StreamToZip.Length))
                StreamToZip.Close()

                Dim zipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry(aFI.Name)
                zipEntry.CompressionMethod = ICSharpCode.SharpZipLib.Zip.CompressionMethod.Deflated
                zipEntry.Size = fileContents.Length
                zipEntry.DateTime = DateTime.Now

                pZos.PutNextEntry(zipEntry)
                pZos.Write(fileContents, 0, fileContents.Length)
            End Using
        End If

    End Sub

End Class

End Namespace
