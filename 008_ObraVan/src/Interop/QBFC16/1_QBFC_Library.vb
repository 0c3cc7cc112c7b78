Imports ObraVan
Imports System.Runtime.InteropServices

Namespace Global.Interop.QBFC16
''' <summary>
''' The GUID is the interface ID that a cast requests from the COM object. If it differs from the
''' SDK's, the cast throws InvalidCastException.
''' </summary>
<ComImport(), Guid("7119CD49-3CD7-41fa-A542-424FCDA3CB6A")> _
Public Interface IQBBaseRef
    Inherits IQBBase

    ''' <summary>
    ''' Type is in brackets because it is a Visual Basic keyword. The brackets do not change the
    ''' member's COM name.
    ''' </summary>
    <DispId(1)> _
    ReadOnly Property [Type]() As IObjectType

    ''' <summary>
    ''' ListID has DispId 4 but is the second member declared here. An early-bound call therefore
    ''' lands on vtable slot 8, after the 3 IUnknown slots, the 4 IDispatch slots and Type at slot
    ''' 7. A late-bound IDispatch call asks for DispId 4 instead, so the two numbers differ on
    ''' purpose.
    ''' </summary>
    <DispId(4)> _
    ReadOnly Property ListID() As IQBIDType

    ''' <summary>
    ''' FullName and ListID return wrapper objects rather than text. The string is read with
    ''' GetValue on the wrapper, and IsSet can be checked before reading it.
    ''' </summary>
    <DispId(5)> _
    ReadOnly Property FullName() As IQBStringType

End Interface

''' <summary>
''' A ComImport interface defaults to dual, so early-bound calls use declaration order rather than
''' DispId. Keep members in this order with these DispIds. Inserting or moving one shifts every
''' later call to a different slot.
''' </summary>
<ComImport(), Guid("323815A9-7FAC-4ED3-9A76-F6B321C7C43B")> _
Public Interface IQBAmountType
    Inherits IBasicPropertyType

    ''' <summary>
    ''' IsSet through SetEmpty repeat the IBasicPropertyType members. A ComImport interface's own
    ''' layout holds only what it declares, so without these four, SetValue would take slot 7. As
    ''' declared, IsSet is slot 7 and GetValue is slot 12. A call made through an IQBAmountType
    ''' reference binds to these declarations, not to the inherited ones.
    ''' </summary>
    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    ''' <summary>
    ''' The amount crosses as an 8-byte Double with no conversion. A decimal such as 0.1 is held as
    ''' its nearest binary value, and GetValue returns that value as it is.
    ''' </summary>
    <DispId(5)> _
    Sub SetValue(ByVal val As Double)

    <DispId(6)> _
    Function GetValue() As Double

    ''' <summary>
    ''' Strings cross as COM BSTRs, which the marshaller allocates and frees on each call.
    ''' </summary>
    <DispId(7)> _
    Sub SetAsString(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

    ''' <summary>
    ''' GetAsString hands back the SDK's own text form of the amount. That text is separate from the
    ''' binary Double, so a caller picks between SDK formatting and .NET formatting by choosing
    ''' which getter to use.
    ''' </summary>
    <DispId(8)> _
    Function GetAsString() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' The minimum and maximum come back as strings, not Doubles. Comparing a candidate amount with
    ''' either limit therefore needs the text parsed to a number first.
    ''' </summary>
    <DispId(9)> _
    Function GetMinValue() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(10)> _
    Function GetMaxValue() As <MarshalAs(UnmanagedType.BStr)> String

End Interface

''' <summary>
''' After the shared four slots comes a Boolean pair at slots 11 and 12. On a COM interface, Boolean
''' marshals by default as VARIANT_BOOL, where True is -1, and the marshaller converts it to and
''' from .NET True and False.
''' </summary>
<ComImport(), Guid("4C462769-69E2-4f31-A9DA-1595D329D388")> _
Public Interface IQBBoolType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As Boolean)

    <DispId(6)> _
    Function GetValue() As Boolean

End Interface

''' <summary>
''' This wrapper keeps the value pair at slots 11 and 12, then adds SetTimeZone and GetTimeZone at
''' slots 13 and 14. IQBDateType stops at GetValue, so those two calls exist only here.
''' </summary>
<ComImport(), Guid("90CBC75C-EF95-454F-B4F2-67255B3FEE3C")> _
Public Interface IQBDateTimeType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    ''' <summary>
    ''' The Boolean is passed to the SDK along with the value. How the SDK applies it is not decided
    ''' here.
    ''' </summary>
    <DispId(5)> _
    Sub SetValue(ByVal val As Date, ByVal asDateOnly As Boolean)

    ''' <summary>
    ''' Date is System.DateTime, which COM interop carries as an OLE Automation DATE by default. A
    ''' DATE has no zone, so the offset travels separately through SetTimeZone and GetTimeZone.
    ''' </summary>
    <DispId(6)> _
    Function GetValue() As Date

    ''' <summary>
    ''' Hours and minutes are 16-bit Short values, matching the COM signature. Passing Integer would
    ''' need a narrowing conversion.
    ''' </summary>
    <DispId(7)> _
    Sub SetTimeZone(ByVal hours As Short, ByVal minutes As Short)

    ''' <summary>
    ''' Both values come back only through the ByRef arguments. With Out, the values the caller
    ''' passes in are not marshalled to the SDK.
    ''' </summary>
    <DispId(8)> _
    Sub GetTimeZone(<Out()> ByRef hours As Short, <Out()> ByRef minutes As Short)

End Interface

''' <summary>
''' SetValue here takes only the Date, and the interface has its own GUID. Casting a date-only
''' wrapper to IQBDateTimeType issues QueryInterface for the other GUID, and the cast fails rather
''' than mismatching arguments.
''' </summary>
<ComImport(), Guid("9685CF38-DE92-44C2-98F9-26488A921CEC")> _
Public Interface IQBDateType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As Date)

    <DispId(6)> _
    Function GetValue() As Date

End Interface

''' <summary>
''' Every value member moves an ID as a BSTR string, so the ID stays opaque text on this side and
''' nothing parses it as a number.
''' </summary>
<ComImport(), Guid("9CB47220-A6B6-4C61-BE51-EC43872F14B1")> _
Public Interface IQBIDType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

    <DispId(6)> _
    Function GetValue() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' SetValueUseMacro, GetValueUseMacro and IsSetUseMacro take slots 13 to 15. They form a trio
    ''' apart from SetValue, GetValue and IsSet, and no member declared here converts between the
    ''' two trios.
    ''' </summary>
    <DispId(7)> _
    Sub SetValueUseMacro(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

    <DispId(8)> _
    Function GetValueUseMacro() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(9)> _
    Function IsSetUseMacro() As Boolean

End Interface

''' <summary>
''' The value is a 32-bit Integer, so it ranges from -2147483648 to 2147483647 on the .NET side. As
''' with amounts, GetMinValue and GetMaxValue return text that must be parsed before any comparison.
''' </summary>
<ComImport(), Guid("1B72A4BF-EB56-4A0B-BB9C-B700D632786B")> _
Public Interface IQBIntType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As Integer)

    <DispId(6)> _
    Function GetValue() As Integer

    <DispId(7)> _
    Function GetMinValue() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(8)> _
    Function GetMaxValue() As <MarshalAs(UnmanagedType.BStr)> String

End Interface

''' <summary>
''' The first six members match IQBAmountType slot for slot, but there are no string accessors and
''' the GUID differs. A price wrapper cannot be cast to IQBAmountType or read through GetAsString.
''' </summary>
<ComImport(), Guid("C1CD310E-1C44-453c-80AC-B86A0615F636")> _
Public Interface IQBPriceType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As Double)

    <DispId(6)> _
    Function GetValue() As Double

End Interface

''' <summary>
''' The layout is identical to IQBPriceType, with the Double pair at slots 11 and 12, yet the GUIDs
''' differ. A cast from one to the other goes through QueryInterface for the other GUID and does not
''' succeed by layout alone.
''' </summary>
<ComImport(), Guid("4F59487E-157C-47C4-BA58-DBA05C746DD5")> _
Public Interface IQBQuanType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As Double)

    <DispId(6)> _
    Function GetValue() As Double

End Interface

''' <summary>
''' Enum wrappers pass the enum as its underlying 32-bit Integer; for example, bsHasBeenBilled
''' crosses as 2. Renumbering an ENBillableStatus member changes what is sent, even though this
''' interface itself stays the same.
''' </summary>
<ComImport(), Guid("2F380532-CF63-429F-8D42-484276EEFBC5")> _
Public Interface IQBENBillableStatusType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As ENBillableStatus)

    <DispId(6)> _
    Function GetValue() As ENBillableStatus

End Interface

''' <summary>
''' Unlike the billable-status wrapper, this one adds string accessors at slots 13 and 14. The value
''' can be set either as an ENDeliveryMethod number or as text.
''' </summary>
<ComImport(), Guid("2F380478-CF63-429F-8D42-484276EEFBC5")> _
Public Interface IQBENDeliveryMethodType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As ENDeliveryMethod)

    <DispId(6)> _
    Function GetValue() As ENDeliveryMethod

    <DispId(7)> _
    Sub SetAsString(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

    <DispId(8)> _
    Function GetAsString() As <MarshalAs(UnmanagedType.BStr)> String

End Interface

''' <summary>
''' The value is a plain Integer, not an enum. Only a string setter follows it, at slot 13, and with
''' no GetAsString declared, reading back is done through GetValue.
''' </summary>
<ComImport(), Guid("2F380117-CF63-429F-8D42-484276EEFBC5")> _
Public Interface IQBENiteratorType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As Integer)

    <DispId(6)> _
    Function GetValue() As Integer

    <DispId(7)> _
    Sub SetAsString(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

End Interface


''' <summary>
''' The interfaces below follow the same rule: these GUIDs and DispIds are this copy's own; keep them and
''' the member order as they are.
''' </summary>
<ComImport(), Guid("A5C9A0B6-BDD6-31DB-488E-E3479AAD8408")> _
Public Interface IBasicPropertyType

    ''' <summary>
    ''' These four are the shared slots 7 to 10 that each interface here inheriting
    ''' IBasicPropertyType repeats at the start of its own declaration. A reference typed as
    ''' IBasicPropertyType calls them through this GUID and this layout.
    ''' </summary>
    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

End Interface

''' <summary>
''' IQBBase is the declared type of IRequest.Detail and IResponse.Detail, and callers cast from it
''' to a specific interface. Calling the inherited Type on an interface that does not repeat it goes
''' through this interface, after a cast to IQBBase.
''' </summary>
<ComImport(), Guid("04D3AE54-7790-FEEC-A2A9-7319141E8381")> _
Public Interface IQBBase

    <DispId(1)> _
    ReadOnly Property [Type]() As IObjectType

End Interface

''' <summary>
''' The object's type is exposed only as text through GetAsString; no enum form is declared.
''' </summary>
<ComImport(), Guid("3F56A211-561B-1C0E-F413-F837F3A74F94")> _
Public Interface IObjectType

    <DispId(1)> _
    Function GetAsString() As <MarshalAs(UnmanagedType.BStr)> String

End Interface

''' <summary>
''' Both the value and the maximum length travel as BSTR strings. A check such as comparing
''' value.Length with the limit needs GetMaxLength's text parsed to an Integer first.
''' </summary>
<ComImport(), Guid("65DAF618-846D-3CC5-321B-511C57EDA467")> _
Public Interface IQBStringType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

    <DispId(6)> _
    Function GetValue() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(7)> _
    Function GetMaxLength() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' The edition crosses as its Integer value, so qbe_UK is sent as 2. The limit comes back as
    ''' text, just as it does from GetMaxLength.
    ''' </summary>
    <DispId(8)> _
    Function GetMaxLengthByEdition(ByVal qbEdition As ENQuickBooksEdition) As <MarshalAs(UnmanagedType.BStr)> String

End Interface

''' <summary>
''' The GUID moves as a string rather than a System.Guid, so its format is not checked on the .NET
''' side before the call.
''' </summary>
<ComImport(), Guid("E5B7495F-F396-9E1C-FCAC-9642F5AA0F29")> _
Public Interface IQBGUIDType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

    <DispId(6)> _
    Function GetValue() As <MarshalAs(UnmanagedType.BStr)> String

End Interface

''' <summary>
''' This follows the same pattern as the other enum wrappers: the ENJobStatus number crosses, for
''' example jsPending as 5.
''' </summary>
<ComImport(), Guid("FCB0CCED-753C-2B44-DC2D-95680524D7BE")> _
Public Interface IQBENJobStatusType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As ENJobStatus)

    <DispId(6)> _
    Function GetValue() As ENJobStatus

End Interface

''' <summary>
''' ENPreferredDeliveryMethod is a different enum from ENDeliveryMethod, even though both number
''' their email member 1. The two wrappers have different GUIDs and cannot stand in for each other.
''' </summary>
<ComImport(), Guid("58024FEA-70DF-7659-1460-D2579E04C192")> _
Public Interface IQBENPreferredDeliveryMethodType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As ENPreferredDeliveryMethod)

    <DispId(6)> _
    Function GetValue() As ENPreferredDeliveryMethod

End Interface

''' <summary>
''' The ENSalesTaxCountry number crosses as an Integer, so stcUS is sent as 3.
''' </summary>
<ComImport(), Guid("B42CB343-F407-1AD0-0BA2-D450F189B7FB")> _
Public Interface IQBENSalesTaxCountryType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal val As ENSalesTaxCountry)

    <DispId(6)> _
    Function GetValue() As ENSalesTaxCountry

End Interface

''' <summary>
''' A duration is split into three Short fields and a sign flag instead of a single TimeSpan. Each
''' Short holds -32768 to 32767, so converting 40000 with CShort throws OverflowException before any
''' COM call is made.
''' </summary>
<ComImport(), Guid("BD83CC00-9A36-C45E-64E8-2E3EE2F13C74")> _
Public Interface IQBDurationType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(2)> _
    Function IsEmpty() As Boolean

    <DispId(3)> _
    Sub Unset()

    <DispId(4)> _
    Sub SetEmpty()

    <DispId(5)> _
    Sub SetValue(ByVal hours As Short, ByVal minutes As Short, ByVal seconds As Short, ByVal isNegative As Boolean)

    ''' <summary>
    ''' GetValue is a Sub, so all four parts come back only through the ByRef arguments. A caller
    ''' wanting a TimeSpan must combine the three fields and the isNegative flag itself.
    ''' </summary>
    <DispId(6)> _
    Sub GetValue(<Out()> ByRef hours As Short, <Out()> ByRef minutes As Short, <Out()> ByRef seconds As Short, <Out()> ByRef isNegative As Boolean)

End Interface

''' <summary>
''' This is a string list with Count, GetAt by Integer index, and Add. Add is its only writer, and
''' no remove or clear member is declared.
''' </summary>
<ComImport(), Guid("3C87D34F-CA0C-1F00-5799-3ADD8858DB37")> _
Public Interface IBSTRList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(3)> _
    Sub Add(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

End Interface

''' <summary>
''' The list is read-only from this side: Count and GetAt only, with no Append, unlike
''' IShipToAddressList and the applied-to-transaction lists.
''' </summary>
<ComImport(), Guid("3B1B15CE-2135-291B-61C5-2C8ADC701A05")> _
Public Interface IQBBaseRefList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As IQBBaseRef

End Interface

''' <summary>
''' This list and the next two declare only Count, so their entries cannot be read through these
''' interfaces.
''' </summary>
<ComImport(), Guid("EC9AE035-B264-71E5-F4F8-76E833FDC855")> _
Public Interface IDataExtRetList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

End Interface

<ComImport(), Guid("AB820CC5-6E4C-0A8A-6109-9D4EA7FAD8B1")> _
Public Interface IContactsRetList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

End Interface

<ComImport(), Guid("7CF116E2-181C-5254-1FA0-E9AD488D4E28")> _
Public Interface IAdditionalNotesRetList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

End Interface

''' <summary>
''' Each address line is its own IQBStringType wrapper. Reading a line takes the property call and
''' then GetValue, and IsSet can tell an unset line apart before its text is used.
''' </summary>
<ComImport(), Guid("0458AFED-5301-ECC0-BD5A-A455ABCE2E18")> _
Public Interface IAddress
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property Addr1() As IQBStringType

    <DispId(2)> _
    ReadOnly Property Addr2() As IQBStringType

    <DispId(3)> _
    ReadOnly Property Addr3() As IQBStringType

    <DispId(4)> _
    ReadOnly Property Addr4() As IQBStringType

    <DispId(5)> _
    ReadOnly Property Addr5() As IQBStringType

    <DispId(6)> _
    ReadOnly Property City() As IQBStringType

    <DispId(7)> _
    ReadOnly Property State() As IQBStringType

    <DispId(8)> _
    ReadOnly Property PostalCode() As IQBStringType

    <DispId(9)> _
    ReadOnly Property Country() As IQBStringType

    <DispId(10)> _
    ReadOnly Property Note() As IQBStringType

End Interface

''' <summary>
''' The first five members match IAddress, but the GUID is different, so an address block and a full
''' address are not interchangeable.
''' </summary>
<ComImport(), Guid("09637112-041B-246C-4747-1FCCF20ADEC2")> _
Public Interface IAddressBlock
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property Addr1() As IQBStringType

    <DispId(2)> _
    ReadOnly Property Addr2() As IQBStringType

    <DispId(3)> _
    ReadOnly Property Addr3() As IQBStringType

    <DispId(4)> _
    ReadOnly Property Addr4() As IQBStringType

    <DispId(5)> _
    ReadOnly Property Addr5() As IQBStringType

End Interface

''' <summary>
''' This is IAddress with Name first and DefaultShipTo last, so every shared field sits one DispId
''' and one slot later. For example, City is DispId 6 in IAddress and 7 here.
''' </summary>
<ComImport(), Guid("6025971A-AE93-9B69-9F11-DA02273D52CF")> _
Public Interface IShipToAddress
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property Name() As IQBStringType

    <DispId(2)> _
    ReadOnly Property Addr1() As IQBStringType

    <DispId(3)> _
    ReadOnly Property Addr2() As IQBStringType

    <DispId(4)> _
    ReadOnly Property Addr3() As IQBStringType

    <DispId(5)> _
    ReadOnly Property Addr4() As IQBStringType

    <DispId(6)> _
    ReadOnly Property Addr5() As IQBStringType

    <DispId(7)> _
    ReadOnly Property City() As IQBStringType

    <DispId(8)> _
    ReadOnly Property State() As IQBStringType

    <DispId(9)> _
    ReadOnly Property PostalCode() As IQBStringType

    <DispId(10)> _
    ReadOnly Property Country() As IQBStringType

    <DispId(11)> _
    ReadOnly Property Note() As IQBStringType

    <DispId(12)> _
    ReadOnly Property DefaultShipTo() As IQBBoolType

End Interface

''' <summary>
''' Append returns an IShipToAddress wrapper whose fields are then set through its properties. GetAt
''' reads an entry by index.
''' </summary>
<ComImport(), Guid("80220219-368B-E010-4287-1153BF13A6B5")> _
Public Interface IShipToAddressList
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As IShipToAddress

    <DispId(3)> _
    Function Append() As IShipToAddress

End Interface

''' <summary>
''' The card number, name and address parts are string wrappers, while the expiration month and year
''' are 32-bit Integer wrappers.
''' </summary>
<ComImport(), Guid("A0D14001-A576-8165-C72F-20EBFBD0545D")> _
Public Interface ICreditCardInfo
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property CreditCardNumber() As IQBStringType

    <DispId(2)> _
    ReadOnly Property ExpirationMonth() As IQBIntType

    <DispId(3)> _
    ReadOnly Property ExpirationYear() As IQBIntType

    <DispId(4)> _
    ReadOnly Property NameOnCard() As IQBStringType

    <DispId(5)> _
    ReadOnly Property CreditCardAddress() As IQBStringType

    <DispId(6)> _
    ReadOnly Property CreditCardPostalCode() As IQBStringType

End Interface

''' <summary>
''' DispIds here run 1 to 64 with no gaps and follow declaration order. Each early-bound slot is
''' therefore DispId plus 6; for example, AccountNumber is slot 7. Type is not repeated here, so
''' calling it goes through IQBBase.
''' </summary>
<ComImport(), Guid("D88530AF-8E7E-FF6A-EB90-995305C4AD41")> _
Public Interface ICustomerRet
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property AccountNumber() As IQBStringType

    <DispId(2)> _
    ReadOnly Property AltContact() As IQBStringType

    <DispId(3)> _
    ReadOnly Property AltPhone() As IQBStringType

    <DispId(4)> _
    ReadOnly Property Balance() As IQBAmountType

    <DispId(5)> _
    ReadOnly Property BillAddress() As IAddress

    <DispId(6)> _
    ReadOnly Property BillAddressBlock() As IAddressBlock

    <DispId(7)> _
    ReadOnly Property CompanyName() As IQBStringType

    <DispId(8)> _
    ReadOnly Property Contact() As IQBStringType

    <DispId(9)> _
    ReadOnly Property CreditCardInfo() As ICreditCardInfo

    <DispId(10)> _
    ReadOnly Property CreditLimit() As IQBAmountType

    <DispId(11)> _
    ReadOnly Property CustomerTypeRef() As IQBBaseRef

    <DispId(12)> _
    ReadOnly Property DataExtRetList() As IDataExtRetList

    ''' <summary>
    ''' DeliveryMethod uses ENDeliveryMethod, while PreferredDeliveryMethod at DispId 63 uses
    ''' ENPreferredDeliveryMethod. The two are distinct wrappers with different enums.
    ''' </summary>
    <DispId(13)> _
    ReadOnly Property DeliveryMethod() As IQBENDeliveryMethodType

    <DispId(14)> _
    ReadOnly Property EditSequence() As IQBStringType

    <DispId(15)> _
    ReadOnly Property Email() As IQBStringType

    <DispId(16)> _
    ReadOnly Property Fax() As IQBStringType

    <DispId(17)> _
    ReadOnly Property FirstName() As IQBStringType

    <DispId(18)> _
    ReadOnly Property FullName() As IQBStringType

    <DispId(19)> _
    ReadOnly Property IsActive() As IQBBoolType

    <DispId(20)> _
    ReadOnly Property IsStatementWithParent() As IQBBoolType

    <DispId(21)> _
    ReadOnly Property ItemSalesTaxRef() As IQBBaseRef

    <DispId(22)> _
    ReadOnly Property JobDesc() As IQBStringType

    <DispId(23)> _
    ReadOnly Property JobEndDate() As IQBDateType

    <DispId(24)> _
    ReadOnly Property JobProjectedEndDate() As IQBDateType

    <DispId(25)> _
    ReadOnly Property JobStartDate() As IQBDateType

    <DispId(26)> _
    ReadOnly Property JobStatus() As IQBENJobStatusType

    <DispId(27)> _
    ReadOnly Property JobTypeRef() As IQBBaseRef

    <DispId(28)> _
    ReadOnly Property LastName() As IQBStringType

    ''' <summary>
    ''' ListID, together with EditSequence at DispId 14, forms the same pair that ICustomerMod
    ''' declares as its first two members.
    ''' </summary>
    <DispId(29)> _
    ReadOnly Property ListID() As IQBIDType

    <DispId(30)> _
    ReadOnly Property MiddleName() As IQBStringType

    <DispId(31)> _
    ReadOnly Property Mobile() As IQBStringType

    <DispId(32)> _
    ReadOnly Property Name() As IQBStringType

    <DispId(33)> _
    ReadOnly Property Notes() As IQBStringType

    <DispId(34)> _
    ReadOnly Property Pager() As IQBStringType

    <DispId(35)> _
    ReadOnly Property ParentRef() As IQBBaseRef

    <DispId(36)> _
    ReadOnly Property Phone() As IQBStringType

    <DispId(37)> _
    ReadOnly Property PreferredPaymentMethodRef() As IQBBaseRef

    <DispId(38)> _
    ReadOnly Property PriceLevelRef() As IQBBaseRef

    <DispId(39)> _
    ReadOnly Property PrintAs() As IQBStringType

    <DispId(40)> _
    ReadOnly Property ResaleNumber() As IQBStringType

    <DispId(41)> _
    ReadOnly Property SalesRepRef() As IQBBaseRef

    <DispId(42)> _
    ReadOnly Property SalesTaxCodeRef() As IQBBaseRef

    <DispId(43)> _
    ReadOnly Property SalesTaxCountry() As IQBENSalesTaxCountryType

    <DispId(44)> _
    ReadOnly Property Salutation() As IQBStringType

    <DispId(45)> _
    ReadOnly Property ShipToAddressName() As IQBStringType

    <DispId(46)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(47)> _
    ReadOnly Property ShipAddressBlock() As IAddressBlock

    <DispId(48)> _
    ReadOnly Property Sublevel() As IQBIntType

    <DispId(49)> _
    ReadOnly Property Suffix() As IQBStringType

    <DispId(50)> _
    ReadOnly Property TermsRef() As IQBBaseRef

    <DispId(51)> _
    ReadOnly Property TimeCreated() As IQBDateTimeType

    <DispId(52)> _
    ReadOnly Property TimeModified() As IQBDateTimeType

    <DispId(53)> _
    ReadOnly Property TotalBalance() As IQBAmountType

    <DispId(54)> _
    ReadOnly Property CurrencyRef() As IQBBaseRef

    <DispId(55)> _
    ReadOnly Property ExternalGUID() As IQBGUIDType

    <DispId(56)> _
    ReadOnly Property TaxRegistrationNumber() As IQBStringType

    <DispId(57)> _
    ReadOnly Property AdditionalContactRefList() As IQBBaseRefList

    <DispId(58)> _
    ReadOnly Property AdditionalNotesRetList() As IAdditionalNotesRetList

    <DispId(59)> _
    ReadOnly Property Cc() As IQBStringType

    <DispId(60)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(61)> _
    ReadOnly Property ContactsRetList() As IContactsRetList

    <DispId(62)> _
    ReadOnly Property JobTitle() As IQBStringType

    <DispId(63)> _
    ReadOnly Property PreferredDeliveryMethod() As IQBENPreferredDeliveryMethodType

    ''' <summary>
    ''' ShipToAddressList is the last member, at DispId 64, which makes it slot 70. Inserting a
    ''' member anywhere above it would move this call and every one between.
    ''' </summary>
    <DispId(64)> _
    ReadOnly Property ShipToAddressList() As IShipToAddressList

End Interface

''' <summary>
''' The interface inherits IQBBase, so an IQBBase reference such as IResponse.Detail can be cast to
''' it. The cast succeeds only if the object answers QueryInterface for this GUID. There is no
''' Append.
''' </summary>
<ComImport(), Guid("EA0B4293-4AE5-0991-FEC8-C42BB660D530")> _
Public Interface ICustomerRetList
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As ICustomerRet

End Interface

''' <summary>
''' ShipAddress is a single IAddress, while ShipToAddressList is the list form; both address shapes
''' are reachable from one modify wrapper.
''' </summary>
<ComImport(), Guid("4B32E986-DFD4-57A2-D37D-AFF364E1A219")> _
Public Interface ICustomerMod
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property ListID() As IQBIDType

    <DispId(2)> _
    ReadOnly Property EditSequence() As IQBStringType

    <DispId(3)> _
    ReadOnly Property Name() As IQBStringType

    <DispId(4)> _
    ReadOnly Property IsActive() As IQBBoolType

    <DispId(5)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(6)> _
    ReadOnly Property ShipToAddressList() As IShipToAddressList

End Interface

''' <summary>
''' There are two separate string lists, one for IDs and one for full names. Each is filled with
''' IBSTRList.Add, one string per call.
''' </summary>
<ComImport(), Guid("E478438E-8A64-AAEC-6BE8-3D3A528FCBA6")> _
Public Interface IORCustomerListQuery

    <DispId(1)> _
    ReadOnly Property ListIDList() As IBSTRList

    <DispId(2)> _
    ReadOnly Property FullNameList() As IBSTRList

End Interface

''' <summary>
''' IncludeRetElementList is another IBSTRList, and the names added to it pass to the SDK as plain
''' strings with no check on this side.
''' </summary>
<ComImport(), Guid("E639B35B-957F-5368-B6B1-5381423E5237")> _
Public Interface ICustomerQuery
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property ORCustomerListQuery() As IORCustomerListQuery

    <DispId(2)> _
    ReadOnly Property IncludeRetElementList() As IBSTRList

End Interface

''' <summary>
''' Version parts come back as strings, not numbers. Compared as text, "9" sorts after "16", so
''' ordering MajorVersion values needs a parse first.
''' </summary>
<ComImport(), Guid("FE7EE52A-A0E8-661B-2E1C-E69AA3BEFB7E")> _
Public Interface IHostRet
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property ProductName() As IQBStringType

    <DispId(2)> _
    ReadOnly Property MajorVersion() As IQBStringType

    <DispId(3)> _
    ReadOnly Property MinorVersion() As IQBStringType

    <DispId(4)> _
    ReadOnly Property Country() As IQBStringType

    <DispId(5)> _
    ReadOnly Property SupportedQBXMLVersionList() As IBSTRList

End Interface

''' <summary>
''' The interface declares no members of its own, so its layout ends after the IDispatch slots. The
''' inherited Type is reached through IQBBase.
''' </summary>
<ComImport(), Guid("BDE1A316-FCAC-6D8B-319D-47B4AEA75EA0")> _
Public Interface IPreferencesRet
    Inherits IQBBase

End Interface

''' <summary>
''' MaxReturned is an IQBIntType, so the limit is a 32-bit Integer set through SetValue.
''' </summary>
<ComImport(), Guid("F6FC7A9D-39FF-8DA8-696F-329491042255")> _
Public Interface IQBMaxReturnedFilter

    <DispId(1)> _
    ReadOnly Property MaxReturned() As IQBIntType

End Interface

''' <summary>
''' The filter is exposed as ListFilter. IORListQueryWithOwnerIDAndClass returns the same filter
''' type under ListWithClassFilter, so setting MaxReturned reads the same through either holder.
''' </summary>
<ComImport(), Guid("49C91B1D-F3A3-CD08-D71E-F4C8AEECA9A8")> _
Public Interface IORListQuery

    <DispId(1)> _
    ReadOnly Property ListFilter() As IQBMaxReturnedFilter

End Interface

<ComImport(), Guid("CB714F93-92DA-DCCB-BFA2-D80D731B2E2E")> _
Public Interface IORListQueryWithOwnerIDAndClass

    <DispId(1)> _
    ReadOnly Property ListWithClassFilter() As IQBMaxReturnedFilter

End Interface

''' <summary>
''' The item query interfaces share one layout: iterator, iteratorID and a list-query holder at
''' slots 7 to 9. Each has its own GUID, so the wrapper returned by one Append function casts only
''' to its matching interface.
''' </summary>
<ComImport(), Guid("BE68A68D-0D20-1D39-6FB3-8044F410D99E")> _
Public Interface IItemServiceQuery
    Inherits IQBBase

    ''' <summary>
    ''' IResponse exposes iteratorID as a plain String. Carrying it into this query therefore goes
    ''' through IQBStringType.SetValue on the iteratorID wrapper.
    ''' </summary>
    <DispId(1)> _
    ReadOnly Property iterator() As IQBENiteratorType

    <DispId(2)> _
    ReadOnly Property iteratorID() As IQBStringType

    <DispId(3)> _
    ReadOnly Property ORListQueryWithOwnerIDAndClass() As IORListQueryWithOwnerIDAndClass

End Interface

''' <summary>
''' This has the same three members and slots as IItemServiceQuery, under its own GUID.
''' </summary>
<ComImport(), Guid("E7AE1F85-BB9F-5CA4-08CB-FCF0140E9C6E")> _
Public Interface IItemInventoryQuery
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property iterator() As IQBENiteratorType

    <DispId(2)> _
    ReadOnly Property iteratorID() As IQBStringType

    <DispId(3)> _
    ReadOnly Property ORListQueryWithOwnerIDAndClass() As IORListQueryWithOwnerIDAndClass

End Interface

''' <summary>
''' Same layout as the other item queries; only the GUID sets it apart.
''' </summary>
<ComImport(), Guid("6196C18A-4AEA-585C-CE14-0309A7215B32")> _
Public Interface IItemInventoryAssemblyQuery
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property iterator() As IQBENiteratorType

    <DispId(2)> _
    ReadOnly Property iteratorID() As IQBStringType

    <DispId(3)> _
    ReadOnly Property ORListQueryWithOwnerIDAndClass() As IORListQueryWithOwnerIDAndClass

End Interface

''' <summary>
''' Same layout as the other item queries; the filter is reached through ListWithClassFilter.
''' </summary>
<ComImport(), Guid("3B1BD45D-D2BC-BBEA-98BE-36B71E9AE18D")> _
Public Interface IItemNonInventoryQuery
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property iterator() As IQBENiteratorType

    <DispId(2)> _
    ReadOnly Property iteratorID() As IQBStringType

    <DispId(3)> _
    ReadOnly Property ORListQueryWithOwnerIDAndClass() As IORListQueryWithOwnerIDAndClass

End Interface

''' <summary>
''' Same three members as the other item queries, under its own GUID.
''' </summary>
<ComImport(), Guid("46580430-875C-D446-FC56-EFD4AB22EA1B")> _
Public Interface IItemOtherChargeQuery
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property iterator() As IQBENiteratorType

    <DispId(2)> _
    ReadOnly Property iteratorID() As IQBStringType

    <DispId(3)> _
    ReadOnly Property ORListQueryWithOwnerIDAndClass() As IORListQueryWithOwnerIDAndClass

End Interface

''' <summary>
''' Same three members as the other item queries, under its own GUID.
''' </summary>
<ComImport(), Guid("E92ECB3F-D0F0-2EBF-79C4-178C7F943913")> _
Public Interface IItemPaymentQuery
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property iterator() As IQBENiteratorType

    <DispId(2)> _
    ReadOnly Property iteratorID() As IQBStringType

    <DispId(3)> _
    ReadOnly Property ORListQueryWithOwnerIDAndClass() As IORListQueryWithOwnerIDAndClass

End Interface

''' <summary>
''' Same three members as the other item queries, under its own GUID.
''' </summary>
<ComImport(), Guid("2D9B2757-923F-CFDB-FC3E-6CC9C22CC105")> _
Public Interface IItemDiscountQuery
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property iterator() As IQBENiteratorType

    <DispId(2)> _
    ReadOnly Property iteratorID() As IQBStringType

    <DispId(3)> _
    ReadOnly Property ORListQueryWithOwnerIDAndClass() As IORListQueryWithOwnerIDAndClass

End Interface

''' <summary>
''' This differs from the other item queries only in its third member, an IORListQuery, whose filter
''' is reached through ListFilter instead of ListWithClassFilter.
''' </summary>
<ComImport(), Guid("7EAFE8ED-9E9B-7279-B92B-3C1699507A45")> _
Public Interface IItemGroupQuery
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property iterator() As IQBENiteratorType

    <DispId(2)> _
    ReadOnly Property iteratorID() As IQBStringType

    <DispId(3)> _
    ReadOnly Property ORListQuery() As IORListQuery

End Interface

''' <summary>
''' IInvoiceMod adds TxnID and EditSequence at the front but has no TemplateRef or PONumber. Fields
''' before Memo shift: TxnDate is DispId 4 here and 5 there, while Memo is 12 in both.
''' </summary>
<ComImport(), Guid("EA172AC3-EE74-281D-94B0-9662AF6EA0A1")> _
Public Interface IInvoiceAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(2)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(3)> _
    ReadOnly Property TemplateRef() As IQBBaseRef

    <DispId(4)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(5)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(6)> _
    ReadOnly Property BillAddress() As IAddress

    <DispId(7)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(8)> _
    ReadOnly Property PONumber() As IQBStringType

    <DispId(9)> _
    ReadOnly Property TermsRef() As IQBBaseRef

    <DispId(10)> _
    ReadOnly Property DueDate() As IQBDateType

    <DispId(11)> _
    ReadOnly Property ItemSalesTaxRef() As IQBBaseRef

    <DispId(12)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(13)> _
    ReadOnly Property IsToBePrinted() As IQBBoolType

    <DispId(14)> _
    ReadOnly Property IsToBeEmailed() As IQBBoolType

End Interface

''' <summary>
''' TxnID is an IQBIDType and EditSequence an IQBStringType, the same pair of wrapper types that
''' ICustomerMod starts with.
''' </summary>
<ComImport(), Guid("464AFAC1-FBA2-4FF0-9E45-38AC5E988363")> _
Public Interface IInvoiceMod
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property TxnID() As IQBIDType

    <DispId(2)> _
    ReadOnly Property EditSequence() As IQBStringType

    <DispId(3)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(4)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(5)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(6)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(7)> _
    ReadOnly Property BillAddress() As IAddress

    <DispId(8)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(9)> _
    ReadOnly Property TermsRef() As IQBBaseRef

    <DispId(10)> _
    ReadOnly Property DueDate() As IQBDateType

    <DispId(11)> _
    ReadOnly Property ItemSalesTaxRef() As IQBBaseRef

    <DispId(12)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(13)> _
    ReadOnly Property IsToBePrinted() As IQBBoolType

    <DispId(14)> _
    ReadOnly Property IsToBeEmailed() As IQBBoolType

End Interface

''' <summary>
''' Compared with IInvoiceAdd, there is no TemplateRef, PONumber, TermsRef or DueDate, so every
''' field after RefNumber has a lower DispId than its namesake there.
''' </summary>
<ComImport(), Guid("200761D6-E22D-A1FF-0836-0DDBB9D6BE97")> _
Public Interface ICreditMemoAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(2)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(3)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(4)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(5)> _
    ReadOnly Property BillAddress() As IAddress

    <DispId(6)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(7)> _
    ReadOnly Property ItemSalesTaxRef() As IQBBaseRef

    <DispId(8)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(9)> _
    ReadOnly Property IsToBePrinted() As IQBBoolType

    <DispId(10)> _
    ReadOnly Property IsToBeEmailed() As IQBBoolType

End Interface

''' <summary>
''' These are the Add members behind TxnID and EditSequence, each two DispIds higher; for example,
''' Memo is 8 in ICreditMemoAdd and 10 here.
''' </summary>
<ComImport(), Guid("C2E97716-A550-A765-2479-8323E1E0A412")> _
Public Interface ICreditMemoMod
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property TxnID() As IQBIDType

    <DispId(2)> _
    ReadOnly Property EditSequence() As IQBStringType

    <DispId(3)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(4)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(5)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(6)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(7)> _
    ReadOnly Property BillAddress() As IAddress

    <DispId(8)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(9)> _
    ReadOnly Property ItemSalesTaxRef() As IQBBaseRef

    <DispId(10)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(11)> _
    ReadOnly Property IsToBePrinted() As IQBBoolType

    <DispId(12)> _
    ReadOnly Property IsToBeEmailed() As IQBBoolType

End Interface

''' <summary>
''' The two amounts are IQBAmountType wrappers backed by Doubles.
''' </summary>
<ComImport(), Guid("9AEA5589-86B6-C911-616B-038896D5CFE3")> _
Public Interface IAppliedToTxnAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property TxnID() As IQBIDType

    <DispId(2)> _
    ReadOnly Property PaymentAmount() As IQBAmountType

    <DispId(3)> _
    ReadOnly Property DiscountAmount() As IQBAmountType

End Interface

''' <summary>
''' Each Append call returns its own IAppliedToTxnAdd wrapper for the caller to fill.
''' </summary>
<ComImport(), Guid("9FADFADA-139E-D7EB-B4A7-8FA25640C07C")> _
Public Interface IAppliedToTxnAddList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As IAppliedToTxnAdd

    <DispId(3)> _
    Function Append() As IAppliedToTxnAdd

End Interface

''' <summary>
''' The members and order match IAppliedToTxnAdd, but the GUID differs, so Add and Mod entries
''' cannot be cast to each other.
''' </summary>
<ComImport(), Guid("97825C4E-97F6-95DA-97B0-3C3225468597")> _
Public Interface IAppliedToTxnMod
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property TxnID() As IQBIDType

    <DispId(2)> _
    ReadOnly Property PaymentAmount() As IQBAmountType

    <DispId(3)> _
    ReadOnly Property DiscountAmount() As IQBAmountType

End Interface

<ComImport(), Guid("F67F32C8-977E-4805-0AA4-ECE0DB0073A1")> _
Public Interface IAppliedToTxnModList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As IAppliedToTxnMod

    <DispId(3)> _
    Function Append() As IAppliedToTxnMod

End Interface

''' <summary>
''' The auto-apply flag and the explicit applied-to list sit side by side in one holder.
''' </summary>
<ComImport(), Guid("FD80BA31-2DEF-0F6C-9F3A-727363E168ED")> _
Public Interface IORApplyPayment

    <DispId(1)> _
    ReadOnly Property IsAutoApply() As IQBBoolType

    <DispId(2)> _
    ReadOnly Property AppliedToTxnAddList() As IAppliedToTxnAddList

End Interface

''' <summary>
''' Applied-to entries are reached through ORApplyPayment at DispId 9, one level deeper than in
''' IReceivePaymentMod, which exposes AppliedToTxnModList directly.
''' </summary>
<ComImport(), Guid("54D4212A-81C0-DA05-E5D0-866BD919D2A7")> _
Public Interface IReceivePaymentAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(2)> _
    ReadOnly Property ARAccountRef() As IQBBaseRef

    <DispId(3)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(4)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(5)> _
    ReadOnly Property TotalAmount() As IQBAmountType

    <DispId(6)> _
    ReadOnly Property PaymentMethodRef() As IQBBaseRef

    <DispId(7)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(8)> _
    ReadOnly Property DepositToAccountRef() As IQBBaseRef

    <DispId(9)> _
    ReadOnly Property ORApplyPayment() As IORApplyPayment

End Interface

''' <summary>
''' There is no ORApplyPayment holder here, so the auto-apply flag is not reachable from this
''' wrapper.
''' </summary>
<ComImport(), Guid("52B0A0E4-A3FF-CB0C-82D3-773E0C256F8E")> _
Public Interface IReceivePaymentMod
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property TxnID() As IQBIDType

    <DispId(2)> _
    ReadOnly Property EditSequence() As IQBStringType

    <DispId(3)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(4)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(5)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(6)> _
    ReadOnly Property TotalAmount() As IQBAmountType

    <DispId(7)> _
    ReadOnly Property PaymentMethodRef() As IQBBaseRef

    <DispId(8)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(9)> _
    ReadOnly Property AppliedToTxnModList() As IAppliedToTxnModList

End Interface

''' <summary>
''' Quantity, Rate and Amount all hold Doubles, but each is set through a different wrapper
''' interface: IQBQuanType, IQBPriceType and IQBAmountType.
''' </summary>
<ComImport(), Guid("05958E0E-7AE3-C8DA-5EBB-F7412A1C88DB")> _
Public Interface ISalesReceiptLineAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property ItemRef() As IQBBaseRef

    <DispId(2)> _
    ReadOnly Property Desc() As IQBStringType

    <DispId(3)> _
    ReadOnly Property Quantity() As IQBQuanType

    <DispId(4)> _
    ReadOnly Property Rate() As IQBPriceType

    <DispId(5)> _
    ReadOnly Property Amount() As IQBAmountType

    <DispId(6)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(7)> _
    ReadOnly Property SalesTaxCodeRef() As IQBBaseRef

End Interface

''' <summary>
''' The holder has the single SalesReceiptLineAdd member. A line comes from Append on the list
''' below, and is then filled through this property.
''' </summary>
<ComImport(), Guid("B4908D76-F764-329F-F404-A0079187FFA0")> _
Public Interface IORSalesReceiptLineAdd

    <DispId(1)> _
    ReadOnly Property SalesReceiptLineAdd() As ISalesReceiptLineAdd

End Interface

''' <summary>
''' Append returns the holder, not the line itself, so a line's fields are one more property call
''' away.
''' </summary>
<ComImport(), Guid("D3EE3DCC-4AF7-6BE3-CE33-C953F3132550")> _
Public Interface IORSalesReceiptLineAddList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As IORSalesReceiptLineAdd

    <DispId(3)> _
    Function Append() As IORSalesReceiptLineAdd

End Interface

''' <summary>
''' Lines hang off ORSalesReceiptLineAddList at DispId 12, the last member, so they sit behind a
''' list and a holder.
''' </summary>
<ComImport(), Guid("48F895FE-214C-6D8D-68CA-3E7581CC65F3")> _
Public Interface ISalesReceiptAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(2)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(3)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(4)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(5)> _
    ReadOnly Property BillAddress() As IAddress

    <DispId(6)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(7)> _
    ReadOnly Property CheckNumber() As IQBStringType

    <DispId(8)> _
    ReadOnly Property PaymentMethodRef() As IQBBaseRef

    <DispId(9)> _
    ReadOnly Property ItemSalesTaxRef() As IQBBaseRef

    <DispId(10)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(11)> _
    ReadOnly Property DepositToAccountRef() As IQBBaseRef

    <DispId(12)> _
    ReadOnly Property ORSalesReceiptLineAddList() As IORSalesReceiptLineAddList

End Interface

''' <summary>
''' IsActive is declared here, and IsToBePrinted is not, unlike the invoice and credit memo Add
''' wrappers.
''' </summary>
<ComImport(), Guid("32C6E749-9413-CD0A-6A0F-458C4B749FEF")> _
Public Interface IEstimateAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(2)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(3)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(4)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(5)> _
    ReadOnly Property BillAddress() As IAddress

    <DispId(6)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(7)> _
    ReadOnly Property IsActive() As IQBBoolType

    <DispId(8)> _
    ReadOnly Property PONumber() As IQBStringType

    <DispId(9)> _
    ReadOnly Property TermsRef() As IQBBaseRef

    <DispId(10)> _
    ReadOnly Property DueDate() As IQBDateType

    <DispId(11)> _
    ReadOnly Property ItemSalesTaxRef() As IQBBaseRef

    <DispId(12)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(13)> _
    ReadOnly Property IsToBeEmailed() As IQBBoolType

End Interface

''' <summary>
''' Duration uses the split hours, minutes, seconds and sign form of IQBDurationType. BillableStatus
''' carries an ENBillableStatus number.
''' </summary>
<ComImport(), Guid("EB446169-6CDC-DBE4-F069-C6E724FCBC28")> _
Public Interface ITimeTrackingAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(2)> _
    ReadOnly Property EntityRef() As IQBBaseRef

    <DispId(3)> _
    ReadOnly Property CustomerRef() As IQBBaseRef

    <DispId(4)> _
    ReadOnly Property ItemServiceRef() As IQBBaseRef

    <DispId(5)> _
    ReadOnly Property Duration() As IQBDurationType

    <DispId(6)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(7)> _
    ReadOnly Property Notes() As IQBStringType

    <DispId(8)> _
    ReadOnly Property BillableStatus() As IQBENBillableStatusType

End Interface

''' <summary>
''' VendorAddress takes the place of BillAddress, and ExpectedDate sits beside DueDate.
''' </summary>
<ComImport(), Guid("6194B063-FF42-62AD-6E1A-C80D23B55E82")> _
Public Interface IPurchaseOrderAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property VendorRef() As IQBBaseRef

    <DispId(2)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(3)> _
    ReadOnly Property ShipToEntityRef() As IQBBaseRef

    <DispId(4)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(5)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(6)> _
    ReadOnly Property VendorAddress() As IAddress

    <DispId(7)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(8)> _
    ReadOnly Property TermsRef() As IQBBaseRef

    <DispId(9)> _
    ReadOnly Property DueDate() As IQBDateType

    <DispId(10)> _
    ReadOnly Property ExpectedDate() As IQBDateType

    <DispId(11)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(12)> _
    ReadOnly Property VendorMsg() As IQBStringType

    <DispId(13)> _
    ReadOnly Property IsToBePrinted() As IQBBoolType

    <DispId(14)> _
    ReadOnly Property IsToBeEmailed() As IQBBoolType

End Interface

''' <summary>
''' All fourteen IPurchaseOrderAdd members follow TxnID and EditSequence in the same order, so each
''' is exactly two DispIds higher; for example, Memo is 11 in the Add and 13 here.
''' </summary>
<ComImport(), Guid("EF26C852-1687-18A5-1E79-24BC53C8C73A")> _
Public Interface IPurchaseOrderMod
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property TxnID() As IQBIDType

    <DispId(2)> _
    ReadOnly Property EditSequence() As IQBStringType

    <DispId(3)> _
    ReadOnly Property VendorRef() As IQBBaseRef

    <DispId(4)> _
    ReadOnly Property ClassRef() As IQBBaseRef

    <DispId(5)> _
    ReadOnly Property ShipToEntityRef() As IQBBaseRef

    <DispId(6)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(7)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(8)> _
    ReadOnly Property VendorAddress() As IAddress

    <DispId(9)> _
    ReadOnly Property ShipAddress() As IAddress

    <DispId(10)> _
    ReadOnly Property TermsRef() As IQBBaseRef

    <DispId(11)> _
    ReadOnly Property DueDate() As IQBDateType

    <DispId(12)> _
    ReadOnly Property ExpectedDate() As IQBDateType

    <DispId(13)> _
    ReadOnly Property Memo() As IQBStringType

    <DispId(14)> _
    ReadOnly Property VendorMsg() As IQBStringType

    <DispId(15)> _
    ReadOnly Property IsToBePrinted() As IQBBoolType

    <DispId(16)> _
    ReadOnly Property IsToBeEmailed() As IQBBoolType

End Interface

''' <summary>
''' APAccountRef follows VendorRef, and there is no ShipAddress.
''' </summary>
<ComImport(), Guid("B6781382-7592-FF5E-D9E1-87F2DDE50080")> _
Public Interface IBillAdd
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property VendorRef() As IQBBaseRef

    <DispId(2)> _
    ReadOnly Property APAccountRef() As IQBBaseRef

    <DispId(3)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(4)> _
    ReadOnly Property DueDate() As IQBDateType

    <DispId(5)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(6)> _
    ReadOnly Property VendorAddress() As IAddress

    <DispId(7)> _
    ReadOnly Property TermsRef() As IQBBaseRef

    <DispId(8)> _
    ReadOnly Property Memo() As IQBStringType

End Interface

''' <summary>
''' As with purchase orders, every IBillAdd member sits exactly two DispIds higher here; for
''' example, TermsRef is 7 in the Add and 9 here.
''' </summary>
<ComImport(), Guid("B2386C78-8F5C-A212-E9F3-38A338F4BD3E")> _
Public Interface IBillMod
    Inherits IQBBase

    <DispId(1)> _
    ReadOnly Property TxnID() As IQBIDType

    <DispId(2)> _
    ReadOnly Property EditSequence() As IQBStringType

    <DispId(3)> _
    ReadOnly Property VendorRef() As IQBBaseRef

    <DispId(4)> _
    ReadOnly Property APAccountRef() As IQBBaseRef

    <DispId(5)> _
    ReadOnly Property TxnDate() As IQBDateType

    <DispId(6)> _
    ReadOnly Property DueDate() As IQBDateType

    <DispId(7)> _
    ReadOnly Property RefNumber() As IQBStringType

    <DispId(8)> _
    ReadOnly Property VendorAddress() As IAddress

    <DispId(9)> _
    ReadOnly Property TermsRef() As IQBBaseRef

    <DispId(10)> _
    ReadOnly Property Memo() As IQBStringType

End Interface

''' <summary>
''' OnError is read-write, so it takes two vtable slots, a getter and a setter. The value crosses as
''' an ENRqOnError Integer, with roeRollback sent as 2.
''' </summary>
<ComImport(), Guid("F0633CA7-FB90-3E15-A1F0-B7812BE8918C")> _
Public Interface IRqMsgSetAttributes

    <DispId(1)> _
    Property OnError() As ENRqOnError

End Interface

''' <summary>
''' Each Append function returns a typed wrapper for the request kind in its name. DispIds run 1 to
''' 28 without gaps, so each slot is DispId plus 6.
''' </summary>
<ComImport(), Guid("B45EDCA4-A04F-E90D-E9AB-9A3EFAE67AB9")> _
Public Interface IMsgSetRequest

    <DispId(1)> _
    ReadOnly Property Attributes() As IRqMsgSetAttributes

    <DispId(2)> _
    ReadOnly Property RequestList() As IRequestList

    ''' <summary>
    ''' No host-query interface is declared, so this request is returned only as IQBBase.
    ''' </summary>
    <DispId(3)> _
    Function AppendHostQueryRq() As IQBBase

    <DispId(4)> _
    Function AppendCustomerQueryRq() As ICustomerQuery

    <DispId(5)> _
    Function AppendCustomerModRq() As ICustomerMod

    <DispId(6)> _
    Function AppendItemServiceQueryRq() As IItemServiceQuery

    <DispId(7)> _
    Function AppendItemInventoryQueryRq() As IItemInventoryQuery

    <DispId(8)> _
    Function AppendItemInventoryAssemblyQueryRq() As IItemInventoryAssemblyQuery

    <DispId(9)> _
    Function AppendItemNonInventoryQueryRq() As IItemNonInventoryQuery

    <DispId(10)> _
    Function AppendItemOtherChargeQueryRq() As IItemOtherChargeQuery

    <DispId(11)> _
    Function AppendItemPaymentQueryRq() As IItemPaymentQuery

    <DispId(12)> _
    Function AppendItemDiscountQueryRq() As IItemDiscountQuery

    <DispId(13)> _
    Function AppendItemGroupQueryRq() As IItemGroupQuery

    <DispId(14)> _
    Function AppendInvoiceAddRq() As IInvoiceAdd

    <DispId(15)> _
    Function AppendInvoiceModRq() As IInvoiceMod

    <DispId(16)> _
    Function AppendCreditMemoAddRq() As ICreditMemoAdd

    <DispId(17)> _
    Function AppendCreditMemoModRq() As ICreditMemoMod

    <DispId(18)> _
    Function AppendReceivePaymentAddRq() As IReceivePaymentAdd

    <DispId(19)> _
    Function AppendReceivePaymentModRq() As IReceivePaymentMod

    <DispId(20)> _
    Function AppendSalesReceiptAddRq() As ISalesReceiptAdd

    <DispId(21)> _
    Function AppendEstimateAddRq() As IEstimateAdd

    <DispId(22)> _
    Function AppendTimeTrackingAddRq() As ITimeTrackingAdd

    <DispId(23)> _
    Function AppendPurchaseOrderAddRq() As IPurchaseOrderAdd

    <DispId(24)> _
    Function AppendPurchaseOrderModRq() As IPurchaseOrderMod

    <DispId(25)> _
    Function AppendBillAddRq() As IBillAdd

    <DispId(26)> _
    Function AppendBillModRq() As IBillMod

    ''' <summary>
    ''' ToXMLString is slot 33 here but slot 8 on IMsgSetResponse. The same name sits at different
    ''' slots on the two interfaces.
    ''' </summary>
    <DispId(27)> _
    Function ToXMLString() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' ClearRequests is the last slot, 34. A member added after it leaves the earlier slots alone,
    ''' while one inserted before it shifts every later call.
    ''' </summary>
    <DispId(28)> _
    Sub ClearRequests()

End Interface

''' <summary>
''' RequestID is an Integer here but a String on IResponse, so matching a request to its response
''' needs a conversion, such as 3 against "3".
''' </summary>
<ComImport(), Guid("FCFC943F-C9B3-BE88-C757-16D2E491A36F")> _
Public Interface IRequest

    <DispId(1)> _
    ReadOnly Property RequestID() As Integer

    <DispId(2)> _
    ReadOnly Property Detail() As IQBBase

End Interface

''' <summary>
''' The entries are read-only IRequest wrappers, obtained by index through GetAt.
''' </summary>
<ComImport(), Guid("59BAD310-E8AA-7D48-F99B-48751E238358")> _
Public Interface IRequestList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As IRequest

End Interface

''' <summary>
''' Status is split into an Integer code and two strings. Detail is typed only as IQBBase, and
''' reaching a record list needs a cast, which runs QueryInterface with the target interface's GUID.
''' </summary>
<ComImport(), Guid("3F2DAC8B-0C70-2342-BD2F-6AB466DF6721")> _
Public Interface IResponse

    <DispId(1)> _
    ReadOnly Property RequestID() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(2)> _
    ReadOnly Property StatusCode() As Integer

    <DispId(3)> _
    ReadOnly Property StatusSeverity() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(4)> _
    ReadOnly Property StatusMessage() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' iteratorRemainingCount and iteratorID are plain values here, not wrappers, so they are read
    ''' directly without GetValue.
    ''' </summary>
    <DispId(5)> _
    ReadOnly Property iteratorRemainingCount() As Integer

    <DispId(6)> _
    ReadOnly Property iteratorID() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(7)> _
    ReadOnly Property Detail() As IQBBase

End Interface

''' <summary>
''' This is a read-only list: Count plus GetAt returning IResponse.
''' </summary>
<ComImport(), Guid("FD5324A5-D844-6B21-CE9A-AC6C4C7C2ABE")> _
Public Interface IResponseList

    <DispId(1)> _
    ReadOnly Property Count() As Integer

    <DispId(2)> _
    Function GetAt(ByVal index As Integer) As IResponse

End Interface

''' <summary>
''' ResponseList is slot 7 and ToXMLString is slot 8.
''' </summary>
<ComImport(), Guid("7AC5A946-A98D-E87C-7832-CA5A22679AD1")> _
Public Interface IMsgSetResponse

    <DispId(1)> _
    ReadOnly Property ResponseList() As IResponseList

    <DispId(2)> _
    Function ToXMLString() As <MarshalAs(UnmanagedType.BStr)> String

End Interface

''' <summary>
''' A zero-initialized ENOpenMode reads as omSingleUser, because that member is 0.
''' </summary>
Public Enum ENOpenMode
    omSingleUser = 0
    omMultiUser = 1
    omDontCare = 2
End Enum

''' <summary>
''' A zero-initialized ENRqOnError reads as roeStop.
''' </summary>
Public Enum ENRqOnError
    roeStop = 0
    roeContinue = 1
    roeRollback = 2
End Enum

''' <summary>
''' A zero-initialized ENQuickBooksEdition reads as qbe_US.
''' </summary>
Public Enum ENQuickBooksEdition
    qbe_US = 0
    qbe_CA = 1
    qbe_UK = 2
End Enum

''' <summary>
''' A zero-initialized ENDeliveryMethod reads as dmPrint, not as an empty value.
''' </summary>
Public Enum ENDeliveryMethod
    dmPrint = 0
    dmEmail = 1
    dmFax = 2
End Enum

''' <summary>
''' Here 0 is pdmNone, so a zero-initialized ENPreferredDeliveryMethod reads as none, unlike
''' ENDeliveryMethod, whose 0 is dmPrint.
''' </summary>
Public Enum ENPreferredDeliveryMethod
    pdmNone = 0
    pdmEmail = 1
    pdmMail = 2
End Enum

''' <summary>
''' A zero-initialized ENBillableStatus reads as bsBillable.
''' </summary>
Public Enum ENBillableStatus
    bsBillable = 0
    bsNotBillable = 1
    bsHasBeenBilled = 2
End Enum

''' <summary>
''' jsNone is 3, not 0, so a zero-initialized ENJobStatus reads as jsAwarded.
''' </summary>
Public Enum ENJobStatus
    jsAwarded = 0
    jsClosed = 1
    jsInProgress = 2
    jsNone = 3
    jsNotAwarded = 4
    jsPending = 5
End Enum

''' <summary>
''' stcUS is 3, and 0 is stcAustralia, so a zero-initialized ENSalesTaxCountry reads as
''' stcAustralia.
''' </summary>
Public Enum ENSalesTaxCountry
    stcAustralia = 0
    stcCanada = 1
    stcUK = 2
    stcUS = 3
End Enum

End Namespace
