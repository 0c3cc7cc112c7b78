' Holds a date and time behind the QBFC16 IQBDateTimeType interface, parsed once from text. It
' uses the same MinValue-as-empty rule as QBDate, so a failed parse, SetEmpty and Unset all leave
' DateTime.MinValue. The numbered members forward to the IBasicPropertyType versions.
Namespace ObraVan.QuickBooks
Public Class QBDateTime
    Implements Interop.QBFC16.IQBDateTimeType
    Private _value As DateTime = DateTime.MinValue

    Public Sub New(pValue As String)
        ' TryParse keeps any time of day in the text. When the text carries a time zone offset,
        ' TryParse converts the moment to local time, so GetValue returns local time without the
        ' offset. On failure the value is MinValue.
        If Not DateTime.TryParse(pValue, _value) Then
            _value = DateTime.MinValue
        End If
    End Sub

    Public Function IsEmpty() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsEmpty
        ' DateTime.Compare looks only at ticks, so MinValue of any DateTimeKind counts as empty.
        Return (DateTime.Compare(_value, DateTime.MinValue) = 0)
    End Function

    Public Function IsSet() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsSet
        Return Not IsEmpty()
    End Function

    Public Sub SetEmpty() Implements Interop.QBFC16.IBasicPropertyType.SetEmpty
        _value = DateTime.MinValue
    End Sub

    Public Sub Unset() Implements Interop.QBFC16.IBasicPropertyType.Unset
        SetEmpty()
    End Sub

    Public Sub GetTimeZone(ByRef hours As Short, ByRef minutes As Short) Implements Interop.QBFC16.IQBDateTimeType.GetTimeZone
        Throw New QBNotImplementedException
    End Sub

    Public Function GetValue() As Date Implements Interop.QBFC16.IQBDateTimeType.GetValue
        Return _value
    End Function

    Function IsEmpty1() As Boolean Implements Interop.QBFC16.IQBDateTimeType.IsEmpty
        Return IsEmpty()
    End Function

    Function IsSet1() As Boolean Implements Interop.QBFC16.IQBDateTimeType.IsSet
        Return IsSet()
    End Function

    Sub SetEmpty1() Implements Interop.QBFC16.IQBDateTimeType.SetEmpty
        SetEmpty()
    End Sub

    Public Sub SetTimeZone(hours As Short, minutes As Short) Implements Interop.QBFC16.IQBDateTimeType.SetTimeZone
        Throw New QBNotImplementedException
    End Sub

    Public Sub SetValue(val As Date, asDateOnly As Boolean) Implements Interop.QBFC16.IQBDateTimeType.SetValue
        _value = val
    End Sub

    Sub Unset1() Implements Interop.QBFC16.IQBDateTimeType.Unset
        Unset()
    End Sub
End Class
End Namespace
