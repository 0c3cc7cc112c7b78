' Holds a Boolean behind the QBFC16 IQBBoolType interface, parsed from text once in the
' constructor. False doubles as the empty state, so IsEmpty is True and IsSet is False whenever
' the value is False. The numbered members forward to the IBasicPropertyType ones.
Namespace ObraVan.QuickBooks
Public Class QBBool
    Implements Interop.QBFC16.IQBBoolType
    Private _value As Boolean = False

    Public Sub New(pValue As String)
        ' Boolean.TryParse accepts only True or False, in any letter case and with surrounding
        ' white space. Text such as 1 or yes fails, and the value stays False.
        If Not Boolean.TryParse(pValue, _value) Then
            _value = False
        End If
    End Sub

    Public Function IsEmpty() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsEmpty
        Return Not (_value)
    End Function

    Public Function IsSet() As Boolean Implements Interop.QBFC16.IBasicPropertyType.IsSet
        Return Not (IsEmpty())
    End Function

    Public Sub SetEmpty() Implements Interop.QBFC16.IBasicPropertyType.SetEmpty
        _value = False
    End Sub

    Public Sub Unset() Implements Interop.QBFC16.IBasicPropertyType.Unset
        SetEmpty()
    End Sub

    Public Function GetValue() As Boolean Implements Interop.QBFC16.IQBBoolType.GetValue
        Return _value
    End Function

    Function IsEmpty1() As Boolean Implements Interop.QBFC16.IQBBoolType.IsEmpty
        Return IsEmpty()
    End Function

    Function IsSet1() As Boolean Implements Interop.QBFC16.IQBBoolType.IsSet
        Return IsSet()
    End Function

    Sub SetEmpty1() Implements Interop.QBFC16.IQBBoolType.SetEmpty
        SetEmpty()
    End Sub

    Public Sub SetValue(val As Boolean) Implements Interop.QBFC16.IQBBoolType.SetValue
        _value = val
    End Sub

    Sub Unset1() Implements Interop.QBFC16.IQBBoolType.Unset
        Unset()
    End Sub
End Class
End Namespace
