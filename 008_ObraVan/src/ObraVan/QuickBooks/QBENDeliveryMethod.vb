' Holds an ENDeliveryMethod choice as its underlying integer behind the QBFC16
' IQBENDeliveryMethodType interface, read from numeric text. Zero is the empty state, and a failed
' parse, SetEmpty and Unset all set it. GetValue converts the integer to the enum with no range
' check, so a number outside the enum's members comes back unchanged as an enum value.
Namespace ObraVan.QuickBooks
Public Class QBENDeliveryMethod
    Implements Interop.QBFC16.IQBENDeliveryMethodType
    Private _value As Integer = 0

    Public Sub New(pValue As String)
        ' The text must be a decimal integer such as 2, not an enum member name. A name fails
        ' TryParse and leaves 0, which reads as empty.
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

    Public Function GetAsString() As String Implements Interop.QBFC16.IQBENDeliveryMethodType.GetAsString
        Return _value.ToString
    End Function

    Public Function GetValue() As Interop.QBFC16.ENDeliveryMethod Implements Interop.QBFC16.IQBENDeliveryMethodType.GetValue
        Return _value
    End Function

    Function IsEmpty1() As Boolean Implements Interop.QBFC16.IQBENDeliveryMethodType.IsEmpty
        Return IsEmpty()
    End Function

    Function IsSet1() As Boolean Implements Interop.QBFC16.IQBENDeliveryMethodType.IsSet
        Return IsSet()
    End Function

    Sub SetAsString(val As String) Implements Interop.QBFC16.IQBENDeliveryMethodType.SetAsString
        ' This uses the same parse as the constructor. SetAsString with 2 followed by GetAsString
        ' returns 2, while unreadable text resets the value to empty.
        If Not Integer.TryParse(val, _value) Then
            _value = 0
        End If
    End Sub

    Sub SetEmpty1() Implements Interop.QBFC16.IQBENDeliveryMethodType.SetEmpty
        SetEmpty()
    End Sub

    Public Sub SetValue(val As Interop.QBFC16.ENDeliveryMethod) Implements Interop.QBFC16.IQBENDeliveryMethodType.SetValue
        _value = val
    End Sub

    Sub Unset1() Implements Interop.QBFC16.IQBENDeliveryMethodType.Unset
        Unset()
    End Sub
End Class
End Namespace
