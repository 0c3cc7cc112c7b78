Imports System.IO
Imports Microsoft.Identity.Client

' Part of the missing SSEncrypt library: the MSAL token cache behind the Microsoft
' OAuth mail sign-in, kept encrypted in the user's application data folder.
Namespace Global.SSEncrypt

    Public Class MicrosoftAuth

        ''' <summary>
        ''' The Graph permission the mail code uses (POST me/sendMail).
        ''' </summary>
        Public Shared ReadOnly Scopes As String() = {"https://graph.microsoft.com/Mail.Send"}

        Private Shared mResult As AuthenticationResult
        Private Shared ReadOnly mLock As New Object

        Private Shared ReadOnly Property CacheFile As String
            Get
                Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Smart Service")
                If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
                Return Path.Combine(folder, "MicrosoftAuth.cache")
            End Get
        End Property

        Public Shared Sub BeforeAccessNotification(ByVal args As TokenCacheNotificationArgs)
            SyncLock mLock
                If File.Exists(CacheFile) Then
                    args.TokenCache.DeserializeMsalV3((New Encryption).DecryptEx(File.ReadAllBytes(CacheFile), EncryptionLib.SSEncrypt))
                End If
            End SyncLock
        End Sub

        Public Shared Sub AfterAccessNotification(ByVal args As TokenCacheNotificationArgs)
            If args.HasStateChanged Then
                SyncLock mLock
                    File.WriteAllBytes(CacheFile, (New Encryption).EncryptEx(args.TokenCache.SerializeMsalV3(), EncryptionLib.SSEncrypt))
                End SyncLock
            End If
        End Sub

        ''' <summary>
        ''' Keeps the tokens of a sign-in for AccessToken; the cache itself is written by
        ''' AfterAccessNotification.
        ''' </summary>
        Public Shared Sub SetAuthenticationResultsAndSave(ByVal pResult As AuthenticationResult)
            mResult = pResult
        End Sub

        ''' <summary>
        ''' The access token of the last sign-in while it is valid; else one renewed silently
        ''' from the cached account's refresh token.
        ''' </summary>
        Public Shared ReadOnly Property AccessToken As String
            Get
                If mResult IsNot Nothing AndAlso mResult.ExpiresOn > DateTimeOffset.UtcNow.AddMinutes(5) Then Return mResult.AccessToken
                Dim app As IConfidentialClientApplication = ConfidentialClientApplicationBuilder.Create(Enc.EncryptionMethods.MSClientId).
                    WithClientSecret(Enc.EncryptionMethods.MSSecret).
                    WithAuthority("https://login.microsoftonline.com/common/").
                    Build()
                app.UserTokenCache.SetBeforeAccess(AddressOf BeforeAccessNotification)
                app.UserTokenCache.SetAfterAccess(AddressOf AfterAccessNotification)
                Dim account As IAccount = app.GetAccountsAsync().GetAwaiter().GetResult().FirstOrDefault()
                If account Is Nothing Then Throw New Exception("Microsoft OAuth has not been authorized.")
                SetAuthenticationResultsAndSave(app.AcquireTokenSilent(Scopes, account).ExecuteAsync().GetAwaiter().GetResult())
                Return mResult.AccessToken
            End Get
        End Property

    End Class

End Namespace
