Imports System.Runtime.CompilerServices

''' <summary>
''' Extension methods the part's files call on strings, values, readers, rows and builders. Friend, so that
''' a part importing ObraVan keeps VB's own MsgBox.
''' </summary>
Friend Module SpecialExtensions

    <Extension()>
    Public Function MsgBox(pText As String, pButtons As MessageBoxButtons, pIcon As MessageBoxIcon) As DialogResult
        Return My.MyExtensions.MsgBox(pText, pButtons, pIcon)
    End Function

    ''' <summary>
    ''' "N/A" for a missing or blank value.
    ''' </summary>
    <Extension()>
    Public Function ToStringOrNA(pValue As String) As String
        If String.IsNullOrWhiteSpace(pValue) Then Return "N/A"
        Return pValue
    End Function

    <Extension()>
    Public Function ToStringOrEmpty(pValue As Object) As String
        If pValue Is Nothing OrElse IsDBNull(pValue) Then Return String.Empty
        Return pValue.ToString
    End Function

    <Extension()>
    Public Function ToStringEx(pValue As Object) As String
        Return ToStringOrEmpty(pValue)
    End Function

    <Extension()>
    Public Function ToGuidOrNothing(pValue As Object) As Guid
        Dim g As Guid
        If pValue Is Nothing OrElse IsDBNull(pValue) Then Return Nothing
        If TypeOf pValue Is Guid Then Return DirectCast(pValue, Guid)
        If Guid.TryParse(pValue.ToString, g) Then Return g
        Return Nothing
    End Function

    <Extension()>
    Public Function ToIntOrZero(pValue As String) As Integer
        Dim i As Integer
        If Integer.TryParse(pValue, i) Then Return i
        Return 0
    End Function

    <Extension()>
    Public Function ToDateOrNothing(pValue As String) As Date
        Dim d As Date
        If Date.TryParse(pValue, d) Then Return d
        Return Nothing
    End Function

    ''' <summary>
    ''' The HTML-decoded text, or DBNull for a missing one (a SQL parameter value).
    ''' </summary>
    <Extension()>
    Public Function ToHtmlDecodeStringOrDBNull(pValue As String) As Object
        If pValue Is Nothing Then Return DBNull.Value
        Return System.Web.HttpUtility.HtmlDecode(pValue)
    End Function

    ''' <summary>
    ''' Line feeds on their own become carriage return + line feed, as Access text boxes need.
    ''' </summary>
    <Extension()>
    Public Function ReplaceChr10(pValue As String) As String
        If pValue Is Nothing Then Return Nothing
        Return pValue.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
    End Function

    ''' <summary>
    ''' Keeps only the characters found in pKeep.
    ''' </summary>
    <Extension()>
    Public Function RemoveAllBut(pValue As String, pKeep As String) As String
        If pValue Is Nothing Then Return String.Empty
        Return New String(pValue.Where(Function(c) pKeep.IndexOf(c) >= 0).ToArray)
    End Function

    ''' <summary>
    ''' The value of one key of a URL query string ("?a=1&amp;b=2"), Nothing when absent.
    ''' </summary>
    <Extension()>
    Public Function QueryStringValue(pQuery As String, pKey As String) As String
        Return System.Web.HttpUtility.ParseQueryString(If(pQuery, String.Empty))(pKey)
    End Function

    ''' <summary>
    ''' A name that can go into the map page's script: quotes, backslashes and angle brackets are
    ''' dropped; with pStrict (a retry after the map refused it) only letters, digits and spaces stay.
    ''' </summary>
    <Extension()>
    Public Function BingMapSafeStr(pValue As String, pStrict As Boolean) As String
        If pValue Is Nothing Then Return String.Empty
        If pStrict Then Return New String(pValue.Where(Function(c) Char.IsLetterOrDigit(c) OrElse c = " "c).ToArray)
        Return New String(pValue.Where(Function(c) "'""\<>".IndexOf(c) < 0).ToArray)
    End Function

    <Extension()>
    Public Function AddressLineExA(pAddr1 As String, pAddr2 As String, pAddr3 As String) As String
        Return My.MyExtensions.AddressLineEx(pAddr1, pAddr2, pAddr3)
    End Function

    ''' <summary>
    ''' Appends ", " before the text unless the builder is still empty.
    ''' </summary>
    <Extension()>
    Public Sub AppendCommaSpace(sb As System.Text.StringBuilder, pText As String)
        If sb.Length > 0 Then sb.Append(", ")
        sb.Append(pText)
    End Sub

    ''' <summary>
    ''' True when the named column holds a non-blank value; pOrdinal is set to the column's ordinal.
    ''' </summary>
    <Extension()>
    Public Function HasValue(dr As IDataReader, pName As String, ByRef pOrdinal As Integer) As Boolean
        pOrdinal = dr.GetOrdinal(pName)
        Return Not dr.IsDBNull(pOrdinal) AndAlso Not String.IsNullOrWhiteSpace(dr(pOrdinal).ToString)
    End Function

    ''' <summary>
    ''' Access stores True as -1.
    ''' </summary>
    <Extension()>
    Public Function ToAccessBoolean(pValue As Boolean) As Short
        Return If(pValue, -1S, 0S)
    End Function

    <Extension()>
    Public Function RoundToNearest(pValue As Integer, pStep As Integer) As Integer
        Return CInt(Math.Round(pValue / pStep, MidpointRounding.AwayFromZero)) * pStep
    End Function

    <Extension()>
    Public Function RoundToNearest(pValue As Decimal, pStep As Decimal) As Decimal
        Return Math.Round(pValue / pStep, MidpointRounding.AwayFromZero) * pStep
    End Function

    ''' <summary>
    ''' The column as text, Nothing when it is null.
    ''' </summary>
    <Extension()>
    Public Function RowStr(row As DataRow, field As String) As String
        If row.IsNull(field) Then Return Nothing
        Return row(field).ToString()
    End Function
End Module
