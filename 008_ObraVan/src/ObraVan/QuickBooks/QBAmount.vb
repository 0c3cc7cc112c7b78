' Holds a monetary amount as a Double behind the QBFC16 IQBAmountType interface, parsed once from
' text in the constructor. Emptiness is not tracked separately: a value of exactly 0.0 counts as
' both empty and unset, and SetEmpty and Unset both write 0.0. The numbered members such as
' IsEmpty1 and SetEmpty1 only forward to the IBasicPropertyType versions, so both interfaces see
' one state.
Namespace ObraVan.QuickBooks
Public Class QBAmount
    Implements Interop.QBFC16.IQBAmountType
    Private _value As Double = 0.0

    Public Sub New(pValue As String)
        ' Parsing uses the invariant culture. Unparseable or Nothing input leaves 0.0, which
        ' reads as empty.
        If Not Double.TryParse(pValue, System.Globalization.NumberStyles.Float Or System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, _value) Then
            ' With AllowThousands and the invariant culture, text such as 1,234.50 parses to
            ' 1234.5. TryParse has already written 0.0 on failure, and this line repeats it.
            _value = 0.0
        End If
    End Sub

    Public Function IsEmpty() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsEmpty
        ' An amount of zero read from the XML cannot be told apart from a missing one, so IsSet
        ' returns False for it.
        Return (_value = 0.0)
    End Function

    Public Function IsSet() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsSet
        Return Not (IsEmpty())
    End Function

    Public Sub SetEmpty() Implements Interop.QBFC16.IBasicPropertyType.SetEmpty
        _value = 0.0
    End Sub

    Public Sub Unset() Implements Interop.QBFC16.IBasicPropertyType.Unset
        SetEmpty()
    End Sub

    Public Function GetAsString() As String Implements Interop.QBFC16.IQBAmountType.GetAsString
        ' ToString with no culture argument formats with the current culture, not the invariant
        ' culture the constructor parses with.
        Return _value.ToString
    End Function

    Public Function GetMaxValue() As String Implements Interop.QBFC16.IQBAmountType.GetMaxValue
        Return Double.MaxValue.ToString
    End Function

    Public Function GetMinValue() As String Implements Interop.QBFC16.IQBAmountType.GetMinValue
        Return Double.MinValue.ToString
    End Function

    Public Function GetValue() As Double Implements Interop.QBFC16.IQBAmountType.GetValue
        Return _value
    End Function

    Function IsEmpty1() As Boolean Implements Interop.QBFC16.IQBAmountType.IsEmpty
        Return IsEmpty()
    End Function

    Function IsSet1() As Boolean Implements Interop.QBFC16.IQBAmountType.IsSet
        Return IsSet()
    End Function

    Sub SetAsString(val As String) Implements Interop.QBFC16.IQBAmountType.SetAsString
        ' Double.Parse throws on text it cannot read instead of falling back to 0.0, and it reads
        ' the text with the current culture rather than the invariant one.
        _value = Double.Parse(val)
    End Sub

    Sub SetEmpty1() Implements Interop.QBFC16.IQBAmountType.SetEmpty
        SetEmpty()
    End Sub

    Public Sub SetValue(val As Double) Implements Interop.QBFC16.IQBAmountType.SetValue
        _value = val
    End Sub

    Sub Unset1() Implements Interop.QBFC16.IQBAmountType.Unset
        Unset()
    End Sub
End Class
End Namespace
