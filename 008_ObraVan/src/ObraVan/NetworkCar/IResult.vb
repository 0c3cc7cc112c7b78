' Defines the read-only COM view of a call outcome: a success flag, an error count and a message.
Imports System.Runtime.InteropServices

Namespace ObraVan.NetworkCar
''' <summary>
''' Result interface
''' </summary>
<Guid("F858460B-E9B2-444d-9CC9-DB537CA92681")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IResult
    <DispId(1)> ReadOnly Property ErrorCount() As Integer
    <DispId(2)> ReadOnly Property OK() As Boolean
    <DispId(3)> ReadOnly Property ErrorMessage() As String
End Interface
End Namespace
