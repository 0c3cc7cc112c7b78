' Defines the COM contract for one service agreement. A contract is loaded by its GUID or created
' for a customer GUID, edited through its properties and child collections, and then written with
' Save or removed with Delete. The dual interface with fixed DispIds serves both early-bound and
' IDispatch callers, so the existing DispId numbers must not be renumbered.
Imports System.Runtime.InteropServices

Namespace ObraVan.DataClasses
''' <summary>
''' Interface for a single service agreement
''' </summary>
<Guid("6231574C-A4BC-4586-99B8-83CA26CEC273")> _
<InterfaceType(ComInterfaceType.InterfaceIsDual)> _
Public Interface IServiceAgreement

    ''' <summary>
    ''' The enum is backed by Byte, so only the values 0 to 255 are possible, and new states must
    ''' keep the existing numbers for callers that pass raw values.
    ''' </summary>
    Enum ContractStatusEnum As Byte
        Active = 0
        Cancelled = 1
        Expired = 2
    End Enum

    <DispId(1)> Sub LoadContract(ByVal pContractGuid As String)
    <DispId(2)> Sub NewContract(ByVal pCustomerGuid As String)

    <DispId(3)> ReadOnly Property Id() As String
    <DispId(4)> ReadOnly Property CustomerId() As String
    <DispId(5)> Property Name() As String
    <DispId(6)> Property ContractType() As String
    ''' <summary>
    ''' Date is a value type and cannot be set to empty, so each date property has a matching Clear
    ''' method further down.
    ''' </summary>
    <DispId(7)> Property InceptionDate() As Date
    <DispId(8)> Property ContractExpiry() As Date
    <DispId(9)> Property WarrantyExpiry() As Date
    <DispId(10)> Property LastRenewed() As Date
    <DispId(11)> Property IsPerpetual() As Boolean
    <DispId(12)> Property Status() As ContractStatusEnum
    <DispId(13)> Property MonthsBetweenBills() As Short
    <DispId(14)> Property ContractLengthMonths() As Short
    <DispId(15)> Property ContractAmount() As Double
    <DispId(16)> Property BillAmount() As Double
    <DispId(17)> Property MinAmountForInvoice() As Double
    <DispId(18)> Property Notes() As String
    <DispId(19)> Property Salesperson() As String
    <DispId(20)> Property QBLineItem() As String
    <DispId(21)> Property ContractPO() As String
    <DispId(22)> ReadOnly Property Jobs() As ServiceAgreementJobCollection
    <DispId(23)> ReadOnly Property ItemUsages() As ServiceAgreementItemUsageCollection
    <DispId(24)> Sub Save(ByVal pUserId As String)
    <DispId(25)> ReadOnly Property Equipment() As ServiceAgreementEquipmentCollection
    <DispId(26)> Sub ClearInceptionDate()
    <DispId(27)> Sub ClearContractExpiry()
    <DispId(28)> Sub ClearWarrantyExpiry()
    <DispId(29)> Sub ClearLastRenewed()
    <DispId(30)> Property RenewalAmount() As Double
    <DispId(31)> Property EarlyDiscount() As Double
    <DispId(32)> Sub Delete()
End Interface
End Namespace
