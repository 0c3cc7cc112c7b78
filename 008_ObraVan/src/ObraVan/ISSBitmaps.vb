' Declares a dual COM interface for image conversion. One call turns a picture passed as an Object
' into a byte array, and two turn a name string into an OLE IPictureDisp.
Imports stdole
Imports System.Runtime.InteropServices

Namespace ObraVan

    <Guid("642FBE6B-51EC-4b9c-8C1C-9869F25C8272"), InterfaceType(ComInterfaceType.InterfaceIsDual)>
    Public Interface ISSBitmaps
        <DispId(1)> Function StdPictureToImage(ByVal pStdPicture As Object) As Byte()
        <DispId(2)> Function IconToPictureDisp(ByVal pIconName As String) As IPictureDisp
        <DispId(3)> Function BitmapToPictureDisp(ByVal pBitmapName As String) As IPictureDisp
    End Interface

End Namespace
