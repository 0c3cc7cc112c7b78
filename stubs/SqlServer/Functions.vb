' Part of the SQL Server stand-in (see Program.vb): T-SQL built-in functions that SQLite lacks,
' registered with Mono.Data.Sqlite so that rewritten statements (and column defaults) can call them.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Supplies T-SQL built-ins to SQLite: Register finds every SqliteFunction subclass in this
''' assembly and registers it, and each subclass's Invoke converts its arguments through Values,
''' with the date functions passing their work to the shared Add_Part, Diff_Part and Date_Part
''' helpers.
''' </summary>
Public Module SqlFunctions

    Public Sub Register()
        For Each t As Type In GetType(SqlFunctions).Assembly.GetTypes()
            If t.IsSubclassOf(GetType(SqliteFunction)) Then SqliteFunction.RegisterFunction(t)
        Next
    End Sub

    Friend Function IsNull(v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Friend Function Add_Part(part As String, n As Double, d As DateTime) As DateTime
        ' Unlike SQL Server, which rejects an unknown datepart, any unmatched part here adds days.
        ' Fractional counts also differ: SQL Server truncates the number, but CInt rounds to even
        ' for years, quarters and months (2.5 gives 2, 3.5 gives 4), and the other units add the
        ' fraction itself.
        Select Case part.ToLowerInvariant().Trim("'"c)
            Case "year", "yy", "yyyy" : Return d.AddYears(CInt(n))
            Case "quarter", "qq", "q" : Return d.AddMonths(CInt(n) * 3)
            Case "month", "mm", "m" : Return d.AddMonths(CInt(n))
            Case "week", "wk", "ww" : Return d.AddDays(n * 7)
            Case "hour", "hh" : Return d.AddHours(n)
            Case "minute", "mi", "n" : Return d.AddMinutes(n)
            Case "second", "ss", "s" : Return d.AddSeconds(n)
            Case "millisecond", "ms" : Return d.AddMilliseconds(n)
            Case Else : Return d.AddDays(n)
        End Select
    End Function

    Friend Function Diff_Part(part As String, a As DateTime, b As DateTime) As Long
        ' An unknown datepart falls through to a count of days here, where SQL Server raises an
        ' error.
        Select Case part.ToLowerInvariant().Trim("'"c)
            Case "year", "yy", "yyyy" : Return b.Year - a.Year
            Case "quarter", "qq", "q" : Return (b.Year * 4 + (b.Month - 1) \ 3) - (a.Year * 4 + (a.Month - 1) \ 3)
            Case "month", "mm", "m" : Return (b.Year * 12 + b.Month) - (a.Year * 12 + a.Month)
            Case "week", "wk", "ww" : Return CLng(Math.Floor((b.Date.AddDays(-CInt(b.DayOfWeek)) - a.Date.AddDays(-CInt(a.DayOfWeek))).TotalDays / 7))
            Case "hour", "hh" : Return CLng(Math.Floor((Trunc(b, TimeSpan.TicksPerHour) - Trunc(a, TimeSpan.TicksPerHour)).TotalHours))
            Case "minute", "mi", "n" : Return CLng(Math.Floor((Trunc(b, TimeSpan.TicksPerMinute) - Trunc(a, TimeSpan.TicksPerMinute)).TotalMinutes))
            Case "second", "ss", "s" : Return CLng(Math.Floor((Trunc(b, TimeSpan.TicksPerSecond) - Trunc(a, TimeSpan.TicksPerSecond)).TotalSeconds))
            Case "millisecond", "ms" : Return CLng((b - a).TotalMilliseconds)
            Case Else : Return CLng((b.Date - a.Date).TotalDays)
        End Select
    End Function

    Private Function Trunc(d As DateTime, unit As Long) As DateTime
        Return New DateTime(d.Ticks - d.Ticks Mod unit)
    End Function

    Friend Function Date_Part(part As String, d As DateTime) As Long
        ' An unknown datepart returns the day of the month here, where SQL Server raises an error.
        Select Case part.ToLowerInvariant().Trim("'"c)
            Case "year", "yy", "yyyy" : Return d.Year
            Case "quarter", "qq", "q" : Return (d.Month - 1) \ 3 + 1
            Case "month", "mm", "m" : Return d.Month
            Case "dayofyear", "dy", "y" : Return d.DayOfYear
            Case "week", "wk", "ww" : Return Globalization.CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, Globalization.CalendarWeekRule.FirstDay, DayOfWeek.Sunday)
            Case "weekday", "dw" : Return CInt(d.DayOfWeek) + 1
            Case "hour", "hh" : Return d.Hour
            Case "minute", "mi", "n" : Return d.Minute
            Case "second", "ss", "s" : Return d.Second
            Case "millisecond", "ms" : Return d.Millisecond
            Case Else : Return d.Day
        End Select
    End Function

    ''' <summary>CAST/CONVERT to a T-SQL type name, giving the stored form of that type.</summary>
    Friend Function Convert_To(typeName As String, v As Object, style As Object) As Object
        If IsNull(v) Then Return DBNull.Value
        Dim c As ColumnInfo = Values.Column_From_Declared("", typeName)
        Select Case c.SqlType
            Case "int", "bigint", "smallint", "tinyint"
                If TypeOf v Is Double Then Return CLng(Math.Truncate(CDbl(v)))
                Return Values.To_Long(v)
            Case "bit" : Return If(Values.To_Bool(v), 1L, 0L)
            Case "decimal" : Return CDbl(Math.Round(Values.To_Decimal(v), c.Scale))
            Case "float", "real" : Return Values.To_Double(v)
            Case "datetime" : Return Values.Date_Text(Values.To_Date(v))
            Case "date" : Return Values.Date_Text(Values.To_Date(v).Date)
            Case "uniqueidentifier" : Return Values.To_Guid(v).ToString("D").ToUpperInvariant()
            Case "varbinary" : Return Values.To_Bytes(v)
            Case Else
                Dim s As String
                If TypeOf v Is String AndAlso Not IsNull(style) AndAlso Values.Looks_Like_Date(CStr(v)) Then
                    s = Format_Date(Values.To_Date(v), CInt(Values.To_Long(style)))
                ElseIf TypeOf v Is Double Then
                    s = CDbl(v).ToString("0.##############", Values.Inv)
                Else
                    s = Values.To_Text(v)
                End If
                Dim p As Integer = typeName.IndexOf("("c)
                If p > 0 Then
                    Dim n As Integer
                    If Integer.TryParse(typeName.Substring(p + 1).TrimEnd(")"c, " "c), n) AndAlso s.Length > n Then s = s.Substring(0, n)
                End If
                Return s
        End Select
    End Function

    Private Function Format_Date(d As DateTime, style As Integer) As String
        Select Case style
            Case 1 : Return d.ToString("MM/dd/yy", Values.Inv)
            Case 101 : Return d.ToString("MM/dd/yyyy", Values.Inv)
            Case 3 : Return d.ToString("dd/MM/yy", Values.Inv)
            Case 103 : Return d.ToString("dd/MM/yyyy", Values.Inv)
            Case 112 : Return d.ToString("yyyyMMdd", Values.Inv)
            Case 108, 8 : Return d.ToString("HH:mm:ss", Values.Inv)
            Case 111 : Return d.ToString("yyyy/MM/dd", Values.Inv)
            Case 120, 20 : Return d.ToString("yyyy-MM-dd HH:mm:ss", Values.Inv)
            Case 121, 21, 23 : Return If(style = 23, d.ToString("yyyy-MM-dd", Values.Inv), Values.Date_Text(d))
            Case 126 : Return d.ToString("yyyy-MM-ddTHH:mm:ss.fff", Values.Inv)
            Case Else : Return d.ToString("MMM d yyyy h:mmtt", Values.Inv)
        End Select
    End Function

End Module

<SqliteFunction(Name:="NEWID", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class F_NewId
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Return Guid.NewGuid().ToString("D").ToUpperInvariant()
    End Function
End Class

<SqliteFunction(Name:="NEWSEQUENTIALID", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class F_NewSeqId
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        ' Returns a random GUID, so successive values are not ordered as SQL Server's
        ' NEWSEQUENTIALID values are.
        Return Guid.NewGuid().ToString("D").ToUpperInvariant()
    End Function
End Class

<SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class F_GetDate
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Return Values.Date_Text(DateTime.Now)
    End Function
End Class

<SqliteFunction(Name:="SYSDATETIME", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class F_SysDateTime
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Return Values.Date_Text(DateTime.Now)
    End Function
End Class

<SqliteFunction(Name:="GETUTCDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
Public Class F_GetUtcDate
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Return Values.Date_Text(DateTime.UtcNow)
    End Function
End Class

<SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class F_Len
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
        Return CLng(Values.To_Text(args(0)).TrimEnd(" "c).Length)
    End Function
End Class

<SqliteFunction(Name:="DATALENGTH", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class F_DataLength
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
        If TypeOf args(0) Is Byte() Then Return CLng(CType(args(0), Byte()).Length)
        ' Every non-binary value counts two bytes per character of its text. SQL Server instead
        ' gives one byte per character for varchar and a fixed size for numbers and dates, such as
        ' 4 for any int.
        Return CLng(Values.To_Text(args(0)).Length * 2)
    End Function
End Class

<SqliteFunction(Name:="CHARINDEX", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class F_CharIndex
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) OrElse SqlFunctions.IsNull(args(1)) Then Return DBNull.Value
        Dim start As Integer = If(args.Length > 2 AndAlso Not SqlFunctions.IsNull(args(2)), Math.Max(1, CInt(Values.To_Long(args(2)))), 1)
        Dim s As String = Values.To_Text(args(1))
        If start > s.Length + 1 Then Return 0L
        Return CLng(s.IndexOf(Values.To_Text(args(0)), start - 1, StringComparison.OrdinalIgnoreCase) + 1)
    End Function
End Class

<SqliteFunction(Name:="TSQL_LEFT", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class F_Left
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) OrElse SqlFunctions.IsNull(args(1)) Then Return DBNull.Value
        Dim s As String = Values.To_Text(args(0))
        Return s.Substring(0, Math.Max(0, Math.Min(s.Length, CInt(Values.To_Long(args(1))))))
    End Function
End Class

<SqliteFunction(Name:="TSQL_RIGHT", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class F_Right
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) OrElse SqlFunctions.IsNull(args(1)) Then Return DBNull.Value
        Dim s As String = Values.To_Text(args(0))
        Dim n As Integer = Math.Max(0, Math.Min(s.Length, CInt(Values.To_Long(args(1)))))
        Return s.Substring(s.Length - n)
    End Function
End Class

<SqliteFunction(Name:="REPLICATE", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class F_Replicate
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) OrElse SqlFunctions.IsNull(args(1)) Then Return DBNull.Value
        Return String.Concat(Enumerable.Repeat(Values.To_Text(args(0)), Math.Max(0, CInt(Values.To_Long(args(1))))))
    End Function
End Class

<SqliteFunction(Name:="SPACE", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class F_Space
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
        Return New String(" "c, Math.Max(0, CInt(Values.To_Long(args(0)))))
    End Function
End Class

''' <summary>a LIKE b (SQLite calls like(b, a)) with T-SQL's patterns: % and _, and [ ] sets ([abc], [a-f], [^...],
''' [[] for a literal [), without regard to case as the default collation.</summary>
<SqliteFunction(Name:="LIKE", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class F_Like
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) OrElse SqlFunctions.IsNull(args(1)) Then Return DBNull.Value
        Dim p As String = Values.To_Text(args(0)), re As New StringBuilder("^")
        Dim i As Integer = 0
        While i < p.Length
            Dim close As Integer = If(p(i) = "["c, p.IndexOf("]"c, i + 1), -1)
            If close > i + 1 Then
                Dim body As String = p.Substring(i + 1, close - i - 1)
                Dim negate As Boolean = body.StartsWith("^") AndAlso body.Length > 1
                re.Append(If(negate, "[^", "["))
                For Each c As Char In If(negate, body.Substring(1), body)
                    re.Append(Regex.Escape(c))
                Next
                re.Append("]")
                i = close
            Else
                re.Append(If(p(i) = "%"c, ".*", If(p(i) = "_"c, ".", Regex.Escape(p(i)))))
            End If
            i += 1
        End While
        Return If(Regex.IsMatch(Values.To_Text(args(1)), re.Append("$").ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline), 1L, 0L)
    End Function
End Class

<SqliteFunction(Name:="ISNUMERIC", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class F_IsNumeric
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) Then Return 0L
        Dim d As Double
        ' Only Float-style text counts as numeric, so forms that SQL Server's ISNUMERIC accepts,
        ' such as a currency sign or thousands separators ('$' or '1,000'), give 0 here.
        Return If(Double.TryParse(Values.To_Text(args(0)), Globalization.NumberStyles.Float, Values.Inv, d), 1L, 0L)
    End Function
End Class

''' <summary>datetime + / - datetime (or a number of days): both counted from 1900-01-01, as SQL Server does.</summary>
<SqliteFunction(Name:="TSQL_DATEMATH", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class F_DateMath
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(1)) OrElse SqlFunctions.IsNull(args(2)) Then Return DBNull.Value
        Dim origin As New DateTime(1900, 1, 1)
        Dim ticks = Function(v As Object) If(TypeOf v Is String AndAlso Values.Looks_Like_Date(CStr(v)), (Values.To_Date(v) - origin).Ticks, TimeSpan.FromDays(Values.To_Double(v)).Ticks)
        Return Values.Date_Text(origin.AddTicks(If(CStr(args(0)) = "+", ticks(args(1)) + ticks(args(2)), ticks(args(1)) - ticks(args(2)))))
    End Function
End Class

<SqliteFunction(Name:="DATEADD", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class F_DateAdd
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(1)) OrElse SqlFunctions.IsNull(args(2)) Then Return DBNull.Value
        Return Values.Date_Text(SqlFunctions.Add_Part(CStr(args(0)), Values.To_Double(args(1)), Values.To_Date(args(2))))
    End Function
End Class

<SqliteFunction(Name:="DATEDIFF", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class F_DateDiff
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(1)) OrElse SqlFunctions.IsNull(args(2)) Then Return DBNull.Value
        Return SqlFunctions.Diff_Part(CStr(args(0)), Values.To_Date(args(1)), Values.To_Date(args(2)))
    End Function
End Class

<SqliteFunction(Name:="DATEPART", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class F_DatePart
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(1)) Then Return DBNull.Value
        Return SqlFunctions.Date_Part(CStr(args(0)), Values.To_Date(args(1)))
    End Function
End Class

<SqliteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class F_Year
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
        Return CLng(Values.To_Date(args(0)).Year)
    End Function
End Class

<SqliteFunction(Name:="MONTH", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class F_Month
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
        Return CLng(Values.To_Date(args(0)).Month)
    End Function
End Class

<SqliteFunction(Name:="DAY", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class F_Day
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
        Return CLng(Values.To_Date(args(0)).Day)
    End Function
End Class

<SqliteFunction(Name:="TSQL_CONVERT", Arguments:=3, FuncType:=FunctionType.Scalar)>
Public Class F_Convert
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        Return SqlFunctions.Convert_To(CStr(args(0)), args(1), args(2))
    End Function
End Class

<SqliteFunction(Name:="TSQL_OBJNAME", Arguments:=1, FuncType:=FunctionType.Scalar)>
Public Class F_ObjName
    Inherits SqliteFunction
    Public Overrides Function Invoke(args As Object()) As Object
        If SqlFunctions.IsNull(args(0)) Then Return DBNull.Value
        Dim s As String = Values.To_Text(args(0)).Replace("[", "").Replace("]", "").Replace("""", "")
        Dim p As Integer = s.LastIndexOf("."c)
        If p >= 0 Then s = s.Substring(p + 1)
        Return s.Trim().ToLowerInvariant()
    End Function
End Class
