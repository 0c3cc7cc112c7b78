''' <summary>
''' Holds a named file's bytes and reads them as UTF-8 text, split into records and fields by two
''' fixed delimiter characters. The first record is a header: FieldNames returns its fields, and
''' IdFieldName and TableName take fixed positions from it. FileType classifies the file from its
''' name alone.
''' </summary>
Public Class UploadedFile
   Private m_Records As String() = Nothing
   Public Name As String = String.Empty
   Public Contents As Byte()
   Private Shared m_RecordDelimiter() As Char = {ChrW(65533)}   ' UTF-8 char which will never be used
   Private Shared m_FieldDelimiter() As Char = {ChrW(65534)}    ' UTF-8 char which will never be used

   Public Sub New(pName As String)
      Name = pName
   End Sub

   Public Overrides Function ToString() As String
      Dim lUtf8 As New System.Text.UTF8Encoding()
      Try
         ' Decodes the whole of Contents as UTF-8, so Contents must be set first.
         ToString = lUtf8.GetString(Contents)
      Finally
         lUtf8 = Nothing
      End Try
   End Function

   Public Enum FileTypeEnum As Int16
      LoginInfo
      DataTable
      AttachmentList
      Attachment
   End Enum
   Public ReadOnly Property FileType As FileTypeEnum
      Get
         ' The userlogin test runs first and matches anywhere in the name, so datatable_userlogin
         ' is LoginInfo; names that match no rule count as attachments.
         If Me.Name.ToLower.Contains("userlogin") Then
            Return FileTypeEnum.LoginInfo
         ElseIf Me.Name.ToLower.StartsWith("datatable_") Then
            Return FileTypeEnum.DataTable
         ElseIf Me.Name.ToLower.StartsWith("attachments_") Then
            Return FileTypeEnum.AttachmentList
         Else
            Return FileTypeEnum.Attachment
         End If
      End Get
   End Property

   Public ReadOnly Property Records As String()
      Get
         ' Records are split once and cached, so changing Contents after the first read leaves the
         ' old records in place; empty records are dropped.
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

         ' Empty fields are kept so header positions stay aligned with the data.
         Return lRecord.Split(FieldDelimiter, StringSplitOptions.None)
      End Get
   End Property

   Public ReadOnly Property IdFieldName As String
      Get
         Return FieldNames(1)
      End Get
   End Property

   Public ReadOnly Property TableName As String
      Get
         ' The header's third field, as ClientRequest writes it: Action, id field, table name,
         ' then the columns.
         Return FieldNames(2)
      End Get
   End Property

End Class
