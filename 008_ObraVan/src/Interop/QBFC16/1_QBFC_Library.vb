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

    <DispId(4)> _
    ReadOnly Property ListID() As IQBIDType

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

    ''' <summary>
    ''' Strings cross as COM BSTRs, which the marshaller allocates and frees on each call.
    ''' </summary>
    <DispId(7)> _
    Sub SetAsString(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

    <DispId(8)> _
    Function GetAsString() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(9)> _
    Function GetMinValue() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(10)> _
    Function GetMaxValue() As <MarshalAs(UnmanagedType.BStr)> String

End Interface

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

    <DispId(7)> _
    Sub SetValueUseMacro(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

    <DispId(8)> _
    Function GetValueUseMacro() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(9)> _
    Function IsSetUseMacro() As Boolean

End Interface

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

<ComImport(), Guid("C1CD310E-1C44-453c-80AC-B86A0615F636")> _
Public Interface IQBPriceType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(6)> _
    Function GetValue() As Double

End Interface

<ComImport(), Guid("4F59487E-157C-47C4-BA58-DBA05C746DD5")> _
Public Interface IQBQuanType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(6)> _
    Function GetValue() As Double

End Interface

<ComImport(), Guid("2F380532-CF63-429F-8D42-484276EEFBC5")> _
Public Interface IQBENBillableStatusType
    Inherits IBasicPropertyType

    <DispId(1)> _
    Function IsSet() As Boolean

    <DispId(6)> _
    Function GetValue() As ENBillableStatus

End Interface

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

<ComImport(), Guid("2F380117-CF63-429F-8D42-484276EEFBC5")> _
Public Interface IQBENiteratorType
    Inherits IBasicPropertyType

    <DispId(7)> _
    Sub SetAsString(<MarshalAs(UnmanagedType.BStr)> ByVal val As String)

End Interface

End Namespace
