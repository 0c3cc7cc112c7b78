Imports System.IO

' CYLEREXEmail against the SMTP stand-in (stubs/SmtpSink, 127.0.0.1:2525, messages in stubs/SmtpSink/run/mail).
Public Class EmailTests

    ''' <summary>
    ''' MailFolder is found from the test assembly's own folder, three levels up and then down into
    ''' the mail sink's run folder, so it depends on where the build puts the test binaries; every
    ''' message the sink accepts is read back from here as an .eml file.
    ''' </summary>
    Private Shared ReadOnly MailFolder As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(EmailTests).Assembly.Location), "..", "..", "..", "stubs", "SmtpSink", "run", "mail"))

    ''' <summary>
    ''' Builds a message through the same ProgId lookup the front end uses and sets everything a
    ''' send needs: the local sink's host and port, Basic authentication, a sender, the given
    ''' subject, a two-line HTML body and one To recipient; callers add recipients, attachments or
    ''' the image before sending.
    ''' </summary>
    Private Shared Function CreateEmail(ByVal subject As String) As Global.ObraVan.ObraVan.ISSXEMail
        Dim mail As Global.ObraVan.ObraVan.ISSXEMail = CType(CreateObject("ObraVan.CYLEREXEmail"), Global.ObraVan.ObraVan.ISSXEMail)
        mail.SMTPHost = "127.0.0.1"
        mail.SMTPPort = 2525
        mail.AuthenticationType = "Basic"
        mail.MsgFrom = "office@company.test"
        mail.MsgSubject = subject
        ' The body points at an inline image by content ID "logo", which resolves only if SetImage
        ' is later called with that same name; the CRLF between the two lines is expected back as
        ' "<br />".
        mail.MsgBody = "<div>Your invoice</div>" & vbCrLf & "<img src=""cid:logo"">"
        mail.MsgAddTo("ann@client.test")
        Return mail
    End Function

    ''' <summary>
    ''' Opens every .eml file in the mail folder and returns the first whose subject matches
    ''' exactly, or Nothing when none matches or the folder does not exist yet; each test puts a
    ''' fresh GUID in its subject, so messages left by earlier runs never match.
    ''' </summary>
    Private Shared Function Received(ByVal subject As String) As MimeKit.MimeMessage
        For Each f As String In If(Directory.Exists(MailFolder), Directory.GetFiles(MailFolder, "*.eml"), New String() {})
            Dim m As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(f)
            If m.Subject = subject Then Return m
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub SendEmail_BySmtp_ArrivesWhole()
        Dim subject As String = "Invoice " & Guid.NewGuid.ToString
        Dim mail = CreateEmail(subject)
        mail.MsgAddTo("bob@client.test")
        mail.MsgAddCC("boss@client.test")
        ' The attachment gets a unique temp file name because the received part's FileName is
        ' compared with it exactly.
        Dim attachment As String = Path.Combine(Path.GetTempPath(), "invoice-" & Guid.NewGuid.ToString("N") & ".txt")
        File.WriteAllText(attachment, "amount due 12.50")
        mail.AddAttachment(attachment)
        Dim png As Byte()
        ' A blank 4x4 bitmap saved as PNG gives real image bytes for the inline part; their Base64
        ' form is searched for in the raw message below.
        Using bmp As New System.Drawing.Bitmap(4, 4), ms As New MemoryStream
            bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            png = ms.ToArray()
        End Using
        mail.SetImage(png, "logo")

        ' The checks that follow read the sink's folder straight away, so they expect the file to
        ' be written by the time SendEmail returns True.
        Assert.True(mail.SendEmail())

        Dim m As MimeKit.MimeMessage = Received(subject)
        Assert.NotNull(m)
        Assert.Equal({"ann@client.test", "bob@client.test"}, m.To.Mailboxes.Select(Function(a) a.Address).ToArray())
        Assert.Equal("boss@client.test", m.Cc.Mailboxes.Single().Address)
        ' X-Envelope-To lists the SMTP envelope recipients, so the CC address appears there after
        ' both To addresses even though the Cc header carries it alone.
        Assert.Equal("ann@client.test, bob@client.test, boss@client.test", m.Headers("X-Envelope-To"))
        ' Exactly one MIME part is expected among the attachments: the text file.
        Dim att As MimeKit.MimePart = m.Attachments.OfType(Of MimeKit.MimePart).Single()
        Assert.Equal(Path.GetFileName(attachment), att.FileName)
        Using ms As New MemoryStream
            att.Content.DecodeTo(ms)
            Assert.Equal("amount due 12.50", Text.Encoding.UTF8.GetString(ms.ToArray()))
        End Using
        ' Mono's SmtpClient leaves out the multipart/alternative header when a message also has
        ' attachments, so the text, HTML and inline image parts are checked in the text received.
        Dim raw As String = File.ReadAllText(Directory.GetFiles(MailFolder, "*.eml").Single(Function(f) File.ReadAllText(f).Contains(subject)))
        Assert.Contains("content-ID: <logo>", raw, StringComparison.OrdinalIgnoreCase)
        ' Line breaks are removed because the Base64 body is wrapped over several lines in the
        ' message text.
        Assert.Contains(Convert.ToBase64String(png), raw.Replace(vbCrLf, ""))
        ' "=3D" is quoted-printable for "=", so this matches the HTML part as encoded in the
        ' message, with the body's CRLF turned into "<br />".
        Assert.Contains("<div>Your invoice</div><br /><img src=3D""cid:logo"">", raw)
    End Sub

    <Fact>
    Public Sub SendEmailAsync_RaisesCompletion()
        Dim subject As String = "Async " & Guid.NewGuid.ToString
        Dim mail = CreateEmail(subject)
        ' MsgId is the value the SendAsyncCompleted handler must get back.
        mail.MsgId = "msg-42"
        Dim done As New Threading.ManualResetEventSlim
        Dim completedId As String = Nothing
        ' The handler records the id and sets the event, and the test thread blocks on that event
        ' below.
        AddHandler CType(mail, Global.ObraVan.ObraVan.CYLEREXEmail).SendAsyncCompleted, Sub(id)
                                                                                           completedId = id
                                                                                           done.Set()
                                                                                       End Sub
        mail.SendEmailAsync()
        ' Waits up to 20 seconds; False means completion was never raised.
        Assert.True(done.Wait(20000))
        Assert.Equal("msg-42", completedId)
        Assert.NotNull(Received(subject))
    End Sub

    <Fact>
    Public Sub SendEmail_WithOAuthSettings_TakesTheApiPathTheHostAsks()
        Dim errors As New List(Of String)
        ' The loop runs once per host, so errors(0) belongs to the first host and errors(1) to the
        ' second; the assertions after the loop rely on each failed send raising exactly one
        ' EmailError.
        For Each host As String In {"127.0.0.1", "smtp.gmail.com"}
            Dim subject As String = "OAuth " & Guid.NewGuid.ToString
            Dim mail = CreateEmail(subject)
            mail.SMTPHost = host
            mail.AuthenticationType = "OAuth2"
            mail.RefreshToken = "refresh-token"
            AddHandler CType(mail, Global.ObraVan.ObraVan.CYLEREXEmail).EmailError, Sub(id, msg) errors.Add(msg)
            ' With OAuth2 and only a refresh token set, the send must fail, return False and
            ' deliver nothing to the mail folder.
            Assert.False(mail.SendEmail())
            Assert.Null(Received(subject))
        Next
        ' Microsoft Graph: the MSAL application needs the hidden client secret, which holds no value here.
        Assert.Matches("^SendEmail, .*clientSecret", errors(0).Replace(vbLf, " "))
        ' Gmail API: the Google credential is refreshed first, with no MSAL involved.
        Assert.StartsWith("SendEmail, ", errors(1))
        Assert.DoesNotContain("clientSecret", errors(1))
    End Sub

End Class
