' Reads login details from an uploaded file: setting Contents stores the bytes and at once parses
' each record as a key and a value.
Imports SSEncrypt

Public Class UserLoginFile
   Inherits UploadedFile

   Public UserName As String = String.Empty
   Public Password As String = String.Empty
   Public ForceSetup As Byte = Byte.MinValue
   Public ForceJobs As Byte = Byte.MinValue

   Public Sub New(pName As String)
      MyBase.New(pName)
   End Sub

   ''' <summary>
   ''' This shadows the base field, so parsing runs only when the bytes are assigned through a
   ''' UserLoginFile reference.
   ''' </summary>
   Public Shadows WriteOnly Property Contents As Byte()
      Set(value As Byte())
         MyBase.Contents = value

         extract_User_Info()
      End Set
   End Property

   Private Sub extract_User_Info()
      Dim lEncrypt As New Encryption
      For Each lLine As String In Me.Records
         Dim lFields() As String = lLine.Split(UploadedFile.FieldDelimiter)
         If lFields(0) = "uid" Then
            UserName = lEncrypt.DecryptEx(lFields(1), 1)
         ElseIf lFields(0) = "pwd" Then
            Password = lEncrypt.DecryptEx(lFields(1), 2)
         ElseIf lFields(0) = "forcesetup" Then
            ' The text is converted to Byte, so it must be a number from 0 to 255; unrecognised
            ' keys are ignored.
            ForceSetup = lFields(1)
         ElseIf lFields(0) = "forcejobs" Then
            ForceJobs = lFields(1)
         End If
      Next
   End Sub

End Class
