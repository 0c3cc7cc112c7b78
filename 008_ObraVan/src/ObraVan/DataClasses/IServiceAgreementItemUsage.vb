Imports System.Runtime.InteropServices

Namespace ObraVan.DataClasses
''' <summary>
''' Interface for an Item/Usage item in the service agreement job.
''' The JobInvoiceGuid is in LineRef field of the Jdetl of the service agreement job itself
''' </summary>
<Guid("90252392-69F1-4089-8236-2AA83B556E0B")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IServiceAgreementItemUsage

    ''' <summary>
    ''' Id and JItemRef are read-only through COM. Only the included units and overage price can be
    ''' set.
    ''' </summary>
    <DispId(1)> ReadOnly Property Id() As String
    <DispId(2)> ReadOnly Property JItemRef() As String
    ''' <summary>
    ''' Double allows fractional units, for example 2.5.
    ''' </summary>
    <DispId(3)> Property UnitsIncluded() As Double
    <DispId(4)> Property OveragePricePerUnit() As Double

End Interface
End Namespace
