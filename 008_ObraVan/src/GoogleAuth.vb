' Runs an interactive OAuth 2.0 authorization-code sign-in with PKCE against Google in the user's
' browser, catching the redirect on a temporary loopback HttpListener, and reports the refresh
' token or an error through two events. AuthorizeOAuth sends non-Gmail SMTP hosts to
' MicrosoftAuth, passing this instance. For Gmail it blocks on DoGoogleOAuthAsync, which opens the
' browser, waits up to SignInTimeout, checks the returned state and hands the code and verifier to
' PerformCodeExchangeAsync. GetAccessTokenFromRefreshToken later trades a stored refresh token for
' an access token.
Imports CefSharp.DevTools.Network
Imports Google.Apis.Auth.OAuth2
Imports Microsoft.Identity.Client
Imports Newtonsoft.Json
Imports SSEncrypt
Imports ObraVan.ObraVan.Utilities
Imports ObraVan.ObraVan.Utilities.HWndToIWin32Window
Imports SSSettings
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Runtime.ConstrainedExecution
Imports System.Security.Cryptography
Imports System.Text

Public Class GoogleAuth

	''' <summary>
	''' Raised with the refresh token once a Gmail sign-in returns a token set that passes
	''' IsTokenRecordsValid.
	''' </summary>
	Public Event AuthorizeOAuthToken As Action(Of String)
	''' <summary>
	''' Raised with the innermost exception's message when any step of AuthorizeOAuth fails, so
	''' AuthorizeOAuth itself does not throw to its caller.
	''' </summary>
	Public Event AuthorizeOAuthError As Action(Of String)

	Private Const AuthorizationEndpoint As String = "https://accounts.google.com/o/oauth2/v2/auth"
	''' <summary>
	''' DoGoogleOAuthAsync requests exactly one scope: GmailScope when isGmail is True, otherwise
	''' this one.
	''' </summary>
	Private Const CalScope As String = "https://www.googleapis.com/auth/calendar"
	''' <summary>
	''' How long the loopback listener waits for the browser's redirect before the sign-in fails.
	''' </summary>
	Friend Shared ReadOnly SignInTimeout As TimeSpan = TimeSpan.FromMinutes(5)
	Private Const GmailScope As String = "https://www.googleapis.com/auth/gmail.send"


	Public Sub AuthorizeOAuth(acc As HWndToIWin32Window, smtpHost As String)
		' Sets the process-wide protocol before any request, which also covers the HttpWebRequest
		' in PerformCodeExchangeAsync.
		ServicePointManager.SecurityProtocol = My.TLSVersion

		Try

			If String.IsNullOrWhiteSpace(smtpHost) Then
				Throw New Exception($"Missing {NameOf(smtpHost)} value.")
			End If

			' Any host not containing "gmail.com" in any letter case, e.g. "smtp.example.org",
			' skips the Google flow entirely.
			If smtpHost.IndexOf("gmail.com", StringComparison.OrdinalIgnoreCase) = -1 Then
				Dim msAuth As New MicrosoftAuth
				msAuth.AuthorizeOAuth(Me)


				Return

			End If

			' Task.Run moves the async flow onto the thread pool and .Result blocks until sign-in
			' finishes or times out; failures arrive wrapped in an AggregateException, which
			' GetBaseException unwraps in the Catch.
			Dim tRecs As Dictionary(Of String, String) = Task.Run(Function() DoGoogleOAuthAsync(True)).Result
			If Not IsTokenRecordsValid(tRecs) Then
				Throw New Exception("Error: Invalid token response.")
			End If

			' Only the refresh token is passed on; the access token from this exchange is dropped,
			' so later calls go through GetAccessTokenFromRefreshToken.
			Dim refreshToken As String = tRecs.Item("refresh_token").ToString()

			RaiseAuthorizeOAuthTokenEvent(refreshToken)

		Catch ex As Exception
			RaiseAuthorizeOAuthErrorEvent(ex.GetBaseException().Message)
		End Try
	End Sub

	Public Sub RaiseAuthorizeOAuthTokenEvent(refreshToken As String)
		RaiseEvent AuthorizeOAuthToken(refreshToken)
	End Sub

	Public Sub RaiseAuthorizeOAuthErrorEvent(errorMessage As String)
		RaiseEvent AuthorizeOAuthError(errorMessage)
	End Sub


	''' <summary>
	''' Returns True or throws, never False; a Nothing result (non-success status or no access_token
	''' field) becomes an exception.
	''' </summary>
	Public Function GetAccessTokenFromRefreshToken(refreshToken As String, ByRef accessToken As String) As Boolean

		accessToken = Nothing

		accessToken = Task.Run(Function() GetAccessTokenFromRefreshTokenAsync(refreshToken)).Result

		If String.IsNullOrWhiteSpace(accessToken) Then
			Throw New Exception("Error: Invalid token response.")
		End If

		Return True
	End Function


	''' <summary>
	''' All three fields must be present and non-blank; a response with no refresh_token is rejected
	''' even if it carries an access token.
	''' </summary>
	Private Function IsTokenRecordsValid(tRecs As Dictionary(Of String, String)) As Boolean
		If tRecs Is Nothing OrElse tRecs.Count = 0 Then Return False
		If Not tRecs.ContainsKey("access_token") Then Return False
		If Not tRecs.ContainsKey("refresh_token") Then Return False
		If Not tRecs.ContainsKey("token_type") Then Return False
		If String.IsNullOrWhiteSpace(tRecs.Item("access_token")) Then Return False
		If String.IsNullOrWhiteSpace(tRecs.Item("refresh_token")) Then Return False
		If String.IsNullOrWhiteSpace(tRecs.Item("token_type")) Then Return False

		Return True
	End Function


	''' <summary>
	''' Port 0 makes the OS pick a free loopback port; the listener is stopped at once so the port
	''' is released before DoGoogleOAuthAsync registers it with HttpListener.
	''' </summary>
	Public Shared Function GetRandomUnusedPort() As Integer
		Dim listener = New TcpListener(IPAddress.Loopback, 0)
		listener.Start()
		Dim port = DirectCast(listener.LocalEndpoint, IPEndPoint).Port
		listener.[Stop]()
		Return port
	End Function

	''' <summary>
	''' Gives length random bytes as unpadded base64url, so 32 bytes yield 43 characters; length
	''' must be at least 1, because 0 makes length - 1 overflow the unsigned type.
	''' </summary>
	Public Shared Function RandomDataBase64url(length As UInteger) As String
		' generates a crypotigraphically strong random string
		Dim rng = New RNGCryptoServiceProvider()
		Dim bytes = New Byte(length - 1) {}
		rng.GetBytes(bytes)
		Return Enc.EncryptionMethods.Base64urlencodeNoPadding(bytes)
	End Function

	''' <summary>
	''' Posts a refresh_token grant; a non-success status is not thrown but returns Nothing, as does
	''' a reply without access_token.
	''' </summary>
	Private Async Function GetAccessTokenFromRefreshTokenAsync(refreshToken As String) As Task(Of String)
		Using httpClient = New HttpClient()

			' Builds the Token request
			Dim tokenRequest = New Dictionary(Of String, String) From {
				{"client_id", My.GCIClientId},
				{"client_secret", My.GCIClientSecret},
				{"refresh_token", refreshToken},
				{"grant_type", "refresh_token"}
			}
			Dim content = New FormUrlEncodedContent(tokenRequest)

			' Performs the token request.
			Using response As HttpResponseMessage = Await httpClient.PostAsync("https://oauth2.googleapis.com/token", content)

				If response.IsSuccessStatusCode Then
					' Gets the response 
					Dim responseString As String = Await response.Content.ReadAsStringAsync()
					Dim tRecs = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(responseString)
					If tRecs.ContainsKey("access_token") Then
						Return tRecs.Item("access_token")
					End If
				End If
			End Using
		End Using
		Return Nothing
	End Function

	Public Async Function DoGoogleOAuthAsync(Optional isGmail As Boolean = False) As Task(Of Dictionary(Of String, String))

		' Creates a redirect URI using an available port on the loopback address.
		Dim redirectURI As String = String.Format("http://{0}:{1}/", IPAddress.Loopback, GetRandomUnusedPort())
		Dim s As Stream
		Dim lsnr As HttpListener


		' Creates an HttpListener to listen for requests on that redirect URI.
		lsnr = New HttpListener()
		lsnr.Prefixes.Add(redirectURI)
		lsnr.Start()

		' Creates the OAuth 2.0 authorization request.
		Dim state As String = RandomDataBase64url(32)
		Dim code_verifier As String = RandomDataBase64url(32)
		' PKCE S256: only this hashed form travels in the browser URL, and the token endpoint
		' checks it against the plain verifier.
		Dim code_challenge As String = Enc.EncryptionMethods.Base64urlencodeNoPadding(Enc.EncryptionMethods.Sha256(code_verifier))
		' Placeholder {6} takes the scope; only the redirect URI is escaped, the other values
		' being URL-safe constants or base64url.
		Dim authorizationRequest = String.Format("{0}?scope={6}&client_id={2}&response_type=code&redirect_uri={1}&state={3}&code_challenge={4}&code_challenge_method={5}", AuthorizationEndpoint, Uri.EscapeDataString(redirectURI), My.GCIClientId, state, code_challenge, "S256", IIf(isGmail, GmailScope, CalScope))

		' Opens request in the browser.
		System.Diagnostics.Process.Start(authorizationRequest)


		' Waits for the OAuth authorization response. A sign-in left unfinished stops the listener
		' and fails.
		Dim waitContext As Task(Of HttpListenerContext) = lsnr.GetContextAsync
		' WhenAny returns whichever task ends first; if the delay wins, the listener is stopped
		' before the timeout is thrown.
		If Await Task.WhenAny(waitContext, Task.Delay(SignInTimeout)) IsNot waitContext Then
			lsnr.Stop()
			Throw New TimeoutException("The sign-in was not finished in the browser.")
		End If
		Dim context As HttpListenerContext = waitContext.Result

		' Responds to the request
		Dim response As HttpListenerResponse = context.Response
		Dim responseString As String = String.Format("<html><head><meta http-equiv='refresh' content='10;url=https://www.vendor.example/'></head><body>Please return to Smart Service.</body></html>")
		Dim buf As Byte() = Encoding.UTF8.GetBytes(responseString)
		response.ContentLength64 = buf.Length
		s = response.OutputStream
		' The write is not awaited; its continuation closes the stream and stops the listener,
		' while this method goes on reading the query already held in context.
		s.WriteAsync(buf, 0, buf.Length).ContinueWith(
			Sub()
				s.Close()
				lsnr.Stop()
			End Sub)

		'Checks for errors.
		If Not context.Request.QueryString.Get("error") Is Nothing Then
			Throw New Exception(String.Format("OAuth authorization error: {0}.", context.Request.QueryString.Get("error")))
		End If

		' Extract the returned authoriztion code and state
		Dim code As String = context.Request.QueryString.Get("code")
		Dim incoming_state As String = context.Request.QueryString.Get("state")

		If String.IsNullOrWhiteSpace(code) OrElse String.IsNullOrWhiteSpace(incoming_state) Then
			Throw New Exception("Malformed authorization response. " + context.Request.Url.Query)
		End If

		' Compares the received state to the expected value, to ensure that
		' this app made the request which resulted in authoriztion.
		If incoming_state <> state Then
			Throw New Exception(String.Format("Received request with invalid state ({0})", incoming_state))
		End If

		' The redirect URI must equal the one in the authorization request, so the same string is
		' passed on.
		Return Await PerformCodeExchangeAsync(code, code_verifier, redirectURI)

	End Function

	''' <summary>
	''' An error status makes GetResponseAsync throw a WebException, which reaches AuthorizeOAuth's
	''' Catch; the parsed JSON is returned unchecked and validated by the caller.
	''' </summary>
	Private Async Function PerformCodeExchangeAsync(code As String, code_verifier As String, redirectURI As String) As Task(Of Dictionary(Of String, String))
		' Builds the request
		Dim tokenRequestURI As String = "https://www.googleapis.com/oauth2/v4/token"
		Dim r As WebResponse


		' sends the request
		Dim tokenRequest = DirectCast(WebRequest.Create(tokenRequestURI), HttpWebRequest)
		tokenRequest.Method = "POST"
		tokenRequest.ContentType = "application/x-www-form-urlencoded"
		tokenRequest.Accept = "Accept=text/html,application/xhtml+xml,application/xml;q=0.9,*/*;q=0.8"
		Dim tokenRequestBody As String = String.Format("code={0}&redirect_uri={1}&client_id={2}&code_verifier={3}&client_secret={4}&grant_type=authorization_code", code, Uri.EscapeDataString(redirectURI), My.GCIClientId, code_verifier, My.GCIClientSecret)
		Dim byteVersion As Byte() = Encoding.ASCII.GetBytes(tokenRequestBody)
		' ContentLength must equal the byte count written to the request stream below.
		tokenRequest.ContentLength = byteVersion.Length
		Using stream As Stream = tokenRequest.GetRequestStream()
			Await stream.WriteAsync(byteVersion, 0, byteVersion.Length)
		End Using

		r = Await tokenRequest.GetResponseAsync()

		Using rs = New StreamReader(r.GetResponseStream())
			Dim resp As String = Await rs.ReadToEndAsync()


			Return JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(resp)
		End Using

	End Function
End Class
