' Declares a dual COM interface that holds one address in five read-write string properties and
' exposes two read-only result strings. It has two certify functions, each returning an Integer.
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("8B193C62-345D-41d8-98BC-EF2591CEC3EF"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISSAddressCertify

        <DispId(1)> Property AddressLine As String
        <DispId(2)> Property City As String
        <DispId(3)> Property State As String
        <DispId(4)> Property Zip() As String
        <DispId(5)> Property Country As String

        <DispId(6)> ReadOnly Property FullPostalCode As String
        <DispId(7)> ReadOnly Property Reason As String

        ''' <summary>
        ''' DispId 8 is not used between the read-only properties and the certify functions.
        ''' </summary>
        <DispId(9)> Function CertifyWithUSPS() As Integer
        <DispId(10)> Function CertifyWithGoogle() As Integer

    End Interface

End Namespace
