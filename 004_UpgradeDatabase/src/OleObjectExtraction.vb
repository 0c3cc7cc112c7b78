' Exports the OLE objects stored in the XPicture column of each table row as files under a base
' folder, then records each result in tblCorrespondence. Do_It reads the fixed OLE header through
' CopyStructure, takes the class and name strings the header points to, and branches on object
' type and on the first seven characters of the class name. A linked object yields the path it
' points to. An embedded object is cut out of the blob by format-specific scanning, given a unique
' path by get_File_Name, and written by save_Bytes or do_Office_Document. The row's file name and
' export flag are then updated through the source Database.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Public Class OleObjectExtraction
  Implements IDisposable

  Private disposedValue As Boolean ' To detect redundant calls


  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi, pack:=1)>
  Private Structure PT
    Public width As Short
    Public Height As Short
  End Structure

  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi, Pack:=1)>
  Private Structure OBJECTHEADER
    Public Signature As Short
    Public HeaderSize As Short
    Public ObjectType As Integer
    Public NameLen As Short
    Public ClassLen As Short
    Public NameOffset As Short
    Public ClassOffset As Short
    Public ObjectSize As PT
  End Structure

  Private Const OT_LINK As Integer = 1
  Private Const OT_EMBEDDED As Integer = 2
  Private Const OT_STATIC As Integer = 3
  Private m_Table As DataTable
  Private m_BaseFolder As String
  Private m_Source As Database
  ''' <summary>
  ''' The base folder gets a trailing backslash so get_File_Name can build paths by plain
  ''' concatenation.
  ''' </summary>
  Public Sub New(ByRef pSource As Database, ByRef pTable As DataTable, pBaseFolder As String)
    m_Source = pSource
    m_Table = pTable
    m_BaseFolder = pBaseFolder
    If Not m_BaseFolder.EndsWith("\") Then m_BaseFolder += "\"
  End Sub
  Public Sub Do_It()
    For Each xRow As DataRow In m_Table.Rows
      ' Each row must hold a byte array in XPicture; XFileName, XCounter and CListId are read
      ' later for naming and for the update.
      Dim xPicture() As Byte = xRow.Item("XPicture")

      Dim xOleHeader As New OBJECTHEADER
      ' The header is the first 20 bytes of the blob; the empty structure only tells CopyStructure
      ' which type to build.
      xOleHeader = CopyStructure(xPicture, xOleHeader, 0, Marshal.SizeOf(xOleHeader))
      Dim xOleClass As String = ""
      ' ClassLen counts the terminating NUL, so the bound ClassLen - 2 reads ClassLen - 1
      ' characters: a ClassLen of 14 gives the 13-character name Excel.Sheet.8.
      For Idx As Integer = 0 To xOleHeader.ClassLen - 2
        xOleClass += Chr(xPicture(xOleHeader.ClassOffset + Idx))
      Next
      Dim xOleName As String = ""
      For Idx As Integer = 0 To xOleHeader.NameLen - 2
        xOleName += Chr(xPicture(xOleHeader.NameOffset + Idx))
      Next

      ' Start of the data after the header and class name, for example 20 + 24 + 14 = 58; the
      ' link, pdf and rtf branches scan from here and office documents are cut here.
      Dim xThumbnailOffset As Integer = xOleHeader.HeaderSize + 24 + xOleHeader.ClassLen

      ' Static objects are relabelled so that Left(xOleClass, 7) gives OT_STAT, which matches no
      ' case and falls through to Case Else.
      If xOleHeader.ObjectType = OT_STATIC Then xOleClass = "OT_STATIC"
      Dim xTypeName As String = String.Empty
      Dim xItemName As String = String.Empty
      Dim xFile As FileInfo = Nothing
      If xOleHeader.ObjectType = OT_LINK Then
        'Handle Link
        Dim xHyperlinkBytes(xPicture.Length - xThumbnailOffset - 1) As Byte
        Array.Copy(xPicture, xThumbnailOffset, xHyperlinkBytes, 0, xPicture.Length - xThumbnailOffset)
        Dim xHyperLink As String = Encoding.ASCII.GetString(xHyperlinkBytes)
        ' Steps back one character from :\ to include the drive letter, or falls back to a UNC
        ' path. The path ends at the first NUL, so bytes xxC:\docs\a.doc followed by a NUL give
        ' C:\docs\a.doc.
        Dim xHyperLinkStartsAt As Integer = xHyperLink.IndexOf(":\") - 1
        If xHyperLinkStartsAt < 0 Then xHyperLinkStartsAt = xHyperLink.IndexOf("\\")
        If xHyperLinkStartsAt >= 0 Then
          xHyperLink = xHyperLink.Substring(xHyperLinkStartsAt)
          xHyperLinkStartsAt = xHyperLink.IndexOf(Chr(0))
          xHyperLink = xHyperLink.Substring(0, xHyperLinkStartsAt)
          ' Paths of four characters or fewer are ignored, so xFile stays Nothing and the row is
          ' not updated.
          If xHyperLink.Length > 4 Then
            xFile = New FileInfo(xHyperLink)
          End If
        End If
      Else
        ' Only seven characters are compared, so Word.Document.8 and Word.Document.12 both match
        ' Word.Do.
        Select Case Left(xOleClass, 7)
          Case "Package"
            'Embedded package or static object
            'Origin of JUN5035
            Dim zStartIndex As Integer = &H40
            'Skip Stg
            zStartIndex += 4
            'Skip CLSID
            zStartIndex += 2
            'Skip TypeName
            Dim xChar As Byte = 1 ''Any number
            ' Each string is read up to and including its NUL byte, which ends up in xTypeName;
            ' get_File_Name strips trailing NULs before using it.
            While xChar
              xChar = CInt(xPicture(zStartIndex))
              xTypeName += Chr(xChar)
              zStartIndex += 1
            End While
            'Skip ItemName
            xChar = 1
            While xChar
              xChar = CInt(xPicture(zStartIndex))
              xItemName += Chr(xChar)
              zStartIndex += 1
            End While
            'Skip DWORD reserved
            zStartIndex += 4
            'Get WORD object class name size (-1 incl NULL)
            Dim xClassNameLen = CopyInt16(xPicture, zStartIndex)
            'Skip itemname \0 terminator
            zStartIndex += 2
            'Skip DWORD reserved
            zStartIndex += 2
            'Skip ClassName
            zStartIndex += xClassNameLen
            'Get DWORD object content size (-1)
            Dim xNativeDataLen As Integer = CopyInt32(xPicture, zStartIndex)
            'Skip size as we have it already in xNativeDataLen
            zStartIndex += 4
            'Sanity check
            'Make sure there are enough bytes in the picture to copy
            If xPicture.Length - zStartIndex < xNativeDataLen Then GoTo SkipTheRestOfTheWildWonderfulWorldOfWin98UnfriendlyOleData
            ' The package's type name is the preferred file name, with the row's saved file name
            ' and then XCounter as fallbacks, and no extension is forced.
            xFile = get_File_Name(xTypeName, xRow.Item("XFileName").ToString,
                                  xRow.Item("XCounter").ToString, xRow.Item("CListId").ToString, String.Empty)
            save_Bytes(xPicture, zStartIndex, xNativeDataLen, xFile.FullName)
          Case "AcroExc"
            'Embedded pdf file
            Dim xPdfBytes As Byte() = New Byte(xPicture.Length - xThumbnailOffset - 1) {}
            Array.Copy(xPicture, xThumbnailOffset, xPdfBytes, 0, xPicture.Length - xThumbnailOffset)
            Dim xPdfString As String = Encoding.ASCII.GetString(xPdfBytes)
            ' The pdf runs from the first %PDF to the end of the first %%EOF; the + 5 moves past
            ' the five marker characters.
            Dim xPdfOffset As Integer = xPdfString.IndexOf("%PDF")
            Dim xEofOffset As Integer = xPdfString.IndexOf("%%EOF") + 5
            ' After this trim, do_Office_Document with version 0 shifts the bytes left by
            ' xPdfOffset so the saved file starts at %PDF.
            ReDim Preserve xPdfBytes(xEofOffset)
            xFile = get_File_Name(xOleName & " " & xRow.Item("XCounter").ToString, String.Empty, String.Empty,
                                  xRow.Item("CListId").ToString, ".pdf")
            do_Office_Document(xPdfBytes, xPdfOffset, xFile.FullName, 0)
          Case "Excel.S", "Word.Do", "Word.Pi", "PowerPo"
            'Embedded office document
            'Origin of AUG0128
            xFile = get_File_Name(xOleName & " " & xRow.Item("XCounter").ToString, String.Empty, String.Empty,
                                  xRow.Item("CListId").ToString, get_Office_Extension(xOleClass))
            ' The version from the class name picks the path in do_Office_Document: 10 and up
            ' extracts a zip package, lower versions keep everything after xThumbnailOffset.
            do_Office_Document(xPicture, xThumbnailOffset, xFile.FullName, get_Office_Version(xOleClass))
          Case "WordPad"
            'Embedded rtf file
            Dim xRtfBytes As Byte() = New Byte(xPicture.Length - xThumbnailOffset - 1) {}
            Array.Copy(xPicture, xThumbnailOffset, xRtfBytes, 0, xPicture.Length - xThumbnailOffset)
            Dim xRtfString As String = Encoding.ASCII.GetString(xRtfBytes)
            Dim xRtfOffset As Integer = xRtfString.IndexOf("{\rtf")
            xRtfString = xRtfString.Substring(xRtfOffset)
            Dim xOpenBraces As Integer = 0
            Dim xCloseBraces As Integer = 0
            ' Stops at the first point where every opened brace is closed, which ends the outer
            ' RTF group; for {\rtf1{\b x}} that is the last character. If the braces never
            ' balance, nothing is written and xFile stays Nothing.
            For Idx As Integer = 0 To xRtfString.Length - 1
              If xRtfString.Substring(Idx, 1).CompareTo("{") = 0 Then
                xOpenBraces += 1
              ElseIf xRtfString.Substring(Idx, 1).CompareTo("}") = 0 Then
                xCloseBraces += 1
              End If
              If xOpenBraces > 0 AndAlso xOpenBraces = xCloseBraces Then
                xRtfString = xRtfString.Substring(0, Idx + 1)
                xFile = get_File_Name(xOleName & " " & xRow.Item("XCounter").ToString, String.Empty, String.Empty,
                                      xRow.Item("CListId").ToString, ".rtf")
                do_Office_Document(System.Text.Encoding.ASCII.GetBytes(xRtfString), 0, xFile.FullName, 0)
                Exit For
              End If
            Next
          Case "Paint.P"
            'Embedded bitmap.  Same as format of a .bmp file without
            'the 14-byte bitmap info header. Just dump it as .bmp file.
            'Skip thumbnail and StorageType and BitmapInfoHeader
            'first, uncover the bytes.
            Dim xOnetimeOverlay As Integer = xOleHeader.HeaderSize + 31
            Dim xIdx2 As Integer = 0
            ' Shifts the array left in place by HeaderSize + 31 bytes; the stale tail is removed
            ' by the ReDim below.
            For xIdx2 = 0 To UBound(xPicture) - (xOleHeader.HeaderSize + 31)
              xPicture(xIdx2) = xPicture(xOnetimeOverlay)
              xOnetimeOverlay += 1
            Next
            ' The 32-bit value at byte 2 of the shifted data, where a BMP file header holds the
            ' file size, sets how many bytes are kept.
            xIdx2 = CopyInt32(xPicture, 2)
            ReDim Preserve xPicture(xIdx2 - 1)
            If xPicture.Length > 0 Then
              Using oBmpStream As New MemoryStream(xPicture)
                ' Decoding through Bitmap and saving again writes a newly encoded BMP rather than
                ' the raw bytes.
                Using oBmp As New Bitmap(oBmpStream)
                  xFile = get_File_Name(xOleName & " " & xRow.Item("XCounter").ToString, String.Empty, String.Empty,
                                        xRow.Item("CListId").ToString, ".bmp")
                  oBmp.Save(xFile.FullName, Imaging.ImageFormat.Bmp)
                End Using
              End Using
            End If
' The Package length check jumps here, skipping naming and saving, so xFile stays Nothing and the
' row is left unchanged.
SkipTheRestOfTheWildWonderfulWorldOfWin98UnfriendlyOleData:
          Case Else
            'Else assume Word document
            xFile = get_File_Name(xOleName & " " & xRow.Item("XCounter").ToString, String.Empty, String.Empty,
                                  xRow.Item("CListId").ToString, ".unk")
            ' Unmatched classes, static objects among them, keep everything after xThumbnailOffset
            ' and are saved as .unk.
            do_Office_Document(xPicture, xThumbnailOffset, xFile.FullName, 0)
        End Select
      End If
      If xFile IsNot Nothing Then
        Dim xSql As String
        ' A link still points at its external file, so the full path is stored; extracted files
        ' are stored by leaf name. Apostrophes are doubled for the SQL literal.
        If xOleHeader.ObjectType = OT_LINK Then
          xSql = "update tblCorrespondence set XFileName = '" + xFile.FullName.Replace("'", "''") +
            "', Exported = 1 where XCounter = " + xRow.Item("XCounter").ToString
        Else
          xSql = "update tblCorrespondence set XFileName = '" + xFile.Name.Replace("'", "''") +
            "', Exported = 1 where XCounter = " + xRow.Item("XCounter").ToString
        End If
        m_Source.Execute_Sql(xSql)
      End If
    Next

  End Sub
  ''' <summary>
  ''' Copies four bytes into an unmanaged buffer and reads them in machine byte order; Finally frees
  ''' the buffer even when the copy throws because fewer than four bytes remain.
  ''' </summary>
  Private Function CopyInt32(ByRef pSource() As Byte, pStartIndex As Integer) As Integer
    Dim xPtr As IntPtr = Marshal.AllocHGlobal(4)
    Try
      Marshal.Copy(pSource, pStartIndex, xPtr, 4)
      Return Marshal.ReadInt32(xPtr, 0)
    Finally
      Marshal.FreeHGlobal(xPtr)
    End Try
  End Function
  Private Function CopyInt16(ByRef pSource() As Byte, pStartIndex As Integer) As Int16
    Dim xPtr As IntPtr = Marshal.AllocHGlobal(2)
    Try
      Marshal.Copy(pSource, pStartIndex, xPtr, 2)
      Return Marshal.ReadInt16(xPtr)
    Finally
      Marshal.FreeHGlobal(xPtr)
    End Try
  End Function
  ''' <summary>
  ''' Returns a boxed new instance of the argument's runtime type filled from pSize bytes; the
  ''' argument's own values are never read.
  ''' </summary>
  Private Function CopyStructure(ByRef pSource() As Byte, pTargetStructure As Object, pStartIndex As Integer,
                                 pSize As Short) As Object
    Dim xPtr As IntPtr = Marshal.AllocHGlobal(pSize)
    Try
      Marshal.Copy(pSource, pStartIndex, xPtr, pSize)
      Return Marshal.PtrToStructure(xPtr, pTargetStructure.GetType)
    Finally
      Marshal.FreeHGlobal(xPtr)
    End Try
  End Function
  Private Sub save_Bytes(pBytes() As Byte, pStartIndex As Integer, pLen As Integer, pFileName As String)
    ' FileMode.Create replaces an existing file, so callers first get an unused name from
    ' get_File_Name.
    Using xFileStream As New FileStream(pFileName, FileMode.Create, FileAccess.Write)
      Using xWriter As New BinaryWriter(xFileStream)
        xWriter.Write(pBytes, pStartIndex, pLen)
        xWriter.Flush()
        xWriter.Close()
      End Using
      xFileStream.Close()
    End Using
  End Sub
  'Remove ole garbage from beginning of file.
  'Handle thumbnail and bitmap info header.
  Private Sub do_Office_Document(pSource() As Byte, pOffset As Integer, pFileName As String, pVersion As Integer)
    Dim xSkip As Integer = pOffset
    Dim xIdx As Integer = 0
    ' From version 10 the output runs from the first PK to the end-of-central-directory record
    ' found by its bytes 05 06; the + 20 reaches the byte just past that 22-byte record when it
    ' has no comment.
    If pVersion >= 10 Then
      'Look for the start of the zip file and the end of the office document.
      Dim pSourceString As String = Encoding.ASCII.GetString(pSource)
      Dim xStartOffsetPk As Integer = pSourceString.IndexOf("PK")
      Dim xEndOfFileOffset As Integer = pSourceString.IndexOf(Chr(5) & Chr(6), StringComparison.Ordinal) + 20
      ReDim Preserve pSource(xEndOfFileOffset)
      If pSource.Length > 0 Then
        save_Bytes(pSource, xStartOffsetPk, xEndOfFileOffset - xStartOffsetPk, pFileName)
      End If
    Else
      ' Otherwise every byte shifts left by pOffset and the tail is trimmed, so a 1000-byte source
      ' with pOffset 58 is saved as its last 942 bytes.
      For xIdx = 0 To UBound(pSource) - pOffset
        pSource(xIdx) = pSource(xSkip)
        xSkip += 1
      Next
      ReDim Preserve pSource(UBound(pSource) - pOffset)
      If pSource.Length > 0 Then
        save_Bytes(pSource, 0, pSource.Length, pFileName)
      End If
    End If
  End Sub
  ''' <summary>
  ''' Extension comes from the class prefix, with x added from version 12: Excel.Sheet.12 gives
  ''' .xlsx, Word.Document.8 gives .doc.
  ''' </summary>
  Private Function get_Office_Extension(pOleClassName As String) As String
    Dim xExtension As String = String.Empty
    If pOleClassName.StartsWith("Word") Then
      xExtension = ".doc"
    ElseIf pOleClassName.StartsWith("Excel") Then
      xExtension = ".xls"
    ElseIf pOleClassName.StartsWith("Power") Then
      xExtension = ".ppt"
    End If
    If get_Office_Version(pOleClassName) >= 12 Then
      Return xExtension + "x"
    Else
      Return xExtension
    End If
  End Function
  ''' <summary>
  ''' The class name must end in digits after its last period; with no period the whole string is
  ''' parsed.
  ''' </summary>
  Private Function get_Office_Version(pOleClassName As String) As Integer
    Dim xPeriod As Integer = pOleClassName.LastIndexOf(".")
    Return Integer.Parse(pOleClassName.Substring(xPeriod + 1))
  End Function
  ''' <summary>
  ''' Trims trailing NULs, drops directory parts and uses the first non-empty of pFileName,
  ''' pSavedFileName and pRecordId. A dotless name gets pExtension, or .unk when none is given, and
  ''' goes into a CListID subfolder, created on demand, or into the base folder.
  ''' </summary>
  Private Function get_File_Name(pFileName As String, pSavedFileName As String, pRecordId As String,
                                 pCListID As String, pExtension As String) As FileInfo
    'export -> CListID -> SavedFileName -> XCounter.ext
    Dim xFileName As String = pFileName

    While Right(xFileName, 1) = Chr(0)
      xFileName = Left(xFileName, xFileName.Length - 1)
    End While

    xFileName = leaf_Name(xFileName)
    If xFileName = String.Empty Then xFileName = leaf_Name(pSavedFileName)
    If xFileName = String.Empty Then xFileName = pRecordId
    If Not xFileName.Contains(".") Then
      If pExtension.Length > 0 Then
        If Not pExtension.StartsWith(".") Then pExtension = "." + pExtension
        If Not xFileName.EndsWith(pExtension) Then xFileName += pExtension
      Else
        xFileName += ".unk"
      End If
    End If
    If pCListID.Length > 0 Then
      Dim xFolder As String = m_BaseFolder + pCListID
      If Not Directory.Exists(xFolder) Then
        Directory.CreateDirectory(xFolder)
      End If
      xFileName = xFolder + "\" + xFileName
    Else
      xFileName = m_BaseFolder + xFileName
    End If
    ' Existing files are kept: a counter goes before the extension until the name is free, so
    ' report.doc becomes report.1.doc, then report.2.doc.
    If File.Exists(xFileName) Then
      Dim xFileInfo As New FileInfo(xFileName)
      Dim xFileOnlyName As String = xFileInfo.Name.Substring(0, xFileInfo.Name.Length - xFileInfo.Extension.Length)
      Dim xFileExtension As String = xFileInfo.Extension
      Dim xCounter As Integer = 0
      Do
        xCounter += 1
        xFileName = xFileInfo.DirectoryName
        If Not xFileName.EndsWith("\") Then xFileName += "\"
        xFileName = xFileName + xFileOnlyName + "." + xCounter.ToString() + xFileExtension
      Loop While File.Exists(xFileName)
    End If
    Return New FileInfo(xFileName)
  End Function
  ''' <summary>
  ''' Nothing, . and .. become empty, so get_File_Name moves on to its next candidate name.
  ''' </summary>
  Private Function leaf_Name(pName As String) As String
    Dim xName As String = Path.GetFileName(pName)
    If xName Is Nothing OrElse xName = "." OrElse xName = ".." Then Return String.Empty
    Return xName
  End Function

#Region "IDisposable Support"
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' No resources are held, so disposing only sets the flag.
    If Not Me.disposedValue Then
      If disposing Then
      End If
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
