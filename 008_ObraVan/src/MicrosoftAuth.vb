' Signs a user in to Microsoft through the system browser and saves the resulting tokens,
' reporting success or failure through events on the passed GoogleAuth. A localhost listener on a
' free port receives the browser redirect carrying the authorization code. A background task
' answers the browser and stops the listener, while the code is exchanged for tokens through an
' MSAL confidential client whose token cache is hooked to SSEncrypt handlers.
Imports Microsoft.Identity.Client
Imports SSEncrypt

Public Class MicrosoftAuth

    Public Sub AuthorizeOAuth(ga As GoogleAuth)
        Dim httpListener As System.Net.HttpListener = Nothing
        Dim stopListenerOnError As Boolean = True
        Try
            ' The same URI is escaped into the browser URL and given to WithRedirectUri, and the
            ' code exchange needs both to match exactly.
            Dim redirectUri As String = $"http://localhost:{GoogleAuth.GetRandomUnusedPort}/"
            httpListener = New System.Net.HttpListener()
            httpListener.Prefixes.Add(redirectUri)
            httpListener.Start()

            Dim authUrlString As String = "https://login.microsoftonline.com/common/oauth2/v2.0/authorize?client_id="
            ' Scopes are joined with spaces, the form the authorize endpoint expects in its scope
            ' parameter.
            System.Diagnostics.Process.Start($"{authUrlString}{Enc.EncryptionMethods.MSClientId}&response_type=code&redirect_uri={Uri.EscapeDataString(redirectUri)}&scope={String.Join(" ", SSEncrypt.MicrosoftAuth.Scopes)}")

            ' Blocks until the browser is redirected back to the listener, or fails when the
            ' sign-in is left unfinished.
            Dim waitContext = System.Threading.Tasks.Task.Run(Function() httpListener.GetContextAsync())
            If Not waitContext.Wait(GoogleAuth.SignInTimeout) Then Throw New TimeoutException("The sign-in was not finished in the browser.")
            Dim context As System.Net.HttpListenerContext = waitContext.Result
            Dim code = context.Request.QueryString.Get("code")

            Dim response As System.Net.HttpListenerResponse = context.Response
            Dim responseString = "<html><body>You may close this window or tab and return to Smart Service.</body></html>"
            Dim buffer = System.Text.Encoding.UTF8.GetBytes(responseString)
            response.ContentLength64 = buffer.Length
            Dim output As System.IO.Stream = response.OutputStream
            ' From here on, the background task owns stopping the listener, so the Catch block
            ' must not stop it a second time.
            stopListenerOnError = False
            System.Threading.Tasks.Task.Factory.StartNew(Sub()
                                                             output.Write(buffer, 0, buffer.Length)
                                                             output.Close()
                                                             httpListener.Stop()
                                                         End Sub)

            Dim confidentialClientApplication = ConfidentialClientApplicationBuilder.Create(Enc.EncryptionMethods.MSClientId).
                    WithClientSecret(Enc.EncryptionMethods.MSSecret).
                    WithAuthority("https://login.microsoftonline.com/common/").
                    WithRedirectUri(redirectUri).
                    Build()

            ' The cache handlers are registered before the token request so that the acquired
            ' tokens pass through them.
            confidentialClientApplication.UserTokenCache.SetBeforeAccess(AddressOf SSEncrypt.MicrosoftAuth.BeforeAccessNotification)
            confidentialClientApplication.UserTokenCache.SetAfterAccess(AddressOf SSEncrypt.MicrosoftAuth.AfterAccessNotification)
            SSEncrypt.MicrosoftAuth.SetAuthenticationResultsAndSave(confidentialClientApplication.AcquireTokenByAuthorizationCode(SSEncrypt.MicrosoftAuth.Scopes, code).ExecuteAsync().GetAwaiter().GetResult())
            ' Subscribers receive this fixed string rather than a real refresh token.
            ga.RaiseAuthorizeOAuthTokenEvent("Refresh token placeholder to indicate Microsoft OAuth flow was used.")

        Catch ex As Exception
            If stopListenerOnError AndAlso httpListener IsNot Nothing Then httpListener.Stop()
            ga.RaiseAuthorizeOAuthErrorEvent(ex.Message)
        End Try
    End Sub
End Class
