Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

' The encryption library's own classes (the missing SSEncrypt library): they stand in the
' namespace SSEncrypt that the callers import, beside the licensing web reference of this project.
Namespace Global.SSEncrypt

    ''' <summary>
    ''' The named keys callers pass to EncryptEx/DecryptEx in place of a key number.
    ''' </summary>
    Public Enum EncryptionLib
        SSEncrypt = 0
    End Enum

    ''' <summary>
    ''' Encrypts and decrypts strings and byte arrays with AES, one key for each key number, so
    ''' that what one part encrypts with a key number the others decrypt with the same number.
    ''' Strings travel as base64 text of the IV followed by the cipher text of their UTF-8 bytes.
    ''' </summary>
    Public Class Encryption

        Private Const DefaultKey As Integer = 1

        Public Function Encrypt(ByVal pText As String) As String
            Return EncryptEx(pText, DefaultKey)
        End Function

        Public Function Decrypt(ByVal pText As String) As String
            Return DecryptEx(pText, DefaultKey)
        End Function

        ''' <summary>
        ''' An empty or missing text stays empty.
        ''' </summary>
        Public Function EncryptEx(ByVal pText As String, ByVal pKey As Integer) As String
            If String.IsNullOrEmpty(pText) Then Return ""
            Return Convert.ToBase64String(EncryptEx(Encoding.UTF8.GetBytes(pText), pKey))
        End Function

        Public Function DecryptEx(ByVal pText As String, ByVal pKey As Integer) As String
            If String.IsNullOrEmpty(pText) Then Return ""
            Return Encoding.UTF8.GetString(DecryptEx(Convert.FromBase64String(pText), pKey))
        End Function

        Public Function EncryptEx(ByVal pData As Byte(), ByVal pKey As Integer) As Byte()
            Return Transform(pData, KeyBytes(pKey), True)
        End Function

        Public Function DecryptEx(ByVal pData As Byte(), ByVal pKey As Integer) As Byte()
            Return Transform(pData, KeyBytes(pKey), False)
        End Function

        Private Shared Function KeyBytes(ByVal pKey As Integer) As Byte()
            Using kdf As New Rfc2898DeriveBytes("SSEncrypt key " & pKey.ToString(), Encoding.ASCII.GetBytes("SSEncrypt salt"), 1000)
                Return kdf.GetBytes(32)
            End Using
        End Function

        ''' <summary>
        ''' AES-CBC with PKCS7 padding; the output starts with the 16-byte random IV that the
        ''' reverse direction reads back.
        ''' </summary>
        Friend Shared Function Transform(ByVal pData As Byte(), ByVal pKey As Byte(), ByVal pEncrypt As Boolean) As Byte()
            Using aes As Aes = Aes.Create()
                aes.Key = pKey
                If pEncrypt Then
                    aes.GenerateIV()
                    Using ms As New MemoryStream()
                        ms.Write(aes.IV, 0, aes.IV.Length)
                        Using cs As New CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write)
                            cs.Write(pData, 0, pData.Length)
                        End Using
                        Return ms.ToArray()
                    End Using
                End If
                Dim iv(15) As Byte
                Array.Copy(pData, iv, 16)
                aes.IV = iv
                Using dec As ICryptoTransform = aes.CreateDecryptor()
                    Return dec.TransformFinalBlock(pData, 16, pData.Length - 16)
                End Using
            End Using
        End Function

    End Class

    ''' <summary>
    ''' Encrypts short texts (ids and tokens put in web addresses) with a key given as text.
    ''' </summary>
    Public Class CryptographyHelper

        Public Shared Function EncryptData(ByVal pText As String, ByVal pKey As String) As String
            If String.IsNullOrEmpty(pText) Then Return ""
            Return Convert.ToBase64String(Encryption.Transform(Encoding.UTF8.GetBytes(pText), KeyBytes(pKey), True))
        End Function

        Public Shared Function DecryptData(ByVal pText As String, ByVal pKey As String) As String
            If String.IsNullOrEmpty(pText) Then Return ""
            Return Encoding.UTF8.GetString(Encryption.Transform(Convert.FromBase64String(pText), KeyBytes(pKey), False))
        End Function

        Private Shared Function KeyBytes(ByVal pKey As String) As Byte()
            Using sha As SHA256 = SHA256.Create()
                Return sha.ComputeHash(Encoding.UTF8.GetBytes(If(pKey, "")))
            End Using
        End Function

    End Class

End Namespace
