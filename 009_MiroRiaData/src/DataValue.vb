''' <summary>
''' Wraps one field value of any type in BaseValue and converts it on demand, so DataList and
''' DataObject read text, numbers, dates and guids from one place. The constructor unwraps nested
''' DataValue and DateTimeEx objects so BaseValue holds the plain value. Nothing and DBNull both
''' count as null: text comes back empty and numeric conversions, all routed through DecimalValue,
''' give 0. The IConvertible members let framework calls such as Convert.ToInt32 work on the wrapper
''' itself, again through DecimalValue.
''' </summary>
Public Class DataValue : Implements IConvertible

    Public BaseValue As Object

    Sub New(ByVal pValue As Object)

        BaseValue = pValue

        If pValue IsNot Nothing Then
            ' Type tests compare lower-cased short type names. DataValue layers are peeled first,
            ' then DateTimeEx layers.
            While BaseValue.GetType().Name.ToLower = "datavalue"
                BaseValue = DirectCast(BaseValue, DataValue).BaseValue
            End While
            While BaseValue.GetType().Name.ToLower = "datetimeex"
                BaseValue = DirectCast(BaseValue, DateTimeEx).Value
            End While
        End If

    End Sub

    Public Function IsDBNull() As Boolean
        If BaseValue Is Nothing Then Return True
        Return Convert.IsDBNull(BaseValue)
    End Function

    Public Overrides Function ToString() As String

        ' DateTime uses the pattern yyyy-MM-dd HH:mm:ss, 24-hour with fractions of a second
        ' dropped; other types use their own ToString.
        If IsDBNull() Then Return String.Empty

        If BaseValue.GetType().Name.ToLower.CompareTo("datetime") = 0 Then
            Return Convert.ToDateTime(BaseValue).ToString("yyyy-MM-dd HH:mm:ss")
        Else
            Return BaseValue.ToString
        End If

    End Function

    Public Function ToGuid() As Guid
        ' Accepts a boxed Guid or text the Guid constructor parses; Nothing throws on GetType, and
        ' DBNull gives empty text, which Guid rejects.
        If BaseValue.GetType.Name.ToLower = "guid" Then
            Return DirectCast(BaseValue, Guid)
        Else
            Return New Guid(BaseValue.ToString)
        End If
    End Function

    Public Function ToDecimal() As Decimal
        Return DecimalValue()
    End Function

    Public Function ToInt32() As Int32
        ' Convert.ToInt32 rounds halves to even, so 2.5 gives 2 and 3.5 gives 4; out-of-range
        ' values throw OverflowException.
        Return Convert.ToInt32(DecimalValue)
    End Function

    Public Function ToInt16() As Int16
        Return Convert.ToInt16(DecimalValue())
    End Function

    Public Function ToByte() As Byte
        Return Convert.ToByte(DecimalValue())
    End Function

    Public Function ToDate() As Date
        Return Convert.ToDateTime(BaseValue)
    End Function

    Public Function ToDateEx() As DateTimeEx
        Return New DateTimeEx(BaseValue)
    End Function

    Public Function ToBoolean() As Boolean
        ' Any nonzero value counts as true, 0.1 included.
        Return DecimalValue() <> 0
    End Function

    ''' <summary>
    ''' Shared numeric path for every conversion except dates, text and guids; Nothing and DBNull
    ''' give 0.
    ''' </summary>
    Private Function DecimalValue() As Decimal

        If BaseValue Is Nothing Then Return 0

        Dim oType As Type = BaseValue.GetType

        Select Case oType.Name.ToLower
            Case "decimal", "double"
                Return BaseValue
            Case "dbnull"
                Return 0
            Case "boolean"
                ' VB converts True to -1 before comparing with 0, so True yields 1 and False 0.
                Return IIf(BaseValue = 0, 0, 1)
            Case Else
                ' The "int" prefix catches Int16, Int32 and Int64; UInt and Byte values are parsed
                ' from their text, Byte 7 via "7", and text such as "abc" throws FormatException.
                If oType.Name.ToLower.Substring(0, 3) = "int" OrElse oType.IsEnum Then
                    Return BaseValue
                Else
                    Return Decimal.Parse(BaseValue.ToString)
                End If
        End Select

    End Function

    Public Function GetTypeCode() As System.TypeCode Implements System.IConvertible.GetTypeCode
        ' Reporting Object keeps framework code from treating the wrapper as a primitive.
        Return TypeCode.Object
    End Function
    Public Function ToBoolean(ByVal provider As System.IFormatProvider) As Boolean Implements System.IConvertible.ToBoolean
        Return DecimalValue()
    End Function
    Public Function ToByte(ByVal provider As System.IFormatProvider) As Byte Implements System.IConvertible.ToByte
        Return DecimalValue()
    End Function
    Public Function ToChar(ByVal provider As System.IFormatProvider) As Char Implements System.IConvertible.ToChar
        Return Convert.ToChar(DecimalValue())
    End Function
    Public Function ToDateTime(ByVal provider As System.IFormatProvider) As Date Implements System.IConvertible.ToDateTime
        Return Convert.ToDateTime(BaseValue)
    End Function
    Public Function ToDecimal(ByVal provider As System.IFormatProvider) As Decimal Implements System.IConvertible.ToDecimal
        Return DecimalValue()
    End Function
    Public Function ToDouble(ByVal provider As System.IFormatProvider) As Double Implements System.IConvertible.ToDouble
        Return DecimalValue()
    End Function
    Public Function ToDouble() As System.Object
        Return Convert.ToDouble(DecimalValue())
    End Function
    Public Function ToInt16(ByVal provider As System.IFormatProvider) As Short Implements System.IConvertible.ToInt16
        Return DecimalValue()
    End Function
    Public Function ToInt32(ByVal provider As System.IFormatProvider) As Integer Implements System.IConvertible.ToInt32
        ' The provider is ignored here and in the sibling members; the decimal is narrowed
        ' implicitly, rounding halves to even and overflowing past the target range.
        Return DecimalValue()
    End Function
    Public Function ToInt64(ByVal provider As System.IFormatProvider) As Long Implements System.IConvertible.ToInt64
        Return DecimalValue()
    End Function
    Public Function ToSByte(ByVal provider As System.IFormatProvider) As SByte Implements System.IConvertible.ToSByte
        Return DecimalValue()
    End Function
    Public Function ToSingle(ByVal provider As System.IFormatProvider) As Single Implements System.IConvertible.ToSingle
        Return DecimalValue()
    End Function
    Public Overloads Function ToString(ByVal provider As System.IFormatProvider) As String Implements System.IConvertible.ToString

        If IsDBNull() Then Return String.Empty

        If BaseValue.GetType().Name.ToLower.CompareTo("datetime") = 0 Then
            Return Convert.ToDateTime(BaseValue).ToString("yyyy-MM-dd HH:mm:ss")
        Else
            Return BaseValue.ToString
        End If

    End Function
    Public Function ToType(ByVal conversionType As System.Type, ByVal provider As System.IFormatProvider) As Object Implements System.IConvertible.ToType
        ' Converts the decimal form, so the target type receives the numeric value rather than
        ' BaseValue.
        Return Convert.ChangeType(DecimalValue(), conversionType, provider)
    End Function
    Public Function ToUInt16(ByVal provider As System.IFormatProvider) As UShort Implements System.IConvertible.ToUInt16
        Return DecimalValue()
    End Function
    Public Function ToUInt32(ByVal provider As System.IFormatProvider) As UInteger Implements System.IConvertible.ToUInt32
        Return DecimalValue()
    End Function
    Public Function ToUInt64(ByVal provider As System.IFormatProvider) As ULong Implements System.IConvertible.ToUInt64
        Return DecimalValue()
    End Function


    Public Function IsGuid() As Boolean
        ' True only for a boxed Guid; guid-shaped text returns False.
        If TypeOf BaseValue Is Guid Then Return True
        Return False
    End Function


End Class
