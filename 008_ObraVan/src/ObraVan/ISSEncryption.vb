' Declares a dual COM interface of paired string transforms. Encrypt and Decrypt take only the
' text, while EncryptEx and DecryptEx add an Integer key. Each returns the result as a string.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("1DAD3AD7-0AE9-4e7f-B148-A72786866C51"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISSEncryption

        <DispId(1)> Function Encrypt(ByVal pStringToEncrypt As String) As String
        <DispId(2)> Function Decrypt(ByVal pStringToDecrypt As String) As String
        <DispId(3)> Function EncryptEx(ByVal pStringToEncrypt As String, ByVal pKey As Integer) As String
        <DispId(4)> Function DecryptEx(ByVal pStringToDecrypt As String, ByVal pKey As Integer) As String

    End Interface

End Namespace
