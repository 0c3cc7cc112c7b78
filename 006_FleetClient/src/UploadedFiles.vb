''' <summary>
''' Groups uploaded files by kind: tables, attachments, login details, attachment list.
''' </summary>
Public Class UploadedFiles
   Public DataTables As New List(Of UploadedFile)
   Public Attachments As New List(Of UploadedFile)
   Public UserInfo As UserLoginFile = Nothing
   Public AttachmentList As UploadedAttachmentsFile = Nothing
End Class
