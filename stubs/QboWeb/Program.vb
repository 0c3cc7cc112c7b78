' Stand-in for 008's QBO web service (MyQboModule.SSAPP_BASE_URL), on 127.0.0.1 and the port of its command line.
'   GET  QboConnect.aspx            the sign-in page: signs in to a company of the local store (the realm named by
'                                   ?company=, else the one set up last), issues an access and a refresh token, and
'                                   redirects to QboConnected.aspx?realmId=<realm encrypted as the form decrypts it>.
'   POST QboKeys.ashx    realmId    the tokens issued for the realm (JSON), or {"error": ...} before any sign-in.
'   POST QboRefresh.ashx realmId, refreshToken   a new access token for a valid refresh token.
' Issued access tokens are added to the realm's AccessTokens in <store>\<realm>.json, which the Intuit SDK stand-in
' checks; issued tokens are kept in <store>\<realm>.keys.json.
Imports System.Net
Imports Newtonsoft.Json.Linq

Module Program

        Private Const RealmKey As String = "ENCRYPTION_KEY_PLACEHOLDER"
        Private mStore As String

        Sub Main(args As String())
            Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 18462)
            mStore = If(args.Length > 1, args(1), ".")
            Dim listener As New HttpListener
            listener.Prefixes.Add($"http://127.0.0.1:{port}/")
            listener.Start()
            Console.WriteLine($"QBO web stand-in on 127.0.0.1:{port}, store {mStore}")
            While True
                Dim ctx = listener.GetContext()
                Try
                    Answer(ctx)
                Catch ex As Exception
                    Console.WriteLine(ex)
                    Reply(ctx, 500, New JObject From {{"error", ex.Message}})
                End Try
            End While
        End Sub

        Private Sub Answer(ctx As HttpListenerContext)
            Dim page As String = ctx.Request.Url.AbsolutePath.Trim("/"c).ToLowerInvariant()
            Console.WriteLine($"{ctx.Request.HttpMethod} {ctx.Request.Url}")
            Select Case page
                Case "qboconnect.aspx"
                    Dim realm As String = ctx.Request.QueryString("company")
                    If String.IsNullOrEmpty(realm) Then
                        Dim latest = IO.Directory.GetFiles(mStore, "*.json").Where(Function(f) Not f.EndsWith(".keys.json")).
                            OrderByDescending(Function(f) IO.File.GetLastWriteTimeUtc(f)).FirstOrDefault()
                        If latest Is Nothing Then
                            Reply(ctx, 400, New JObject From {{"error", "There is no company to sign in to."}})
                            Return
                        End If
                        realm = IO.Path.GetFileNameWithoutExtension(latest)
                    End If
                    Issue(realm, Guid.NewGuid().ToString("N"))
                    ctx.Response.StatusCode = 302
                    ctx.Response.RedirectLocation = $"/QboConnected.aspx?realmId={Uri.EscapeDataString(SSEncrypt.CryptographyHelper.EncryptData(realm, RealmKey))}"
                    ctx.Response.Close()
                Case "qboconnected.aspx"
                    Reply(ctx, 200, New JObject From {{"connected", True}})
                Case "qbokeys.ashx"
                    Dim posted = ReadForm(ctx)
                    Dim issued = StoredKeys(posted("realmId"))
                    If issued Is Nothing Then
                        Reply(ctx, 200, New JObject From {{"error", "This realm has not been signed in."}})
                    Else
                        Reply(ctx, 200, issued)
                    End If
                Case "qborefresh.ashx"
                    Dim posted = ReadForm(ctx)
                    Dim issued = StoredKeys(posted("realmId"))
                    If issued Is Nothing OrElse issued.Value(Of String)("refreshToken") <> posted("refreshToken") Then
                        Reply(ctx, 200, New JObject From {{"error", "invalid_grant"}})
                    Else
                        Reply(ctx, 200, Issue(posted("realmId"), posted("refreshToken")))
                    End If
                Case Else
                    Reply(ctx, 404, New JObject From {{"error", "Not found"}})
            End Select
        End Sub

        ''' <summary>A new access token (good for an hour) with the given refresh token.</summary>
        Private Function Issue(realm As String, refreshToken As String) As JObject
            Dim companyFile = IO.Path.Combine(mStore, realm & ".json")
            If Not IO.File.Exists(companyFile) Then Throw New Exception("No company " & realm)
            Dim keys As New JObject From {
                {"realmId", realm},
                {"accessToken", "at-" & Guid.NewGuid().ToString("N")},
                {"refreshToken", refreshToken},
                {"accessTokenExpiresUtc", Date.UtcNow.AddHours(1)},
                {"refreshTokenExpiresUtc", Date.UtcNow.AddDays(100)}}
            Dim company = JObject.Parse(IO.File.ReadAllText(companyFile))
            Dim tokens = TryCast(company("AccessTokens"), JArray)
            If tokens Is Nothing Then
                tokens = New JArray
                company("AccessTokens") = tokens
            End If
            tokens.Add(keys("accessToken"))
            IO.File.WriteAllText(companyFile, company.ToString())
            IO.File.WriteAllText(IO.Path.Combine(mStore, realm & ".keys.json"), keys.ToString())
            Return keys
        End Function

        Private Function StoredKeys(realm As String) As JObject
            Dim f = IO.Path.Combine(mStore, realm & ".keys.json")
            If String.IsNullOrEmpty(realm) OrElse Not IO.File.Exists(f) Then Return Nothing
            Return JObject.Parse(IO.File.ReadAllText(f))
        End Function

        Private Function ReadForm(ctx As HttpListenerContext) As Specialized.NameValueCollection
            Using r As New IO.StreamReader(ctx.Request.InputStream)
                Return Web.HttpUtility.ParseQueryString(r.ReadToEnd())
            End Using
        End Function

        Private Sub Reply(ctx As HttpListenerContext, status As Integer, body As JObject)
            Dim bytes = Text.Encoding.UTF8.GetBytes(body.ToString())
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = "application/json"
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End Sub

End Module
