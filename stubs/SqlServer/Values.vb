' Part of the SQL Server stand-in (see Program.vb): conversions between .NET values, the forms kept
' in SQLite (GUIDs as upper-case text, dates as 'yyyy-MM-dd HH:mm:ss.fff' text, bits as 0/1) and
' the SQL Server types sent back.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Column_From_Declared gives a column a first SQL Server type from its declared SQLite text, and
''' Fit_Column then keeps that type only when every non-null value of the column fits it, otherwise
''' picking the narrowest type that holds them all; To_Storage feeds both To_Log and the stored
''' form.
''' </summary>
Public Module Values

    Public ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"

    ''' <summary>A date as kept in SQLite: 'yyyy-MM-dd HH:mm:ss', with '.fff' only when there are milliseconds.</summary>
    Public Function Date_Text(d As DateTime) As String
        ' Milliseconds are kept exactly and anything finer is dropped, unlike SQL Server datetime,
        ' which rounds to steps of .000, .003 or .007 seconds, and datetime2, which keeps
        ' fractions below a millisecond.
        Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", DateFormat), Inv)
    End Function
    Private ReadOnly DateLike As New Regex("^\d{4}-\d\d-\d\d( \d\d:\d\d(:\d\d(\.\d{1,7})?)?)?$")
    Private ReadOnly GuidLike As New Regex("^[0-9A-Fa-f]{8}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{12}$")

    ''' <summary>A .NET value as it is kept in SQLite.</summary>
    Public Function To_Storage(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        If TypeOf v Is Guid Then Return CType(v, Guid).ToString("D").ToUpperInvariant()
        If TypeOf v Is DateTime Then Return Date_Text(CType(v, DateTime))
        ' Only the clock time is kept and the offset is dropped, unlike a SQL Server
        ' datetimeoffset value, which stores its offset too.
        If TypeOf v Is DateTimeOffset Then Return Date_Text(CType(v, DateTimeOffset).DateTime)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Decimal Then
            Dim d As Decimal = CDec(v)
            If d = Decimal.Truncate(d) AndAlso Math.Abs(d) < 9.0E+18D Then Return CLng(d)
            Return CDbl(d)
        End If
        If TypeOf v Is Single Then Return CDbl(CSng(v))
        If TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is SByte OrElse
           TypeOf v Is UShort OrElse TypeOf v Is UInteger Then Return Convert.ToInt64(v)
        If TypeOf v Is Char Then Return v.ToString()
        Return v
    End Function

    ''' <summary>SQL text for a value, for the log.</summary>
    Public Function To_Log(v As Object) As String
        Dim s As Object = To_Storage(v)
        If TypeOf s Is DBNull Then Return "NULL"
        If TypeOf s Is String Then
            Dim t As String = CStr(s)
            If t.Length > 200 Then t = t.Substring(0, 200) & "..."
            Return "'" & t.Replace("'", "''") & "'"
        End If
        If TypeOf s Is Byte() Then Return "0x(" & CType(s, Byte()).Length & " bytes)"
        If TypeOf s Is Double Then Return CDbl(s).ToString("R", Inv)
        Return Convert.ToString(s, Inv)
    End Function

    Public Function To_Long(v As Object) As Long
        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
        If TypeOf v Is String Then
            Dim s As String = CStr(v).Trim()
            If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return 1
            If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return 0
            Return CLng(Decimal.Parse(s, NumberStyles.Float, Inv))
        End If
        ' Math.Round on a Decimal rounds halves to even, so 2.7 gives 3 and 2.5 gives 2, unlike
        ' SQL Server, which truncates when casting decimal or float to int, so 2.7 gives 2.
        If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return CLng(Math.Round(Convert.ToDecimal(v)))
        Return Convert.ToInt64(v, Inv)
    End Function

    Public Function To_Bool(v As Object) As Boolean
        If TypeOf v Is Boolean Then Return CBool(v)
        If TypeOf v Is String Then
            Dim s As String = CStr(v).Trim()
            If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
            If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
            Return Double.Parse(s, Inv) <> 0
        End If
        Return Convert.ToDouble(v, Inv) <> 0
    End Function

    Public Function To_Decimal(v As Object) As Decimal
        If TypeOf v Is String Then Return Decimal.Parse(CStr(v).Trim(), NumberStyles.Float, Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
        If TypeOf v Is Double Then Return CDec(Math.Round(CDbl(v), 10))
        Return Convert.ToDecimal(v, Inv)
    End Function

    Public Function To_Double(v As Object) As Double
        If TypeOf v Is String Then Return Double.Parse(CStr(v).Trim(), NumberStyles.Float, Inv)
        If TypeOf v Is Boolean Then Return If(CBool(v), 1.0, 0.0)
        Return Convert.ToDouble(v, Inv)
    End Function

    Public Function To_Date(v As Object) As DateTime
        If TypeOf v Is DateTime Then Return CType(v, DateTime)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime
        If TypeOf v Is String Then
            Dim s As String = CStr(v).Trim()
            Dim d As DateTime
            If DateTime.TryParse(s, Inv, DateTimeStyles.None, d) Then Return d
            Return DateTime.Parse(s, CultureInfo.CurrentCulture)
        End If
        ' numbers count days from 1900-01-01, as SQL Server converts them
        Return New DateTime(1900, 1, 1).AddDays(To_Double(v))
    End Function

    Public Function To_Guid(v As Object) As Guid
        If TypeOf v Is Guid Then Return CType(v, Guid)
        If TypeOf v Is Byte() Then Return New Guid(CType(v, Byte()))
        Return Guid.Parse(CStr(v).Trim())
    End Function

    Public Function To_Bytes(v As Object) As Byte()
        If TypeOf v Is Byte() Then Return CType(v, Byte())
        If TypeOf v Is Guid Then Return CType(v, Guid).ToByteArray()
        If TypeOf v Is String Then Return Encoding.Unicode.GetBytes(CStr(v))
        Return Encoding.UTF8.GetBytes(To_Text(v))
    End Function

    Public Function To_Text(v As Object) As String
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is DateTime Then Return Date_Text(CType(v, DateTime))
        If TypeOf v Is Guid Then Return CType(v, Guid).ToString("D").ToUpperInvariant()
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", Inv)
        If TypeOf v Is Byte() Then Return BitConverter.ToString(CType(v, Byte())).Replace("-", "")
        Return Convert.ToString(v, Inv)
    End Function

    Public Function Looks_Like_Date(s As String) As Boolean
        Return DateLike.IsMatch(s)
    End Function

    Public Function Looks_Like_Guid(s As String) As Boolean
        Return GuidLike.IsMatch(s)
    End Function

    ''' <summary>SQL Server type of a declared SQLite column type (the T-SQL type kept as written).</summary>
    Public Function Column_From_Declared(name As String, decl As String) As ColumnInfo
        Dim c As New ColumnInfo(name, "")
        If String.IsNullOrEmpty(decl) Then Return c
        Dim d As String = decl.Replace(" ", "").ToLowerInvariant()
        Dim args As String = ""
        Dim p As Integer = d.IndexOf("("c)
        If p >= 0 Then
            args = d.Substring(p + 1).TrimEnd(")"c, " "c)
            d = d.Substring(0, p).Trim()
        End If
        Select Case d
            Case "int", "integer" : c.SqlType = "int"
            Case "bigint" : c.SqlType = "bigint"
            Case "smallint" : c.SqlType = "smallint"
            Case "tinyint" : c.SqlType = "tinyint"
            Case "bit", "boolean" : c.SqlType = "bit"
            Case "decimal", "numeric"
                c.SqlType = "decimal"
                Dim a As String() = args.Split(","c)
                If args.Length > 0 Then c.Precision = CByte(Integer.Parse(a(0).Trim()))
                c.Scale = If(a.Length > 1, CByte(Integer.Parse(a(1).Trim())), CByte(0))
                If args.Length = 0 Then c.Precision = 18
            Case "money" : c.SqlType = "decimal" : c.Precision = 19 : c.Scale = 4
            Case "smallmoney" : c.SqlType = "decimal" : c.Precision = 10 : c.Scale = 4
            Case "float", "double" : c.SqlType = "float"
            Case "real" : c.SqlType = "real"
            ' Here smalldatetime, datetime2 and datetimeoffset all become datetime, and time below
            ' becomes nvarchar, while SQL Server keeps each as its own type with its own range and
            ' precision.
            Case "datetime", "smalldatetime", "datetime2", "datetimeoffset" : c.SqlType = "datetime"
            Case "date" : c.SqlType = "date"
            Case "uniqueidentifier" : c.SqlType = "uniqueidentifier"
            Case "binary", "varbinary", "image", "timestamp", "rowversion", "blob" : c.SqlType = "varbinary"
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "xml", "time", "clob"
                c.SqlType = "nvarchar"
            Case Else : c.SqlType = ""
        End Select
        Return c
    End Function

    ''' <summary>Chooses a type that fits every value of a column (for undeclared or mistyped columns).</summary>
    Public Sub Fit_Column(c As ColumnInfo, rows As List(Of Object()), i As Integer)
        Dim allInt As Boolean = True, allNum As Boolean = True, allDate As Boolean = True, allGuid As Boolean = True
        Dim anyBlob As Boolean = False, any As Boolean = False, allInt32 As Boolean = True
        For Each r As Object() In rows
            Dim v As Object = r(i)
            If v Is Nothing OrElse TypeOf v Is DBNull Then Continue For
            any = True
            If TypeOf v Is Byte() Then anyBlob = True
            If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is Boolean Then
                If TypeOf v Is Long AndAlso (CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue) Then allInt32 = False
            ElseIf TypeOf v Is Double OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single Then
                allInt = False
            Else
                allInt = False : allNum = False
            End If
            If Not (TypeOf v Is DateTime OrElse (TypeOf v Is String AndAlso Looks_Like_Date(CStr(v)) AndAlso CStr(v).Length >= 19)) Then allDate = False
            If Not (TypeOf v Is Guid OrElse (TypeOf v Is String AndAlso Looks_Like_Guid(CStr(v)))) Then allGuid = False
        Next
        Dim t As String = c.SqlType
        Select Case t
            Case "int", "bigint", "smallint", "tinyint", "bit"
                If Not allInt Then t = If(allNum, "float", "")
                If t = "int" AndAlso Not allInt32 Then t = "bigint"
            Case "decimal", "float", "real"
                If Not allNum Then t = ""
            Case "datetime", "date"
                If Not allDate Then t = ""
            Case "uniqueidentifier"
                If Not allGuid Then t = ""
        End Select
        If t = "" Then
            If Not any Then
                t = If(c.SqlType = "", "int", "nvarchar")
            ElseIf anyBlob Then
                t = "varbinary"
            ElseIf allInt Then
                t = If(allInt32, "int", "bigint")
            ElseIf allNum Then
                t = "float"
            ElseIf allGuid Then
                t = "uniqueidentifier"
            ElseIf allDate Then
                t = "datetime"
            Else
                t = "nvarchar"
            End If
        End If
        c.SqlType = t
    End Sub

End Module
