Imports System.Security.Cryptography
Imports System.Text

' Helpers of the missing SSEncrypt library that the e-mail and OAuth code calls.
Namespace Global.SSEncrypt.Enc

    Public Class EncryptionMethods

        ''' <summary>
        ''' The Microsoft OAuth application's id and secret were kept hidden in this library;
        ''' they hold no value here.
        ''' </summary>
        Public Shared ReadOnly Property MSClientId As String
            Get
                Return Nothing
            End Get
        End Property

        Public Shared ReadOnly Property MSSecret As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' True when the mail account was authorized through OAuth (a refresh token is held),
        ''' so the message goes through the provider's API instead of SMTP.
        ''' </summary>
        Public Shared Function SendEmailWithOAuth(ByVal pAuthType As String, ByVal pRefreshToken As String, ByVal pSmtpHost As String) As Boolean
            Return pAuthType IsNot Nothing AndAlso pAuthType.IndexOf("OAuth", StringComparison.OrdinalIgnoreCase) >= 0 _
                AndAlso Not String.IsNullOrWhiteSpace(pRefreshToken) AndAlso Not String.IsNullOrWhiteSpace(pSmtpHost)
        End Function

        Public Shared Function IsGmail(ByVal pSmtpHost As String) As Boolean
            Return pSmtpHost IsNot Nothing AndAlso pSmtpHost.IndexOf("gmail.com", StringComparison.OrdinalIgnoreCase) >= 0
        End Function

        ''' <summary>
        ''' Base64url (RFC 4648 §5) without the trailing '=' padding.
        ''' </summary>
        Public Shared Function Base64urlencodeNoPadding(ByVal pBuffer As Byte()) As String
            Return Convert.ToBase64String(pBuffer).Replace("+", "-").Replace("/", "_").TrimEnd("="c)
        End Function

        Public Shared Function Sha256(ByVal pText As String) As Byte()
            Using sha As SHA256 = System.Security.Cryptography.SHA256.Create()
                Return sha.ComputeHash(Encoding.UTF8.GetBytes(pText))
            End Using
        End Function

        ''' <summary>
        ''' Removes the record and field delimiters (U+FFFD, U+FFFE) that the exchange files use,
        ''' so a text holding them can't split a record.
        ''' </summary>
        Public Shared Function CleanRogueDelimiters(ByVal pText As String) As String
            If pText Is Nothing Then Return Nothing
            Return pText.Replace(ChrW(&HFFFD), "").Replace(ChrW(&HFFFE), "")
        End Function

    End Class

End Namespace
