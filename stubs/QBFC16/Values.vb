' Stand-in for the QuickBooks Desktop SDK's COM objects (QBFC16): the concrete values and request objects
' behind the part's own interop interfaces (008_ObraVan/src/Interop/QBFC16/1_QBFC_Library.vb).
Imports System.Runtime.InteropServices

Namespace Global.Interop.QBFC16

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBStringValue
    Implements IQBStringType

    Private _value As String
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As String)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBStringType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBStringType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBStringType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBStringType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As String) Implements IQBStringType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As String Implements IQBStringType.GetValue
        Return _value
    End Function

    ''' <summary>
    ''' Every string field reports the same fixed maximum length in this stub, whereas QBFC16
    ''' reports the limit of the particular field it belongs to.
    ''' </summary>
    Public Function GetMaxLength() As String Implements IQBStringType.GetMaxLength
        Return "4095"
    End Function

    ''' <summary>
    ''' The edition argument is ignored here and the same fixed length comes back; QBFC16 answers
    ''' for the field under the given edition.
    ''' </summary>
    Public Function GetMaxLengthByEdition(ByVal qbEdition As ENQuickBooksEdition) As String Implements IQBStringType.GetMaxLengthByEdition
        Return "4095"
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBIDValue
    Implements IQBIDType

    Private _value As String
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As String)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBIDType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBIDType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBIDType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBIDType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As String) Implements IQBIDType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As String Implements IQBIDType.GetValue
        Return _value
    End Function

    ''' <summary>
    ''' The macro text is stored as the ordinary value, so GetValue and GetValueUseMacro both return
    ''' it and IsSetUseMacro mirrors IsSet. In QBFC16, a macro stands for an ID produced earlier in
    ''' the same request set rather than being an ID itself.
    ''' </summary>
    Public Sub SetValueUseMacro(ByVal val As String) Implements IQBIDType.SetValueUseMacro
        SetValue(val)
    End Sub

    Public Function GetValueUseMacro() As String Implements IQBIDType.GetValueUseMacro
        Return _value
    End Function

    Public Function IsSetUseMacro() As Boolean Implements IQBIDType.IsSetUseMacro
        Return _isSet
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBBoolValue
    Implements IQBBoolType

    Private _value As Boolean
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As Boolean)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBBoolType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBBoolType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBBoolType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBBoolType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As Boolean) Implements IQBBoolType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As Boolean Implements IQBBoolType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBDateValue
    Implements IQBDateType

    Private _value As Date
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As Date)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBDateType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBDateType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBDateType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBDateType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As Date) Implements IQBDateType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As Date Implements IQBDateType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBDateTimeValue
    Implements IQBDateTimeType

    Private _value As Date
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As Date)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBDateTimeType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBDateTimeType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBDateTimeType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBDateTimeType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As Date, ByVal asDateOnly As Boolean) Implements IQBDateTimeType.SetValue
        SetValue(If(asDateOnly, val.Date, val))
    End Sub

    Private _tzHours As Short
    Private _tzMinutes As Short

    Public Sub SetTimeZone(ByVal hours As Short, ByVal minutes As Short) Implements IQBDateTimeType.SetTimeZone
        _tzHours = hours
        _tzMinutes = minutes
    End Sub

    Public Sub GetTimeZone(ByRef hours As Short, ByRef minutes As Short) Implements IQBDateTimeType.GetTimeZone
        hours = _tzHours
        minutes = _tzMinutes
    End Sub

    Public Sub SetValue(ByVal val As Date)
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As Date Implements IQBDateTimeType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBAmountValue
    Implements IQBAmountType

    Private _value As Double
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As Double)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBAmountType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBAmountType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBAmountType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBAmountType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As Double) Implements IQBAmountType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As Double Implements IQBAmountType.GetValue
        Return _value
    End Function

    Public Sub SetAsString(ByVal val As String) Implements IQBAmountType.SetAsString
        SetValue(CDbl(val))
    End Sub

    Public Function GetAsString() As String Implements IQBAmountType.GetAsString
        Return If(_isSet AndAlso Not _isEmpty, _value.ToString(), String.Empty)
    End Function

    Public Function GetMinValue() As String Implements IQBAmountType.GetMinValue
        Return Double.MinValue.ToString()
    End Function

    Public Function GetMaxValue() As String Implements IQBAmountType.GetMaxValue
        Return Double.MaxValue.ToString()
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBIntValue
    Implements IQBIntType

    Private _value As Integer
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As Integer)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBIntType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBIntType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBIntType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBIntType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As Integer) Implements IQBIntType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As Integer Implements IQBIntType.GetValue
        Return _value
    End Function

    Public Function GetMinValue() As String Implements IQBIntType.GetMinValue
        Return Integer.MinValue.ToString()
    End Function

    Public Function GetMaxValue() As String Implements IQBIntType.GetMaxValue
        Return Integer.MaxValue.ToString()
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBPriceValue
    Implements IQBPriceType

    Private _value As Double
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As Double)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBPriceType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBPriceType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBPriceType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBPriceType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As Double) Implements IQBPriceType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As Double Implements IQBPriceType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBQuanValue
    Implements IQBQuanType

    Private _value As Double
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As Double)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBQuanType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBQuanType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBQuanType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBQuanType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As Double) Implements IQBQuanType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As Double Implements IQBQuanType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBGUIDValue
    Implements IQBGUIDType

    Private _value As String
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As String)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBGUIDType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBGUIDType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBGUIDType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBGUIDType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As String) Implements IQBGUIDType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As String Implements IQBGUIDType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBENJobStatusValue
    Implements IQBENJobStatusType

    Private _value As ENJobStatus
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As ENJobStatus)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBENJobStatusType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBENJobStatusType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBENJobStatusType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBENJobStatusType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As ENJobStatus) Implements IQBENJobStatusType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As ENJobStatus Implements IQBENJobStatusType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBENPreferredDeliveryMethodValue
    Implements IQBENPreferredDeliveryMethodType

    Private _value As ENPreferredDeliveryMethod
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As ENPreferredDeliveryMethod)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBENPreferredDeliveryMethodType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBENPreferredDeliveryMethodType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBENPreferredDeliveryMethodType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBENPreferredDeliveryMethodType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As ENPreferredDeliveryMethod) Implements IQBENPreferredDeliveryMethodType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As ENPreferredDeliveryMethod Implements IQBENPreferredDeliveryMethodType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBENSalesTaxCountryValue
    Implements IQBENSalesTaxCountryType

    Private _value As ENSalesTaxCountry
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As ENSalesTaxCountry)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBENSalesTaxCountryType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBENSalesTaxCountryType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBENSalesTaxCountryType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBENSalesTaxCountryType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As ENSalesTaxCountry) Implements IQBENSalesTaxCountryType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As ENSalesTaxCountry Implements IQBENSalesTaxCountryType.GetValue
        Return _value
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBENDeliveryMethodValue
    Implements IQBENDeliveryMethodType

    Private _value As ENDeliveryMethod
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As ENDeliveryMethod)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBENDeliveryMethodType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBENDeliveryMethodType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBENDeliveryMethodType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBENDeliveryMethodType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As ENDeliveryMethod) Implements IQBENDeliveryMethodType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As ENDeliveryMethod Implements IQBENDeliveryMethodType.GetValue
        Return _value
    End Function

    Public Sub SetAsString(ByVal val As String) Implements IQBENDeliveryMethodType.SetAsString
        SetValue([Enum].Parse(GetType(ENDeliveryMethod), val, True))
    End Sub

    Public Function GetAsString() As String Implements IQBENDeliveryMethodType.GetAsString
        Return If(_isSet AndAlso Not _isEmpty, _value.ToString(), String.Empty)
    End Function
End Class

''' <summary>A value the front end sets and the code reads; IsSet until Unset, IsEmpty after SetEmpty.</summary>
Public Class QBENBillableStatusValue
    Implements IQBENBillableStatusType

    Private _value As ENBillableStatus
    Private _isSet As Boolean
    Private _isEmpty As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal val As ENBillableStatus)
        SetValue(val)
    End Sub
    Public Function IsSet() As Boolean Implements IBasicPropertyType.IsSet, IQBENBillableStatusType.IsSet
        Return _isSet
    End Function

    Public Function IsEmpty() As Boolean Implements IBasicPropertyType.IsEmpty, IQBENBillableStatusType.IsEmpty
        Return _isEmpty
    End Function

    Public Sub Unset() Implements IBasicPropertyType.Unset, IQBENBillableStatusType.Unset
        _value = Nothing
        _isSet = False
        _isEmpty = False
    End Sub

    Public Sub SetEmpty() Implements IBasicPropertyType.SetEmpty, IQBENBillableStatusType.SetEmpty
        _value = Nothing
        _isSet = True
        _isEmpty = True
    End Sub
    Public Sub SetValue(ByVal val As ENBillableStatus) Implements IQBENBillableStatusType.SetValue
        _value = val
        _isSet = True
        _isEmpty = False
    End Sub

    Public Function GetValue() As ENBillableStatus Implements IQBENBillableStatusType.GetValue
        Return _value
    End Function
End Class

End Namespace
