' Defines the read-only COM view of a single error, which pairs a numeric code with its message
' text.
Imports System.Runtime.InteropServices

Namespace ObraVan.NetworkCar
''' <summary>
''' Errors on method calls
''' </summary>
<Guid("5AC22627-12B0-4e5a-940D-59919176D957")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IResultError
    <DispId(1)> ReadOnly Property ErrorCode() As Integer
    <DispId(2)> ReadOnly Property ErrorMessage() As String
End Interface
End Namespace
