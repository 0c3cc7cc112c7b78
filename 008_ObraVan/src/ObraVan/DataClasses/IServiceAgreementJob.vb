Imports System.Runtime.InteropServices

Namespace ObraVan.DataClasses
''' <summary>
''' Interface for a job linked to a service agreement
''' The job is identified by Id which is the LinkId from SERVAGREE
''' </summary>
<Guid("48C4470A-E390-40fe-BC4C-559317EFAECE")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IServiceAgreementJob

    ''' <summary>
    ''' Id and CustomerId are read-only through COM. Only the visit, overage and line item values
    ''' can be set.
    ''' </summary>
    <DispId(1)> ReadOnly Property Id() As String
    <DispId(2)> ReadOnly Property CustomerId() As String
    ''' <summary>
    ''' Short caps this at 32767.
    ''' </summary>
    <DispId(3)> Property VisitsIncluded() As Short
    <DispId(4)> Property OverageAmountPerVisit() As Double
    <DispId(5)> Property QBLineItem() As String

End Interface
End Namespace
