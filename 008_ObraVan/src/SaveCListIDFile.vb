Imports MiroRia.Data
Imports System.IO

''' <summary>
''' Each GetFileStream call overwrites the fields, so the properties describe only the most recent
''' file.
''' </summary>
Public Class SaveCListIDFile
    Private mBaseFileName As String
    Private mFileExt As String
    Private mFileName As String
    Private mFullPath As String
    Private mDirectory As String

    ''' <summary>
    ''' Opens a file stream for the requested path and file name.
    ''' </summary>
    ''' <param name="folderName">Directory name only (not full path, not including base file name, not file extension)</param>
    ''' <param name="baseFileName">File name only (not including directory, not file extension).</param>
    ''' <param name="fileExt">File extension. Can be with or without the dot. </param>
    ''' <returns>FileStream on success.</returns>
    ''' <remarks></remarks>
    Public Function GetFileStream(ByVal folderName As String, ByVal baseFileName As String, ByVal fileExt As String) As System.IO.FileStream

        If String.IsNullOrWhiteSpace(folderName) Then
            Throw New Exception("Invalid directory")
        End If

        mDirectory = folderName
        ' A blank base name becomes a new GUID string, so the file name is never empty.
        mBaseFileName = IIf(String.IsNullOrWhiteSpace(baseFileName), Guid.NewGuid.ToString, baseFileName)
        mFileExt = IIf(String.IsNullOrWhiteSpace(fileExt), ".unk", fileExt)
        ' The extension is normalised, e.g. "jpg" becomes ".jpg".
        If mFileExt(0) <> "."c Then
            mFileExt = mFileExt.Insert(0, ".")
        End If

        ' Invalid characters become "_", so the folder used can differ from folderName.
        ' DirectoryPath reports the one actually used.
        For Each c As Char In System.IO.Path.GetInvalidPathChars
            mDirectory = mDirectory.Replace(c, "_"c)
        Next

        ' The leading dot is a valid file-name character, so it survives this replacement.
        For Each c As Char In System.IO.Path.GetInvalidFileNameChars
            mBaseFileName = mBaseFileName.Replace(c, "_"c)
            mFileExt = mFileExt.Replace(c, "_"c)
        Next

        Dim fs As FileStream = Nothing
        Try


            'create the directory if it doesn't exist
            If Not Directory.Exists(mDirectory) Then Directory.CreateDirectory(mDirectory)

            'Build filename greater than 5 chars (1 char + '.' + 3 ext char)
            'NOTE It returns a uniquified file name in mFileName, and the full path
            BuildFileName()

            ' Create would overwrite an existing file, but BuildFileName has already chosen a name
            ' that did not exist when checked.
            fs = New FileStream(mFullPath, System.IO.FileMode.Create)

        Catch ex As Exception
            ' If the failure happens before BuildFileName, mFullPath still holds the path from the
            ' previous call.
            Throw New Exception(String.Format("GetFileStream Error{0}Directory: {3}{0}Path: {2}{0}{1}", vbCrLf, ex.ToString, mFullPath, mDirectory))
        End Try

        Return fs

    End Function

    ''' <summary>
    ''' Saves a byte array as a file.
    ''' </summary>
    ''' <param name="bytes">The file data.</param>
    ''' <param name="folderName">Directory name only (not full path, not including base file name, not file extension)</param>
    ''' <param name="baseFileName">File name only (not including directory, not file extension).</param>
    ''' <param name="fileExt">File extension. Can be with or without the dot. </param>
    ''' <returns>True if successful</returns>
    ''' <remarks></remarks>
    Public Function SaveFile(ByVal bytes() As Byte, ByVal folderName As String, ByVal baseFileName As String, ByVal fileExt As String) As Boolean

        ' An empty array is rejected here; a Nothing array fails when Length is read.
        If bytes.Length < 1 Then
            Throw New Exception("Invalid or empty file contents")
        End If

        Dim fs As System.IO.FileStream = GetFileStream(folderName, baseFileName, fileExt)

        Dim sts As Boolean = False

        Try

            fs.Write(bytes, 0, bytes.Length)
            ' The Finally block disposes again after Close, which FileStream allows.
            fs.Close()
            sts = True

        Catch ex As Exception
            Throw New Exception(String.Format("SaveFile Path: {2}{0}{1}", vbCrLf, ex.ToString, mFullPath))
        Finally
            If Not fs Is Nothing Then
                fs.Dispose()
            End If
        End Try

        Return sts

    End Function

    ''' <summary>
    ''' Saves a byte array as a file. Ensures path exists for the image area from tblSetup
    ''' </summary>
    ''' <param name="db">Passed <see cref="MiroRia.Data"></see> Database object.</param>
    ''' <param name="bytes">The file data.</param>
    ''' <param name="clistId">Directory name only (not full path, not including base file name, not file extension)</param>
    ''' <param name="baseFileName">File name only (not including directory, not file extension).</param>
    ''' <param name="fileExt">File extension. Can be with or without the dot. </param>
    ''' <returns>True if successful</returns>
    ''' <remarks>Used to ensue images directory exists</remarks>
    Public Function SaveFile(ByVal db As MiroRia.Data.Database, ByVal bytes() As Byte, ByVal clistId As String, ByVal baseFileName As String, ByVal fileExt As String) As Boolean

        Return SaveFile(bytes, System.IO.Path.Combine(UNCPath(db), clistId), baseFileName, fileExt)

    End Function

    Public Sub DeleteFile(ByVal db As MiroRia.Data.Database, ByVal clistId As String, ByVal fname As String)

        ' A missing folder is created instead, since there is then nothing to delete.
        Dim fullPath As String = System.IO.Path.Combine(UNCPath(db), clistId)

        'create the directory if it doesn't exist
        If Not Directory.Exists(fullPath) Then
            Directory.CreateDirectory(fullPath)
        Else

            Dim fullFname As String = System.IO.Path.Combine(fullPath, fname)

            If File.Exists(fullFname) Then
                File.Delete(fullFname)
            End If
        End If


    End Sub

    Public Sub TestImagesDirWriteDelete(ByVal db As MiroRia.Data.Database)

        Dim fullPath As String = UNCPath(db)

        'create the directory if it doesn't exist
        If Not Directory.Exists(fullPath) Then Directory.CreateDirectory(fullPath)

        ' Uses a fixed probe name. The write and delete prove both permissions, and any failure
        ' propagates to the caller.
        Dim fullFname As String = System.IO.Path.Combine(fullPath, "3a34778d.002")

        If File.Exists(fullFname) Then
            File.Delete(fullFname)
        End If

        Using st As StreamWriter = File.CreateText(fullFname)
            st.WriteLine("This is only a test.")
            st.Flush()
            st.Close()
        End Using
        File.Delete(fullFname)

    End Sub

    'Must set Base File Name
    Private Sub BuildFileName()

        Dim origFileName As String = mBaseFileName

        mFileName = mBaseFileName & mFileExt
        mFullPath = System.IO.Path.Combine(mDirectory, mFileName)

        ' The base name is cut one character at a time until the path fits in 259 characters. For
        ' example, a 250-character directory plus a separator and ".jpg" leaves room for 4
        ' characters.
        Do While mFullPath.Length > 259
            If mBaseFileName.Length <= 1 Then
                Throw New Exception(String.Format("Directory name is too long.  Directory: '{0}', Original File Name: {1}", mDirectory, origFileName))
            End If

            mBaseFileName = Left(mBaseFileName, mBaseFileName.Length - 1)
            mFileName = mBaseFileName & mFileExt
            mFullPath = System.IO.Path.Combine(mDirectory, mFileName)
        Loop

        Dim ix As Integer = 1

        ' Numbering starts at 2, e.g. "photo.jpg" taken gives "photo (2).jpg". At 1000000 the loop
        ' stops with the current name even if that file exists.
        Do While File.Exists(mFullPath) AndAlso ix < 1000000
            ix += 1
            mFileName = String.Format("{0} ({1}){2}", mBaseFileName, ix.ToString, mFileExt)
            mFullPath = System.IO.Path.Combine(mDirectory, mFileName)

            Do While mFullPath.Length > 259
                If mBaseFileName.Length <= 1 Then
                    Throw New Exception(String.Format("Directory name is too long to make file name unique.  Directory: '{0}', Original File Name: {1}", mDirectory, origFileName))
                End If

                ' The number is kept while the base is shortened, and the shorter base carries
                ' over to later numbers.
                mBaseFileName = Left(mBaseFileName, mBaseFileName.Length - 1)
                mFileName = String.Format("{0} ({1}){2}", mBaseFileName, ix.ToString, mFileExt)
                mFullPath = System.IO.Path.Combine(mDirectory, mFileName)
            Loop
        Loop

    End Sub

    Private Function UNCPath(ByVal db As MiroRia.Data.Database) As String

        ' ImagesDir is read on every call; a blank value throws ApplicationException.
        Dim dir As String = db.Execute_Scalar_String("Select top 1 ImagesDir from dbo.tblSetup with (NoLock)")
        If String.IsNullOrWhiteSpace(dir) Then
            Throw New ApplicationException("Invalid ImagesDir setting in tblSetup")
        End If

        Return dir

    End Function

    'Returns the full path
    Public ReadOnly Property FullPath() As String
        Get
            Return mFullPath
        End Get
    End Property

    'Returns the file extension
    Public ReadOnly Property FileExt() As String
        Get
            Return mFileExt
        End Get
    End Property

    'Returns the filename without extension
    Public ReadOnly Property BaseFileName() As String
        Get
            Return mBaseFileName
        End Get
    End Property

    'Returns the filename with extension
    Public ReadOnly Property FileName() As String
        Get
            Return mFileName
        End Get
    End Property

    Public ReadOnly Property DirectoryPath() As String
        Get
            Return mDirectory
        End Get
    End Property

End Class
