' Applies a downloaded table file to a database, inserting rows whose key is not yet present and
' updating the rest. The bytes are read as UTF-8 and split into records. The first record is a
' header: the table name, then the key column name, then the column names. In each later record,
' the values from position 2 onward line up with those columns. Process_Table asks the database
' whether each row's key exists, then hands the row to append_Record or update_Record, which build
' parameterised SQL.
Imports MiroRia.Data
Imports System.Text

Public Class DownloadedDataFile
   Inherits DownloadedFile

   Private m_Records As String() = Nothing
   Private Shared m_RecordDelimiter() As Char = {ChrW(65533)}   ' UTF-8 char which will never be used
   Private Shared m_FieldDelimiter() As Char = {ChrW(65534)}    ' UTF-8 char which will never be used
   ''' <summary>
   ''' Cached position of the key column among the header fields; -1 means not yet found.
   ''' </summary>
   Private m_IdFieldIndex As Integer = -1


   Public Sub New(pFile As DownloadedFile)
      MyBase.New(pFile.Name)
      Contents = pFile.Contents
   End Sub
   Public ReadOnly Property Records As String()
      Get
         ' Splitting happens once and RemoveEmptyEntries drops empty records, so a trailing or
         ' doubled record delimiter adds no blank row.
         If m_Records Is Nothing Then
            Dim lContentString As String
            Dim lUtf8 As New System.Text.UTF8Encoding()
            lContentString = lUtf8.GetString(Contents)
            m_Records = lContentString.Split(RecordDelimiter, StringSplitOptions.RemoveEmptyEntries)
         End If

         Return m_Records
      End Get
   End Property

   Public Shared ReadOnly Property RecordDelimiter() As Char()
      Get
         Return m_RecordDelimiter
      End Get
   End Property
   Public Shared ReadOnly Property FieldDelimiter() As Char()
      Get
         Return m_FieldDelimiter
      End Get
   End Property
   Public ReadOnly Property FieldNames As String()
      Get
         Dim lRecord As String = Nothing
         Dim lContentString As String
         Dim lUtf8 As New System.Text.UTF8Encoding()
         lContentString = lUtf8.GetString(Contents)
         lRecord = Records(0)

         ' StringSplitOptions.None keeps empty fields, so each header position stays aligned with
         ' the same position in the data rows.
         Return lRecord.Split(FieldDelimiter, StringSplitOptions.None)
      End Get
   End Property

   Public ReadOnly Property IdFieldName As String
      Get
         Return FieldNames(1)
      End Get
   End Property

   Public ReadOnly Property IdFieldIndex As Integer
      Get
         Dim i As Integer
         Dim lIdFieldName As String

         ' The search starts at 2 because positions 0 and 1 hold the table and key names. With no
         ' Exit For, the last matching column wins; when none matches, the value stays -1 and the
         ' search runs again on the next read.
         If m_IdFieldIndex = -1 Then
            lIdFieldName = IdFieldName.ToLower
            For i = 2 To FieldNames.GetUpperBound(0)
               If FieldNames(i).ToLower = lIdFieldName Then
                  m_IdFieldIndex = i
               End If
            Next
         End If

         Return m_IdFieldIndex
      End Get
   End Property

   Public ReadOnly Property TableName As String
      Get
         Return FieldNames(0)
      End Get
   End Property

   Public Sub Process_Table(pDb As Database, pIsIdentity As Boolean)
      ' Record 0 is the header, so rows exist only when there are at least two records.
      If Records.Length > 1 Then
         For i As Integer = 1 To Records.GetUpperBound(0)
            'Split Row into values
            Dim lValues() As String = Records(i).Split(UploadedFile.FieldDelimiter, StringSplitOptions.None)
            Dim lSQL As String
            'Check if there is an existing record.
            lSQL = "select count(*) from " & quote_Identifier(TableName) & " where " & quote_Identifier(IdFieldName) & "=@KeyFieldValue"
            Dim lParams As New Collections.Generic.List(Of KeyValuePair(Of String, Object))
            lParams.Add(New KeyValuePair(Of String, Object)("@KeyFieldValue", lValues(IdFieldIndex)))
            ' A count of 0 means no row has this key yet, so the row is inserted; any other count
            ' updates the existing row.
            Dim lTest As Integer = pDb.Execute_Scalar_Integer(lSQL, lParams)

            If lTest = 0 Then
               append_Record(lValues, pDb, pIsIdentity)
            Else
               update_Record(lValues, pDb)
            End If
         Next

         ' Once all rows are applied, any IsNew flag in the table is cleared to 0, but only when
         ' the table has that column.
         If My.MyExtensions.Field_Exists(pDb, TableName, "IsNew") Then pDb.Execute_NonQuery("update " & quote_Identifier(TableName) & " set [IsNew] = 0 where [IsNew] <> 0;")
      End If
   End Sub

   Private Sub append_Record(pValues As String(), pDb As Database, pIsIdentity As Boolean)
      Dim lSQL As New Text.StringBuilder
      Dim lValues As New Text.StringBuilder
      Dim Parameters As New System.Collections.Generic.List(Of KeyValuePair(Of String, Object))
      Dim lDelim As String = String.Empty

      ' With pIsIdentity, IDENTITY_INSERT is switched on here and off after the values, all in one
      ' batch, so the key from the file can be written into an identity column.
      If pIsIdentity Then lSQL.AppendLine("SET IDENTITY_INSERT dbo." & quote_Identifier(TableName) & " ON;")
      lSQL.Append("insert into " & quote_Identifier(TableName) & "(")
      lValues.Append("values (")
      'Step through each field in the record.
      For i As Integer = 2 To pValues.GetUpperBound(0)
         If FieldNames(i).ToLower = "rowver" Then
            'Ignore.
         Else
            lSQL.Append(lDelim & quote_Identifier(FieldNames(i)))
            ' The exact text NULL becomes a SQL NULL, a value starting with bin0x becomes a byte
            ' array parameter, and anything else is passed as a string parameter.
            If pValues(i) = "NULL" Then
               lValues.Append(lDelim & "NULL")
            ElseIf pValues(i).StartsWith("bin0x") Then
               ' Parameter names use the column position, so they stay unique across skipped
               ' columns; columns Name, rowver, Qty give insert into [T]([Name],[Qty]) values
               ' (@p2,@p4);
               Dim lName As String = "@p" & i.ToString()
               lValues.Append(lDelim & lName)
               Parameters.Add(New KeyValuePair(Of String, Object)(lName, get_Binary_Value(pValues(i))))
            Else
               Dim lName As String = "@p" & i.ToString()
               lValues.Append(lDelim & lName)
               Parameters.Add(New KeyValuePair(Of String, Object)(lName, pValues(i)))
            End If
            If lDelim.Length = 0 Then lDelim = ","
         End If
      Next
      lSQL.AppendLine(")")
      lValues.Append(");")
      If pIsIdentity Then lValues.AppendLine("SET IDENTITY_INSERT dbo." & quote_Identifier(TableName) & " OFF;")

      lSQL.Append(lValues.ToString)
      pDb.Execute_NonQuery(lSQL.ToString, Parameters)
   End Sub

   Private Sub update_Record(pValues As String(), pDb As Database)
      Dim lSQL As New Text.StringBuilder
      Dim Parameters As New System.Collections.Generic.List(Of KeyValuePair(Of String, Object))
      Dim lPairDelim As String = String.Empty
      Dim lKeyId As String = String.Empty

      lSQL.Append("update " & quote_Identifier(TableName) & " set ")
      For i As Integer = 2 To pValues.GetUpperBound(0)
         If FieldNames(i).ToLower = "rowver" Then
            'Ignore.
         Else
            ' The key column is kept out of the SET list and its value is saved for the WHERE
            ' clause; if no column from position 2 onward matches the key name, the WHERE compares
            ' against an empty string.
            If FieldNames(i).ToLower = IdFieldName.ToLower Then
               lKeyId = pValues(i)
            Else
               If pValues(i) = "NULL" Then
                  lSQL.Append(lPairDelim & quote_Identifier(FieldNames(i)) & "=NULL")
               ElseIf pValues(i).StartsWith("bin0x") Then
                  Dim lName As String = "@p" & i.ToString()
                  lSQL.Append(lPairDelim & quote_Identifier(FieldNames(i)) & "=" & lName)
                  Parameters.Add(New KeyValuePair(Of String, Object)(lName, get_Binary_Value(pValues(i))))
               Else
                  Dim lName As String = "@p" & i.ToString()
                  lSQL.Append(lPairDelim & quote_Identifier(FieldNames(i)) & "=" & lName)
                  Parameters.Add(New KeyValuePair(Of String, Object)(lName, pValues(i)))
               End If
               If lPairDelim.Length = 0 Then lPairDelim = ","
            End If
         End If
      Next

      lSQL.Append(" where " & quote_Identifier(IdFieldName) & "=@KeyFieldValue")
      Parameters.Add(New KeyValuePair(Of String, Object)("@KeyFieldValue", lKeyId))
      pDb.Execute_NonQuery(lSQL.ToString, Parameters)
   End Sub

   Private Shared Function quote_Identifier(pName As String) As String
      ' Wraps the name in square brackets and doubles any closing bracket, so a]b becomes [a]]b].
      Return "[" & pName.Replace("]", "]]") & "]"
   End Function

   Private Function get_Binary_Value(pValue As String) As Byte()

      ' For bin0x0AFF the hex text is 0AFF, four characters, so the array has bounds 0 to 1 and
      ' gets 0x0A then 0xFF; each pass reads two characters and stores them at half their offset.
      Dim lBinaryString As String = pValue.Substring(5)   ' Drop off the bin0x to start hex digits
      Dim lFormattedSig As Byte() = New Byte(lBinaryString.Length / 2 - 1) {}

      For lPos As Integer = 0 To lBinaryString.Length - 2 Step 2
            lFormattedSig(lPos / 2) = Byte.Parse(lBinaryString.Substring(lPos, 2), System.Globalization.NumberStyles.AllowHexSpecifier)
      Next

      Return lFormattedSig
   End Function

End Class
