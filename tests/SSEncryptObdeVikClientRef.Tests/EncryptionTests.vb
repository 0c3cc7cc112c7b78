Imports SSEncrypt

''' <summary>
''' Key numbers select separate keys: text and bytes come back only through the number they were
''' sealed with, and a wrong number either throws CryptographicException or gives something else.
''' </summary>
Public Class EncryptionTests

    <Fact>
    Public Sub Strings_round_trip_by_key_number_and_Decrypt_is_key_1()
        Dim enc As New Encryption
        Dim stored As String = enc.EncryptEx("pässwörd 1", 1)
        Assert.NotEqual("pässwörd 1", stored)
        Assert.Equal("pässwörd 1", enc.Decrypt(stored))
        Assert.Equal("pässwörd 1", enc.DecryptEx(enc.Encrypt("pässwörd 1"), 1))
        Assert.Equal("x", enc.DecryptEx(enc.EncryptEx("x", EncryptionLib.SSEncrypt), EncryptionLib.SSEncrypt))
        Dim other As String = Nothing
        Try
            other = enc.DecryptEx(stored, 2)
        Catch ex As System.Security.Cryptography.CryptographicException
        End Try
        ' Stays Nothing when the wrong key throws, so this passes whether decryption fails
        ' outright or returns other text.
        Assert.NotEqual("pässwörd 1", other)
        Assert.Equal("", enc.Decrypt(""))
    End Sub

    <Fact>
    Public Sub Bytes_round_trip_by_key_number()
        Dim enc As New Encryption
        ' Bytes 0 to 999 reduced mod 256, so every byte value appears at least three times in the
        ' 1000-byte input.
        Dim data As Byte() = Enumerable.Range(0, 1000).Select(Function(i) CByte(i Mod 256)).ToArray()
        Dim sent As Byte() = enc.EncryptEx(data, 3)
        Assert.False(sent.SequenceEqual(data))
        Assert.Equal(data, enc.DecryptEx(sent, 3))
        Dim other As Byte() = Nothing
        Try
            other = enc.DecryptEx(sent, 4)
        Catch ex As System.Security.Cryptography.CryptographicException
        End Try
        Assert.False(other IsNot Nothing AndAlso other.SequenceEqual(data))
    End Sub

End Class
