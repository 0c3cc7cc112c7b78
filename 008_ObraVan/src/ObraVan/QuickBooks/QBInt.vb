' Holds a 32-bit integer behind the QBFC16 IQBIntType interface, parsed once from text in the
' constructor. Zero serves as the empty state, so a 0 from the XML reads as unset, the same as
' missing or unreadable text. The numbered members forward to the IBasicPropertyType versions.
Namespace ObraVan.QuickBooks
Public Class QBInt
    Implements Interop.QBFC16.IQBIntType
    Private _value As Integer = 0

    Public Sub New(pValue As String)
        ' Integer.TryParse with no culture argument uses the current culture. It rejects decimals
        ' and values beyond the Integer range, so text such as 3.5 or 3000000000 falls back to 0.
        If Not Integer.TryParse(pValue, _value) Then
            _value = 0
        End If
    End Sub

    Public Function IsEmpty() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsEmpty
        Return (_value = 0)
    End Function

    Public Function IsSet() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsSet
        Return Not (IsEmpty())
    End Function

    Public Sub SetEmpty() Implements Interop.QBFC16.IBasicPropertyType.SetEmpty
        _value = 0
    End Sub

    Public Sub Unset() Implements Interop.QBFC16.IBasicPropertyType.Unset
        SetEmpty()
    End Sub

    Public Function GetMaxValue() As String Implements Interop.QBFC16.IQBIntType.GetMaxValue
        ' Returns the range of Integer as text: 2147483647 here and -2147483648 from GetMinValue,
        ' not a limit specific to any field.
        Return Integer.MaxValue.ToString
    End Function

    Public Function GetMinValue() As String Implements Interop.QBFC16.IQBIntType.GetMinValue
        Return Integer.MinValue.ToString
    End Function

    Public Function GetValue() As Integer Implements Interop.QBFC16.IQBIntType.GetValue
        Return _value
    End Function

    Function IsEmpty1() As Boolean Implements Interop.QBFC16.IQBIntType.IsEmpty
        Return IsEmpty()
    End Function

    Function IsSet1() As Boolean Implements Interop.QBFC16.IQBIntType.IsSet
        Return IsSet()
    End Function

    Sub SetEmpty1() Implements Interop.QBFC16.IQBIntType.SetEmpty
        SetEmpty()
    End Sub

    Public Sub SetValue(val As Integer) Implements Interop.QBFC16.IQBIntType.SetValue
        _value = val
    End Sub

    Sub Unset1() Implements Interop.QBFC16.IQBIntType.Unset
        Unset()
    End Sub
End Class
End Namespace
