''' <summary>
''' An UploadedFile that adds nothing beyond passing its name on.
''' </summary>
Public Class UploadedAttachmentsFile
   Inherits UploadedFile

   Public Sub New(pName As String)
      MyBase.New(pName)

   End Sub

End Class
