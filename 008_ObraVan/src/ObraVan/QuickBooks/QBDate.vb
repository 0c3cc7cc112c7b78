' Holds a calendar date behind the QBFC16 IQBDateType interface, parsed once from text.
' DateTime.MinValue marks the empty state, so a failed parse and any call to SetEmpty or Unset all
' leave that value. The numbered members forward to the IBasicPropertyType versions.
Namespace ObraVan.QuickBooks
Public Class QBDate
    Implements Interop.QBFC16.IQBDateType
    Private _value As DateTime = DateTime.MinValue

    Public Sub New(pValue As String)
        ' DateTime.TryParse reads the text with the current culture, so the same string can give a
        ' different date, or fail, under different regional settings. On failure the value is
        ' MinValue and IsEmpty is True.
        If Not DateTime.TryParse(pValue, _value) Then
            _value = DateTime.MinValue
        End If
    End Sub

    Public Function IsEmpty() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsEmpty
        ' A date equal to DateTime.MinValue is reported as empty, whether it was parsed or passed
        ' to SetValue.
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

    Public Function GetValue() As Date Implements Interop.QBFC16.IQBDateType.GetValue
        Return _value
    End Function

    Function IsEmpty1() As Boolean Implements Interop.QBFC16.IQBDateType.IsEmpty
        Return IsEmpty()
    End Function

    Function IsSet1() As Boolean Implements Interop.QBFC16.IQBDateType.IsSet
        Return IsSet()
    End Function

    Sub SetEmpty1() Implements Interop.QBFC16.IQBDateType.SetEmpty
        SetEmpty()
    End Sub

    Public Sub SetValue(val As Date) Implements Interop.QBFC16.IQBDateType.SetValue
        _value = val
    End Sub

    Sub Unset1() Implements Interop.QBFC16.IQBDateType.Unset
        Unset()
    End Sub
End Class
End Namespace
