' Declares the COM surface for composing and sending mail. An IDispatch-only interface holds SMTP
' settings, credentials and message fields in read-write properties, with calls to add recipients,
' images and attachments and to send either synchronously or asynchronously. The file also
' declares a completion delegate that takes an id string, and a structure pairing image bytes with
' a tag.
Imports System.Runtime.InteropServices

Namespace ObraVan

    Public Delegate Sub SendAsyncCompleted(ByVal id As String)

    <Guid("bd4200d0-2c23-4d06-b5e6-27e8073337ea"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ISSXEMail

        <DispId(1)> Property SMTPHost As String
        <DispId(2)> Property SMTPPort As Integer
        <DispId(3)> Property SMTPUserName As String
        <DispId(4)> Property SMTPPassword As String
        <DispId(5)> Property ConnectionEncryption As String
        <DispId(6)> Property MsgFrom As String
        <DispId(7)> Property MsgSubject As String
        <DispId(8)> Property MsgBody As String
        <DispId(9)> Property MsgId As String
        <DispId(10)> Function MsgAddTo(ByVal address As String) As Boolean
        <DispId(11)> Function MsgAddCC(ByVal address As String) As Boolean
        <DispId(12)> Function MsgAddBCC(ByVal address As String) As Boolean
        <DispId(13)> Sub ClearAddresses()
        <DispId(14)> Function SendEmail() As Boolean
        <DispId(15)> Sub SendEmailAsync()
        ''' <summary>
        ''' bytes is Object so a COM caller can pass a byte array as a Variant, and ValidateImage
        ''' takes it in the same way.
        ''' </summary>
        <DispId(16)> Function SetImage(ByVal bytes As Object, ByVal tag As String) As Boolean
        <DispId(17)> Function ValidateImage(ByVal bytes As Object) As Boolean
        <DispId(18)> Function AddAttachment(ByVal filePath As String) As Boolean
        ''' <summary>
        ''' DispId 19 is not used; RefreshToken and AuthenticationType take 20 and 21.
        ''' </summary>
        <DispId(20)> Property RefreshToken As String
        <DispId(21)> Property AuthenticationType As String

    End Interface

    ''' <summary>
    ''' Pairs a byte array with a tag string, the same two values that SetImage receives.
    ''' </summary>
    Public Structure RescourcesAndTags
        Public bytes As Byte()
        Public tag As String
    End Structure

End Namespace
