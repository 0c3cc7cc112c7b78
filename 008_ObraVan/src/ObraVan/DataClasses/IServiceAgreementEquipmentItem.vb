Imports System.Runtime.InteropServices

Namespace ObraVan.DataClasses
''' <summary>
''' Interface for a piece of service agreement equipment
''' </summary>
<Guid("AC9F4BD4-F1B2-4335-90E8-07F91E8795C4")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IServiceAgreementEquipmentItem

    ''' <summary>
    ''' Read-only. To change the equipment, remove the item from its collection and add another.
    ''' </summary>
    <DispId(1)> ReadOnly Property Id() As String
    <DispId(2)> ReadOnly Property EquipmentId() As String

End Interface
End Namespace
