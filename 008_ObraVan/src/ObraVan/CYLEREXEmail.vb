' Sends one email built from the class properties and from stored lists of recipients, images and
' attachments, over one of three transports: the Gmail API, Microsoft Graph or plain SMTP. Every
' send starts in BuildMsg, which turns the stored state into a MailMessage. The OAuth transports
' convert that message into a MimeKit message first, while the SMTP path sends the MailMessage
' directly. The Enc.EncryptionMethods helpers choose between OAuth and SMTP, and between Gmail and
' Graph, from AuthenticationType, RefreshToken and SMTPHost. Failures are reported through the
' EmailError event tagged with MsgId, and the asynchronous paths raise SendAsyncCompleted when the
' send request succeeds.
Imports MimeKit
Imports System.ComponentModel
Imports Google.Apis.Gmail.v1
Imports Google.Apis.Gmail.v1.Data
Imports Google.Apis.Auth.OAuth2
Imports Google.Apis.Services
Imports Google.Apis.Auth.OAuth2.Flows
Imports Google.Apis.Auth.OAuth2.Responses
Imports System.Net
Imports System.Net.Mail
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports SSEncrypt

Namespace ObraVan
''' <summary>
''' The class is registered with COM under this ProgId. Because of ClassInterfaceType.None, COM
''' callers reach it only through ISSXEMail, and its events are exposed through the IEmailEvents
''' source interface.
''' </summary>
<System.Runtime.InteropServices.ProgId("ObraVan.CYLEREXEmail")>
<System.Runtime.InteropServices.Guid("b8627fc7-47e3-4ecc-b97c-6262068f107b")>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(IEmailEvents))>
Public Class CYLEREXEmail
    Implements ISSXEMail


    ''' <summary>
    ''' Each recipient list holds the added strings exactly as given, and BuildMsg splits them on
    ''' ";" and "," later. The lists persist across sends until ClearAddresses replaces them.
    ''' </summary>
    Private MsgToList As New Generic.List(Of String)
    Private MsgCCList As New Generic.List(Of String)
    Private MsgBCCList As New Generic.List(Of String)
    ''' <summary>
    ''' Holds inline images, each paired with the content ID tag that the HTML body uses to
    ''' reference it.
    ''' </summary>
    Private MsgResourceList As New Generic.List(Of RescourcesAndTags)
    ''' <summary>
    ''' Only paths are stored here, and BuildMsg opens the files, so a missing file fails at send
    ''' time rather than when it is added.
    ''' </summary>
    Private MsgAttachmentFilePathList As New Generic.List(Of String)
    Private AsyncClient As SmtpClient = Nothing
    Public Property RefreshToken As String Implements ISSXEMail.RefreshToken
    Public Property AuthenticationType As String Implements ISSXEMail.AuthenticationType
    Public Property SMTPHost As String Implements ISSXEMail.SMTPHost
    Public Property SMTPPort As Integer Implements ISSXEMail.SMTPPort
    Public Property SMTPUserName As String Implements ISSXEMail.SMTPUserName
    Public Property SMTPPassword As String Implements ISSXEMail.SMTPPassword
    Public Property ConnectionEncryption As String Implements ISSXEMail.ConnectionEncryption
    Public Property MsgFrom As String Implements ISSXEMail.MsgFrom
    Public Property MsgSubject As String Implements ISSXEMail.MsgSubject
    Public Property MsgBody As String Implements ISSXEMail.MsgBody
    ''' <summary>
    ''' This identifier is echoed back in EmailError and SendAsyncCompleted so a caller can match
    ''' events to sends; the async paths capture it when the send starts.
    ''' </summary>
    Public Property MsgId As String = Nothing Implements ISSXEMail.MsgId
    Public Event EmailError As EmailErrorDelegate
    Public Event SendAsyncCompleted As SendAsyncCompleted

    ''' <summary>
    ''' Besides recipients, this also drops the stored images and attachment paths, so it resets
    ''' every list BuildMsg reads but leaves the plain properties unchanged.
    ''' </summary>
    Public Sub ClearAddresses() Implements ISSXEMail.ClearAddresses
        MsgToList = New Generic.List(Of String)
        MsgCCList = New Generic.List(Of String)
        MsgBCCList = New Generic.List(Of String)
        MsgResourceList = New Generic.List(Of RescourcesAndTags)
        MsgAttachmentFilePathList = New Generic.List(Of String)
    End Sub
    Public Function AddAttachment(ByVal filePath As String) As Boolean Implements ISSXEMail.AddAttachment
        MsgAttachmentFilePathList.Add(filePath)
        Return True
    End Function
    ''' <summary>
    ''' Decodes the bytes through System.Drawing with image data validation turned on, so only bytes
    ''' that load fully pass. A value that is Nothing or not a byte array fails inside the Try,
    ''' raises EmailError and returns False.
    ''' </summary>
    Public Function ValidateImage(ByVal bytes As Object) As Boolean Implements ISSXEMail.ValidateImage
        Try
            Dim imageStream As MemoryStream = New MemoryStream(CType(bytes, Byte()))
            imageStream.Seek(0, SeekOrigin.Begin)
            Dim validImage As System.Drawing.Image = System.Drawing.Image.FromStream(imageStream, False, True)
            validImage.Dispose()
            imageStream.Dispose()
        Catch ex As Exception
            RaiseEvent EmailError(MsgId, "ValidateImage, " & ex.Message)
            Return False
        End Try
        Return True
    End Function
    Public Function SetImage(ByVal bytes As Object, ByVal tag As String) As Boolean Implements ISSXEMail.SetImage
        Dim objTemp As RescourcesAndTags
        Try
            ' Input that is Nothing, is not a byte array, is empty or has an empty tag is skipped
            ' without adding anything, and the method still returns True; it returns False only
            ' after an exception.
            If Not bytes Is Nothing AndAlso Not tag Is Nothing AndAlso tag.Length > 0 Then
                objTemp.bytes = TryCast(bytes, Byte())
                If Not objTemp.bytes Is Nothing AndAlso objTemp.bytes.Length > 0 Then
                    objTemp.tag = tag
                    MsgResourceList.Add(objTemp)
                End If
            End If
        Catch ex As Exception
            RaiseEvent EmailError(MsgId, "SetImage, " & ex.Message)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Returns at once, and the outcome arrives later through SendAsyncCompleted or EmailError,
    ''' possibly on another thread. Errors raised while building the message or starting the send
    ''' are reported here with the "SendEmailAsync, " prefix.
    ''' </summary>
    Public Sub SendEmailAsync() Implements ISSXEMail.SendEmailAsync
        Try
            Dim message As MailMessage = BuildMsg()
            ' When this returns False, the message goes over plain SMTP with user name and
            ' password.
            If Enc.EncryptionMethods.SendEmailWithOAuth(AuthenticationType, RefreshToken, SMTPHost) Then
                If Enc.EncryptionMethods.IsGmail(SMTPHost) Then
                    ' BuildMKMsg disposes message, so only mimeMessage is used on this path from
                    ' here on.
                    Dim mimeMessage As MimeMessage = BuildMKMsg(message)
                    Dim msg As Google.Apis.Gmail.v1.Data.Message = BuildGMsg(mimeMessage)
                    Dim service As Google.Apis.Gmail.v1.GmailService = GetGmailService()
                    ' MsgId is copied to a local so the callback reports the id of this send, even
                    ' if the caller changes MsgId before the request finishes.
                    Dim sendMsgId As String = Me.MsgId
                    ' "me" addresses the mailbox of the user whose refresh token built the
                    ' service. The service is not disposed here because the request is still
                    ' running; GmailAsyncCallback disposes it.
                    Dim request As UsersResource.MessagesResource.SendRequest = service.Users.Messages.Send(msg, "me")
                    Dim t As Task(Of Google.Apis.Gmail.v1.Data.Message) = request.ExecuteAsync()
                    t.ContinueWith(Sub(completed As Task) GmailAsyncCallback(t, service, sendMsgId))
                Else
                    Dim mimeMessage As MimeMessage = BuildMKMsg(message)
                    Dim sendMsgId As String = Me.MsgId
                    Dim t As Task = SendMSMimeMessageAsync(mimeMessage, sendMsgId)
                    t.ContinueWith(Sub(completed As Task) MSMailAsyncCallback(t, sendMsgId))
                End If
            Else
                Dim client As SmtpClient = BuildClient()
                ' The message and the id travel as user state so AsyncCompleteCallback can report
                ' the right id and dispose the message once SMTP finishes.
                Dim asyncState As New ValueTuple(Of MailMessage, String)(message, MsgId)
                AddHandler client.SendCompleted, AddressOf AsyncCompleteCallback
                Try
                    client.SendAsync(message, asyncState)
                Catch
                    client.Dispose()
                    message.Dispose()
                    Throw
                End Try
            End If
        Catch ex As Exception
            RaiseEvent EmailError(MsgId, "SendEmailAsync, " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' A faulted or cancelled task also reports IsCompleted, so those two checks must come first,
    ''' or a failure would be announced as success. GetBaseException unwraps the AggregateException
    ''' to the exception that stopped the send.
    ''' </summary>
    Private Sub MSMailAsyncCallback(t As Task, ByVal sendMsgId As String)
        Try
            If t.IsFaulted Then
                Dim ex As Exception = t.Exception?.GetBaseException()
                RaiseEvent EmailError(sendMsgId, "MSMailAsyncCallback, " & ex?.Message)
            ElseIf t.IsCanceled Then
                RaiseEvent EmailError(sendMsgId, "MSMailAsyncCallback, Cancelled")
            ElseIf t.IsCompleted Then
                RaiseEvent SendAsyncCompleted(sendMsgId)
            Else
                RaiseEvent EmailError(sendMsgId, "MSMailAsyncCallback, Not Completed")
            End If
        Catch ex As Exception
            RaiseEvent EmailError(sendMsgId, "MSMailAsyncCallback, " & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Checks the outcome in the same order as MSMailAsyncCallback. The Gmail service created for
    ''' this send is disposed in Finally, after the request has finished, and any error from that
    ''' Dispose is swallowed.
    ''' </summary>
    Private Sub GmailAsyncCallback(t As Task, ByVal service As Google.Apis.Gmail.v1.GmailService, ByVal sendMsgId As String)
        Try
            If t.IsFaulted Then
                Dim ex As Exception = t.Exception?.GetBaseException()
                RaiseEvent EmailError(sendMsgId, "GmailAsyncCallback, " & ex?.Message)
            ElseIf t.IsCanceled Then
                RaiseEvent EmailError(sendMsgId, "GmailAsyncCallback, Cancelled")
            ElseIf t.IsCompleted Then
                RaiseEvent SendAsyncCompleted(sendMsgId)
            End If
        Catch ex As Exception
            RaiseEvent EmailError(sendMsgId, "GmailAsyncCallback, " & ex.ToString)
        Finally
            Try
                If Not service Is Nothing Then service.Dispose()
            Catch
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Runs when SmtpClient.SendAsync finishes. Without user state the id stays empty; errors are
    ''' still raised with that empty id, but success is raised only for a non-blank id. The client
    ''' and the message are both disposed in Finally whatever the outcome.
    ''' </summary>
    Private Sub AsyncCompleteCallback(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim client As SmtpClient = CType(sender, SmtpClient)
        Dim asyncData As ValueTuple(Of MailMessage, String) = New ValueTuple(Of MailMessage, String)(Nothing, String.Empty)
        Try
            If Not e.UserState Is Nothing Then
                asyncData = CType(e.UserState, ValueTuple(Of MailMessage, String))
            End If
            If e.Cancelled Then
                RaiseEvent EmailError(asyncData.Item2, "AsyncCompleteCallback, Cancelled")
            ElseIf Not e.Error Is Nothing Then
                RaiseEvent EmailError(asyncData.Item2, "AsyncCompleteCallback, " & e.Error.Message)
            ElseIf Not String.IsNullOrWhiteSpace(asyncData.Item2) Then
                RaiseEvent SendAsyncCompleted(asyncData.Item2)
            End If
        Finally
            Try
                If Not client Is Nothing Then client.Dispose()
            Catch
            End Try
            Try
                If Not asyncData.Item1 Is Nothing Then asyncData.Item1.Dispose()
            Catch
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Blocking counterpart of SendEmailAsync that makes the same three-way transport choice. It
    ''' returns True on success. On any failure it raises EmailError with the "SendEmail, " prefix
    ''' and returns False. Finally disposes each object that was created, each in its own Try, so
    ''' one failing Dispose does not skip the rest.
    ''' </summary>
    Public Function SendEmail() As Boolean Implements ISSXEMail.SendEmail
        Dim message As MailMessage = Nothing
        Dim client As SmtpClient = Nothing
        Dim mimeMessage As MimeMessage = Nothing
        Try
            message = BuildMsg()
            If Enc.EncryptionMethods.SendEmailWithOAuth(AuthenticationType, RefreshToken, SMTPHost) Then
                mimeMessage = BuildMKMsg(message)
                If Enc.EncryptionMethods.IsGmail(SMTPHost) Then
                    Dim msg As Google.Apis.Gmail.v1.Data.Message = BuildGMsg(mimeMessage)
                    Using service As Google.Apis.Gmail.v1.GmailService = GetGmailService()
                        service.Users.Messages.Send(msg, "me").Execute()
                    End Using
                Else
                    SendMSMimeMessage(mimeMessage)
                End If
            Else
                client = BuildClient()
                client.Send(message)
            End If
        Catch ex As Exception
            RaiseEvent EmailError(MsgId, "SendEmail, " & ex.Message)
            Return False
        Finally
            Try
                If Not mimeMessage Is Nothing Then mimeMessage.Dispose()
            Catch
            End Try
            Try
                If Not message Is Nothing Then message.Dispose()
            Catch
            End Try
            Try
                If Not client Is Nothing Then client.Dispose()
            Catch
            End Try
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Serialises the MIME message, base64-encodes it and posts it as a text/plain body to the
    ''' Graph sendMail endpoint of the signed-in user, using the bearer token held by
    ''' SSEncrypt.MicrosoftAuth. It blocks on Result for both the post and the response body.
    ''' </summary>
    Public Sub SendMSMimeMessage(ByVal message As MimeMessage)
        Dim graphJSON As String
        Dim response As HttpResponseMessage = Nothing
        Using mStream As New MemoryStream()
            message.WriteTo(mStream, System.Threading.CancellationToken.None)
            graphJSON = Convert.ToBase64String(mStream.ToArray())
        End Using
        Using client As New HttpClient()
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", SSEncrypt.MicrosoftAuth.AccessToken)
            Dim content As New StringContent(graphJSON, Encoding.UTF8, "text/plain")
            response = client.PostAsync("https://graph.microsoft.com/v1.0/me/sendMail", content).Result
        End Using
        Dim responseContent As String = response.Content.ReadAsStringAsync().Result
        If Not String.IsNullOrWhiteSpace(responseContent) Then
            responseContent = String.Format(", response content:{0}{1}", vbCrLf, responseContent)
        Else
            responseContent = String.Empty
        End If
        ' A failed response becomes an exception carrying the status, the reason and the body. For
        ' example, a 401 with a JSON body gives "StatusCode: Unauthorized, Reason: " followed by
        ' the reason phrase, then ", response content:", a line break and the body.
        If Not response.IsSuccessStatusCode Then
            Throw New Exception(String.Format("StatusCode: {0}, Reason: {1}{2}", response.StatusCode, response.ReasonPhrase, responseContent))
        End If
    End Sub
    Private Function BuildMSGraphMsg(ByVal msg As MimeMessage) As String
        Dim str As String
        Using mStream As New MemoryStream()
            msg.WriteTo(mStream, System.Threading.CancellationToken.None)
            str = Enc.EncryptionMethods.Base64urlencodeNoPadding(mStream.ToArray())
            msg.Dispose()
        End Using
        Return "{""raw"": """ & str & """}"
    End Function
    ''' <summary>
    ''' Places the encoded MIME bytes in the Raw field that the Gmail send request carries. It
    ''' disposes the MimeMessage passed in, so the caller must not use that message afterwards.
    ''' </summary>
    Private Function BuildGMsg(ByVal msg As MimeMessage) As Google.Apis.Gmail.v1.Data.Message
        Dim str As String
        Using mStream As New MemoryStream()
            msg.WriteTo(mStream, System.Threading.CancellationToken.None)
            str = Enc.EncryptionMethods.Base64urlencodeNoPadding(mStream.ToArray())
            Dim gmsg As New Google.Apis.Gmail.v1.Data.Message
            gmsg.Raw = str
            msg.Dispose()
            Return gmsg
        End Using
    End Function
    ''' <summary>
    ''' Builds a Gmail client from the stored refresh token alone. With no access token in the
    ''' TokenResponse, the credential must obtain one through the flow's client secrets before the
    ''' first request. SMTPUserName serves as the credential's user key, and each call creates a new
    ''' service that the caller must dispose.
    ''' </summary>
    Private Function GetGmailService() As GmailService
        Dim tr As New TokenResponse() With {
            .RefreshToken = Me.RefreshToken
        }
        Dim clientSecrets As New ClientSecrets() With {
            .ClientId = My.MyExtensions.GCIClientId,
            .ClientSecret = My.MyExtensions.GCIClientSecret
        }
        Dim flow As GoogleAuthorizationCodeFlow = New GoogleAuthorizationCodeFlow(New GoogleAuthorizationCodeFlow.Initializer With {
            .ClientSecrets = clientSecrets
        })
        Dim cred As UserCredential = New UserCredential(flow, Me.SMTPUserName, tr)
        Dim serv As BaseClientService.Initializer = New BaseClientService.Initializer() With {
                .HttpClientInitializer = cred,
                .ApplicationName = "Smart Service Desktop"
            }
        Return New GmailService(serv)
    End Function
    ''' <summary>
    ''' EnableSsl is set only when ConnectionEncryption is "TLS" in any letter case; any other
    ''' value, including Nothing, leaves it off. Errors are rethrown with a "BuildClient, " prefix
    ''' so the reported message shows where the send failed.
    ''' </summary>
    Private Function BuildClient() As SmtpClient
        Try
            Dim client As New SmtpClient() With {
                .Credentials = New NetworkCredential(Me.SMTPUserName, Me.SMTPPassword),
                .Host = Me.SMTPHost,
                .Port = Me.SMTPPort
            }
            If Not String.IsNullOrEmpty(Me.ConnectionEncryption) AndAlso Me.ConnectionEncryption.ToUpper = "TLS" Then
                client.EnableSsl = True
            End If
            Return client
        Catch ex As Exception
            Throw New Exception("BuildClient, " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Converts the message with MimeKit's explicit conversion from MailMessage, then disposes the
    ''' source MailMessage, so the caller must not use that MailMessage after this call.
    ''' </summary>
    Private Function BuildMKMsg(ByVal msg As MailMessage) As MimeMessage
        Try
            Dim k As MimeMessage = CType(msg, MimeMessage)
            msg.Dispose()
            Return k
        Catch ex As Exception
            Throw New Exception("BuildMKMsg, " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the MailMessage from all stored state. Any failure, such as a malformed address or a
    ''' missing attachment file, is rethrown with a "BuildMsg, " prefix.
    ''' </summary>
    Private Function BuildMsg() As MailMessage
        Try
            Dim msg As New MailMessage
            msg.From = New MailAddress(Me.MsgFrom)
            If Not String.IsNullOrEmpty(Me.MsgSubject) Then
                ' Line breaks become spaces and tags are stripped. The result is written back to
                ' MsgSubject, so the property itself changes after a send.
                MsgSubject = MsgSubject.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ")
                MsgSubject = StripHTML(MsgSubject)
            End If
            msg.Subject = Me.MsgSubject
            ' The plain view is added before the HTML view; in a multipart/alternative message the
            ' last part is the preferred one, so capable clients show the HTML. MsgBody is used as
            ' HTML in the HTML view and is stripped to text for the plain one.
            Dim plainView As AlternateView = AlternateView.CreateAlternateViewFromString(StripHTML(Me.MsgBody), Nothing, System.Net.Mime.MediaTypeNames.Text.Plain)
            msg.AlternateViews.Add(plainView)
            Dim htmlView As AlternateView = AlternateView.CreateAlternateViewFromString(FormatHTML(Me.MsgBody), Nothing, System.Net.Mime.MediaTypeNames.Text.Html)
            msg.AlternateViews.Add(htmlView)
            For Each objTemp As RescourcesAndTags In MsgResourceList
                Dim imageStream As MemoryStream = New MemoryStream(objTemp.bytes)
                imageStream.Seek(0, SeekOrigin.Begin)
                ' Each image becomes a linked resource of the HTML view with its tag as the
                ' Content-ID, so HTML that refers to "cid:" plus that tag shows the image inline.
                Dim imageLink As LinkedResource = New LinkedResource(imageStream)
                imageLink.ContentId = objTemp.tag
                htmlView.LinkedResources.Add(imageLink)
            Next
            For Each t As String In MsgToList
                Dim sArray() As String = t.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                For Each s As String In sArray
                    msg.To.Add(New MailAddress(s))
                Next
            Next
            For Each t As String In MsgCCList
                Dim sArray() As String = t.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                For Each s As String In sArray
                    msg.CC.Add(New MailAddress(s))
                Next
            Next
            For Each t As String In MsgBCCList
                Dim sArray() As String = t.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                For Each s As String In sArray
                    msg.Bcc.Add(New MailAddress(s))
                Next
            Next
            For Each f As String In MsgAttachmentFilePathList
                ' Each file is attached with the generic octet-stream media type, whatever its
                ' extension.
                msg.Attachments.Add(New System.Net.Mail.Attachment(f, System.Net.Mime.MediaTypeNames.Application.Octet))
            Next
            Return msg
        Catch ex As Exception
            Throw New Exception("BuildMsg, " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Turns CRLF line breaks into "&lt;br /&gt;" so they survive in the HTML view. A blank line
    ''' after "&lt;/div&gt;" is dropped first because the div already breaks the line. The last
    ''' Replace rejoins an anchor tag split across a line: "&lt;a", CRLF, "href=..." first becomes
    ''' "&lt;a&lt;br /&gt;href=..." and then "&lt;a href=...". A Nothing source throws inside the
    ''' Try and is returned unchanged.
    ''' </summary>
    Private Function FormatHTML(ByVal source As String) As String
        Try
            Return source.Replace("</div>" & vbCrLf & vbCrLf, "</div>").Replace(vbCrLf, "<br />").Replace("<a<br />href", "<a href")
        Catch
            Return source
        End Try
    End Function
    ''' <summary>
    ''' Converts HTML to plain text in ordered passes. It normalises and removes head, script and
    ''' style blocks, maps cells, rows, list items and paragraphs to tabs and line breaks, removes
    ''' every remaining tag, decodes a few entities and then tidies whitespace. On any exception,
    ''' including a Nothing source, it returns the original text.
    ''' </summary>
    Private Function StripHTML(ByVal source As String) As String
        Dim result As String
        Try
            result = source.Replace("</div>" & vbCrLf & vbCrLf, "</div>" & vbCrLf)
            ' Opening and closing tags are first normalised to bare "<head>" and "</head>", so the
            ' removal pattern needs to match only one form; the same is done for script and style.
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*head([^>])*>", "<head>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(<( )*(/)( )*head( )*>)", "</head>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' The greedy ".*" removes everything from the first "<head>" to the last "</head>" on
            ' the same line, since "." does not match a newline under these options.
            result = System.Text.RegularExpressions.Regex.Replace(result, "(<head>).*(</head>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*script([^>])*>", "<script>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(<( )*(/)( )*script( )*>)", "</script>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(<script>).*(</script>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*style([^>])*>", "<style>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(<( )*(/)( )*style( )*>)", "</style>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(<style>).*(</style>)", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Cells become tabs, br and li tags become single CRs, and rows and paragraphs become
            ' double CRs. Opening div tags vanish here, and closing div tags go with the catch-all
            ' pass below. The "p" pattern also matches any tag whose name starts with p, such as
            ' "<pre>".
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*td([^>])*>", vbTab, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*br( )*>", vbCr, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*li( )*>", vbCr, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*div([^>])*>", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*tr([^>])*>", vbCr & vbCr, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<( )*p([^>])*>", vbCr & vbCr, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "<[^>]*>", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, " ", " ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "&bull;", " * ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "&lsaquo;", "<", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "&rsaquo;", ">", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "&trade;", "(tm)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "&frasl;", "/", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Entities are decoded only after every tag has been removed, so an escaped
            ' "&lt;b&gt;" stays in the text as "<b>" instead of being stripped as a tag.
            result = System.Text.RegularExpressions.Regex.Replace(result, "&lt;", "<", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "&gt;", ">", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "&copy;", "(c)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "&reg;", "(r)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Any entity of 2 to 6 characters not decoded above is dropped; for example, "&nbsp;"
            ' becomes nothing.
            result = System.Text.RegularExpressions.Regex.Replace(result, "&(.{2,6});", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' These passes remove spaces between CRs and tabs and drop tabs that sit between two
            ' CRs; for example, a CR, two spaces and a CR become two CRs.
            result = System.Text.RegularExpressions.Regex.Replace(result, "(" & vbCr & ")( )+(" & vbCr & ")", vbCr & vbCr, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(" & vbTab & ")( )+(" & vbTab & ")", vbTab & vbTab, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(" & vbTab & ")( )+(" & vbCr & ")", vbTab & vbCr, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(" & vbCr & ")( )+(" & vbTab & ")", vbCr & vbTab, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(" & vbCr & ")(" & vbTab & ")+(" & vbCr & ")", vbCr & vbCr, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            result = System.Text.RegularExpressions.Regex.Replace(result, "(" & vbCr & ")(" & vbTab & ")+", vbCr & vbTab, System.Text.RegularExpressions.RegexOptions.IgnoreCase)


            ' Each pass handles one run length. The first pass replaces three CRs with two and
            ' five tabs with four, and the next handles four CRs and six tabs. Five CRs become
            ' four after the first pass (three are replaced by two, and two remain), then two
            ' after the second. The loop bound is the length at loop start, and each pass scans
            ' the whole string, so the time grows with the square of the text length.
            Dim breaks As String = vbCr & vbCr & vbCr
            Dim tabs As String = vbTab & vbTab & vbTab & vbTab & vbTab
            For Index As Integer = 0 To result.Length - 1
                result = result.Replace(breaks, vbCr & vbCr)
                result = result.Replace(tabs, vbTab & vbTab & vbTab & vbTab)
                breaks = breaks & vbCr
                tabs = tabs & vbTab
            Next

        Catch
            Return source
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Stores the string exactly as given and always returns True; the address is checked only when
    ''' BuildMsg parses it.
    ''' </summary>
    Public Function MsgAddTo(ByVal address As String) As Boolean Implements ISSXEMail.MsgAddTo
        MsgToList.Add(address)
        Return True
    End Function
    Public Function MsgAddCC(ByVal address As String) As Boolean Implements ISSXEMail.MsgAddCC
        MsgCCList.Add(address)
        Return True
    End Function
    Public Function MsgAddBCC(ByVal address As String) As Boolean Implements ISSXEMail.MsgAddBCC
        MsgBCCList.Add(address)
        Return True
    End Function
    ''' <summary>
    ''' Async form of SendMSMimeMessage, used by SendEmailAsync. The MIME message is disposed right
    ''' after serialisation, before the post starts. A failed status is thrown from the returned
    ''' task, which MSMailAsyncCallback then reports as faulted.
    ''' </summary>
    Public Async Function SendMSMimeMessageAsync(ByVal msg As MimeKit.MimeMessage, ByVal msgId As String) As Task
        Dim graphJSON As String
        Dim response As HttpResponseMessage = Nothing
        Using mStream As New MemoryStream()
            msg.WriteTo(mStream, System.Threading.CancellationToken.None)
            graphJSON = Convert.ToBase64String(mStream.ToArray())
        End Using
        Try
            If Not msg Is Nothing Then msg.Dispose()
        Catch
        End Try
        Using client As New HttpClient()
            client.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", SSEncrypt.MicrosoftAuth.AccessToken)
            Dim content As New StringContent(graphJSON, Encoding.UTF8, "text/plain")
            response = Await client.PostAsync("https://graph.microsoft.com/v1.0/me/sendMail", content)
        End Using
        Dim responseContent As String = Await response.Content.ReadAsStringAsync()
        If Not String.IsNullOrWhiteSpace(responseContent) Then
            responseContent = String.Format(", response content:{0}{1}", vbCrLf, responseContent)
        Else
            responseContent = String.Empty
        End If
        If Not response.IsSuccessStatusCode Then
            Throw New Exception(String.Format("StatusCode: {0}, Reason: {1}{2}", response.StatusCode, response.ReasonPhrase, responseContent))
        End If
    End Function
End Class
End Namespace
