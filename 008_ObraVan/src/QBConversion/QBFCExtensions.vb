Imports System.Runtime.CompilerServices

''' <summary>
''' Extension methods the QuickBooks files call on the QBFC value types. A value that is Nothing,
''' unset or set empty has no value.
''' </summary>
Public Module QBFCExtensions

    <Extension()>
    Public Function HasValue(pValue As Interop.QBFC16.IQBStringType) As Boolean
        Return pValue IsNot Nothing AndAlso pValue.IsSet AndAlso Not pValue.IsEmpty
    End Function

    <Extension()>
    Public Function HasValue(pValue As Interop.QBFC16.IQBBoolType) As Boolean
        Return pValue IsNot Nothing AndAlso pValue.IsSet AndAlso Not pValue.IsEmpty
    End Function

    ''' <summary>
    ''' The text, or "" when there is none.
    ''' </summary>
    <Extension()>
    Public Function ToStringEx(pValue As Interop.QBFC16.IQBStringType) As String
        If Not pValue.HasValue Then Return String.Empty
        Return pValue.GetValue
    End Function

    ''' <summary>
    ''' The text, or DBNull for a SQL parameter when there is none.
    ''' </summary>
    <Extension()>
    Public Function ToStringOrNull(pValue As Interop.QBFC16.IQBStringType) As Object
        If Not pValue.HasValue Then Return DBNull.Value
        Return pValue.GetValue
    End Function

    <Extension()>
    Public Function ToStringOrNull(pValue As Interop.QBFC16.IQBIDType) As Object
        If pValue Is Nothing OrElse Not pValue.IsSet OrElse pValue.IsEmpty Then Return DBNull.Value
        Return pValue.GetValue
    End Function

    ''' <summary>
    ''' The amount as currency, 0 when there is none.
    ''' </summary>
    <Extension()>
    Public Function ToCurrency(pValue As Interop.QBFC16.IQBAmountType) As Decimal
        If pValue Is Nothing OrElse Not pValue.IsSet OrElse pValue.IsEmpty Then Return 0D
        Return Math.Round(CDec(pValue.GetValue), 2)
    End Function

    <Extension()>
    Public Function ToBoolean(pValue As Interop.QBFC16.IQBBoolType) As Boolean
        Return pValue.HasValue AndAlso pValue.GetValue
    End Function

    ''' <summary>
    ''' The date, or DBNull for a SQL parameter when there is none.
    ''' </summary>
    <Extension()>
    Public Function ToDateOrNull(pValue As Interop.QBFC16.IQBDateType) As Object
        If pValue Is Nothing OrElse Not pValue.IsSet OrElse pValue.IsEmpty Then Return DBNull.Value
        Return pValue.GetValue
    End Function

End Module
