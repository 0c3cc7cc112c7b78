' Part of the SQL Server stand-in (see Program.vb): rewrites one T-SQL statement's tokens into
' SQLite's dialect: qualified names (dbo., db..), catalog views (sys.*, sysobjects,
' INFORMATION_SCHEMA.*) as temporary tables, TOP as LIMIT, + between strings as ||, @@ values,
' ISNULL, CAST/CONVERT, DATEADD-style date parts, OBJECT_ID and friends, table hints.

Public Class Rewriter

    Public ReadOnly Catalog As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly VarNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_S As SqlSession

    Private Shared ReadOnly Hints As New HashSet(Of String)(New String() {"NOLOCK", "READUNCOMMITTED", "UPDLOCK", "ROWLOCK", "HOLDLOCK", "READPAST",
        "TABLOCK", "TABLOCKX", "XLOCK", "PAGLOCK", "NOWAIT", "SERIALIZABLE", "READCOMMITTED", "REPEATABLEREAD", "INDEX", "FORCESEEK", "NOEXPAND"})
    Private Shared ReadOnly StringFuncs As New HashSet(Of String)(New String() {"LTRIM", "RTRIM", "TRIM", "UPPER", "LOWER", "SUBSTRING", "SUBSTR",
        "REPLACE", "TSQL_LEFT", "TSQL_RIGHT", "REPLICATE", "SPACE", "CHAR", "NCHAR", "STR", "QUOTENAME", "CONCAT", "FORMAT", "NEWID", "DB_NAME", "HOST_NAME"})
    Private Shared ReadOnly Keywords As New HashSet(Of String)(New String() {"SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "AS", "THEN", "ELSE", "WHEN",
        "END", "ON", "SET", "CASE", "IN", "LIKE", "IS", "BETWEEN", "ORDER", "GROUP", "BY", "HAVING", "VALUES", "UNION", "JOIN", "LIMIT", "INTO",
        "INNER", "LEFT", "RIGHT", "OUTER", "CROSS", "DISTINCT", "ALL", "EXISTS", "NULL", "ASC", "DESC", "RETURNING", "INSERT", "UPDATE", "DELETE", "TOP", "ESCAPE", "COLLATE"})

    Public Sub New(s As SqlSession)
        m_S = s
        SqlSession.Calling = s
    End Sub

    Public Function Rewrite(toks As List(Of Tok)) As String
        Return Lexer.Emit(Transform(toks))
    End Function

    Public Function Transform(toks As List(Of Tok)) As List(Of Tok)
        Dim t As List(Of Tok) = Normalize(toks, 0, toks.Count)
        Wrap_Top_Members(t)
        Do_Top(t)
        Do_Offset(t)
        Do_Concat(t)
        Return Date_Math(t)
    End Function

    ''' <summary>+ and - next to a call of a kept function that returns a datetime become TSQL_DATEMATH, as SQL Server
    ''' adds and subtracts datetimes (x - dbo.fnDateOnly(x) is x's time of day). Innermost parentheses first.</summary>
    Private Function Date_Math(t As List(Of Tok)) As List(Of Tok)
        Dim out As New List(Of Tok)
        Dim i As Integer = 0
        While i < t.Count
            If t(i).IsOp("(") Then
                Dim c As Integer = Close_Paren(t, i)
                out.Add(t(i))
                out.AddRange(Date_Math(t.GetRange(i + 1, c - i - 1)))
                out.Add(t(c))
                i = c + 1
            Else
                out.Add(t(i))
                i += 1
            End If
        End While
        Dim k As Integer = 1
        While k < out.Count - 1
            Dim a As Integer = If(out(k).IsOp("+") OrElse out(k).IsOp("-"), Operand_Start(out, k - 1), -1)
            Dim e As Integer = If(a >= 0, Operand_End(out, k + 1), -1)
            If e > k AndAlso (Date_Call(out, a) OrElse Date_Call(out, k + 1)) AndAlso Not (a > 0 AndAlso out(a - 1).Kind = TK.Op AndAlso "*/%".Contains(out(a - 1).Text)) AndAlso
               Not (e + 1 < out.Count AndAlso out(e + 1).Kind = TK.Op AndAlso "*/%".Contains(out(e + 1).Text)) Then
                Dim calc As New List(Of Tok) From {W("TSQL_DATEMATH"), O("("), New Tok(TK.Str, out(k).Text), O(",")}
                calc.AddRange(out.GetRange(a, k - a))
                calc.Add(O(","))
                calc.AddRange(out.GetRange(k + 1, e - k))
                calc.Add(O(")"))
                out.RemoveRange(a, e - a + 1)
                out.InsertRange(a, calc)
                k = a + calc.Count
            Else
                k += 1
            End If
        End While
        Return out
    End Function

    ''' <summary>First token of the operand that ends at e: a name, value, call, parenthesis or CASE; -1 for none.</summary>
    Private Shared Function Operand_Start(t As List(Of Tok), e As Integer) As Integer
        Dim depth As Integer = 0
        If t(e).IsOp(")") OrElse t(e).Kw("END") Then
            For p As Integer = e To 0 Step -1
                If t(p).IsOp(")") OrElse t(p).Kw("END") Then depth += 1
                If t(p).IsOp("(") OrElse t(p).Kw("CASE") Then depth -= 1
                If depth = 0 Then Return If(t(p).IsOp("(") AndAlso p > 0 AndAlso t(p - 1).Kind = TK.Word AndAlso Not Keywords.Contains(t(p - 1).Up), p - 1, p)
            Next
            Return -1
        End If
        If Not (t(e).IsName OrElse t(e).Kind = TK.Num OrElse t(e).Kind = TK.Str OrElse t(e).Kind = TK.Var) Then Return -1
        Return If(e >= 2 AndAlso t(e - 1).IsOp(".") AndAlso t(e - 2).IsName, e - 2, e)
    End Function

    ''' <summary>Last token of the operand that starts at s; -1 for none.</summary>
    Private Shared Function Operand_End(t As List(Of Tok), s As Integer) As Integer
        If t(s).IsOp("(") Then Return Close_Paren(t, s)
        If t(s).Kw("CASE") Then
            Dim depth As Integer = 0
            For p As Integer = s To t.Count - 1
                If t(p).Kw("CASE") Then depth += 1
                If t(p).Kw("END") Then depth -= 1
                If depth = 0 Then Return p
            Next
            Return -1
        End If
        If t(s).Kind = TK.Word AndAlso s + 1 < t.Count AndAlso t(s + 1).IsOp("(") Then Return Close_Paren(t, s + 1)
        If Not (t(s).IsName OrElse t(s).Kind = TK.Num OrElse t(s).Kind = TK.Str OrElse t(s).Kind = TK.Var) Then Return -1
        Return If(s + 2 < t.Count AndAlso t(s + 1).IsOp(".") AndAlso t(s + 2).IsName, s + 2, s)
    End Function

    ''' <summary>A call at a of TSQL_DATEMATH or of a kept function declared to return datetime.</summary>
    Private Function Date_Call(t As List(Of Tok), a As Integer) As Boolean
        If t(a).Kw("TSQL_DATEMATH") Then Return True
        If Not (t(a).Kw("TSQL_UDF") AndAlso a + 2 < t.Count AndAlso t(a + 2).Kind = TK.Str) Then Return False
        Dim r As Integer
        Dim def As List(Of Tok) = m_S.Function_Definition(t(a + 2).Text, r, New List(Of KeyValuePair(Of String, String)))
        Return r >= 0 AndAlso r + 1 < def.Count AndAlso Values.Column_From_Declared("", def(r + 1).Text).SqlType = "datetime"
    End Function

    ''' <summary>OFFSET n ROWS [FETCH NEXT m ROWS ONLY] becomes LIMIT m OFFSET n.</summary>
    Private Shared Sub Do_Offset(t As List(Of Tok))
        For k As Integer = 0 To t.Count - 3
            If Not (t(k).Kw("OFFSET") AndAlso t(k + 2).Kw("ROWS", "ROW")) Then Continue For
            Dim n As Tok = t(k + 1)
            Dim e As Integer = k + 3
            Dim lim As Tok = New Tok(TK.Num, "-1")
            If e + 4 < t.Count AndAlso t(e).Kw("FETCH") AndAlso t(e + 3).Kw("ROWS", "ROW") AndAlso t(e + 4).Kw("ONLY") Then
                lim = t(e + 2)
                e += 5
            End If
            t.RemoveRange(k, e - k)
            t.InsertRange(k, {W("LIMIT"), lim, W("OFFSET"), n})
            Exit For
        Next
    End Sub

    ''' <summary>Statement-level forms of INSERT/UPDATE/DELETE, then Transform.</summary>
    Public Function Rewrite_Dml(st As List(Of Tok)) As String
        Dim toks As New List(Of Tok)(st)
        Do_Apply(toks)
        Select Case toks(0).Up
            Case "INSERT"
                If toks.Count > 1 AndAlso toks(1).Kw("TOP") Then Remove_Top_Arg(toks, 1)
                If Not toks(1).Kw("INTO") Then toks.Insert(1, New Tok(TK.Word, "INTO"))
                ' without a column list the values go to the columns other than the IDENTITY one
                Dim n As Integer = 2
                Dim columns = m_S.Query_Rows("SELECT name, type, pk FROM pragma_table_info(@p0)", Lexer.Object_Name(toks, n))
                If n < toks.Count AndAlso toks(n).Kw("VALUES", "SELECT") AndAlso columns.Any(Function(c) Is_Identity(CStr(c(1)), c(2))) Then
                    Dim list As New List(Of Tok) From {New Tok(TK.Op, "(")}
                    For Each c In columns.Where(Function(x) Not Is_Identity(CStr(x(1)), x(2)))
                        If list.Count > 1 Then list.Add(New Tok(TK.Op, ","))
                        list.Add(New Tok(TK.Quoted, CStr(c(0))))
                    Next
                    list.Add(New Tok(TK.Op, ")"))
                    toks.InsertRange(n, list)
                End If
                Date_Literals(toks, n, columns)
                Dim o As Integer = SqlSession.Top_Level_Index(toks, "OUTPUT")
                If o > 0 Then
                    Dim e As Integer = o + 1
                    Dim depth As Integer = 0
                    While e < toks.Count AndAlso Not (depth = 0 AndAlso toks(e).Kw("VALUES", "SELECT", "DEFAULT"))
                        If toks(e).IsOp("(") Then depth += 1
                        If toks(e).IsOp(")") Then depth -= 1
                        e += 1
                    End While
                    Dim cols As New List(Of Tok)
                    For Each c As Tok In toks.GetRange(o + 1, e - o - 1)
                        cols.Add(c)
                    Next
                    ' INSERTED.x -> x
                    For k As Integer = cols.Count - 2 To 0 Step -1
                        If cols(k).Kw("INSERTED") AndAlso cols(k + 1).IsOp(".") Then cols.RemoveRange(k, 2)
                    Next
                    toks.RemoveRange(o, e - o)
                    If toks(toks.Count - 1).IsOp(";") Then toks.RemoveAt(toks.Count - 1)
                    toks.Add(New Tok(TK.Word, "RETURNING"))
                    toks.AddRange(cols)
                End If
            Case "DELETE"
                If toks.Count > 1 AndAlso toks(1).Kw("TOP") Then Remove_Top_Arg(toks, 1)
                If Not toks(1).Kw("FROM") Then toks.Insert(1, New Tok(TK.Word, "FROM"))
                ' DELETE FROM target FROM source ... -> DELETE FROM table WHERE rowid IN (SELECT target.rowid FROM source ...)
                Dim k As Integer = 2
                Dim target As String = Lexer.Object_Name(toks, k)
                If k < toks.Count AndAlso toks(k).Kw("FROM") AndAlso k + 2 < toks.Count AndAlso toks(k + 1).IsOp("(") AndAlso toks(k + 2).Kw("SELECT") Then
                    ' DELETE t FROM (SELECT TOP n * FROM table WHERE ...) t
                    Dim c As Integer = Close_Paren(toks, k + 1)
                    Dim inner As List(Of Tok) = toks.GetRange(k + 2, c - k - 2)
                    Dim fi As Integer = SqlSession.Top_Level_Index(inner, "FROM")
                    Dim x As Integer = fi + 1
                    Dim table As String = Lexer.Object_Name(inner, x)
                    Dim nt As New List(Of Tok) From {W("DELETE"), W("FROM"), New Tok(TK.Quoted, table), W("WHERE"), W("rowid"), W("IN"), O("("), W("SELECT")}
                    If inner(1).Kw("TOP") Then nt.AddRange(inner.GetRange(1, If(inner(2).IsOp("("), Close_Paren(inner, 2), 2)))
                    nt.Add(W("rowid"))
                    nt.AddRange(inner.GetRange(fi, inner.Count - fi))
                    nt.Add(O(")"))
                    toks = nt
                ElseIf k < toks.Count AndAlso toks(k).Kw("FROM") Then
                    Dim src As List(Of Tok) = toks.GetRange(k + 1, toks.Count - k - 1)
                    Dim table As String = Alias_Table(src, target)
                    Dim nt As New List(Of Tok) From {New Tok(TK.Word, "DELETE"), New Tok(TK.Word, "FROM"), New Tok(TK.Quoted, table),
                        New Tok(TK.Word, "WHERE"), New Tok(TK.Word, "rowid"), New Tok(TK.Word, "IN"), New Tok(TK.Op, "("), New Tok(TK.Word, "SELECT"),
                        New Tok(TK.Quoted, If(table = target, Table_Alias(src, target), target)), New Tok(TK.Op, "."), New Tok(TK.Word, "rowid"), New Tok(TK.Word, "FROM")}
                    nt.AddRange(src)
                    nt.Add(New Tok(TK.Op, ")"))
                    toks = nt
                End If
            Case "UPDATE"
                If toks.Count > 1 AndAlso toks(1).Kw("TOP") Then Remove_Top_Arg(toks, 1)
                ' SET a.col = ... -> SET col = ...
                Dim s As Integer = SqlSession.Top_Level_Index(toks, "SET")
                If s > 0 Then
                    Dim k As Integer = s + 1
                    Dim depth As Integer = 0
                    Dim itemStart As Boolean = True
                    While k < toks.Count
                        If toks(k).IsOp("(") Then depth += 1
                        If toks(k).IsOp(")") Then depth -= 1
                        If depth = 0 AndAlso toks(k).Kw("FROM", "WHERE", "OUTPUT") Then Exit While
                        If depth = 0 AndAlso itemStart AndAlso k + 3 < toks.Count AndAlso toks(k).IsName AndAlso toks(k + 1).IsOp(".") AndAlso toks(k + 3).IsOp("=") Then
                            toks.RemoveRange(k, 2)
                        End If
                        itemStart = depth = 0 AndAlso toks(k).IsOp(",")
                        k += 1
                    End While
                End If
                ' UPDATE t SET a = v FROM (SELECT TOP n col a FROM table WHERE ...) t
                '   -> UPDATE table SET col = v WHERE rowid IN (SELECT TOP n rowid FROM table WHERE ...)
                Dim uf As Integer = SqlSession.Top_Level_Index(toks, "FROM", Math.Max(s, 0))
                If s > 0 AndAlso uf > 0 AndAlso uf + 2 < toks.Count AndAlso toks(uf + 1).IsOp("(") AndAlso toks(uf + 2).Kw("SELECT") Then
                    Dim c As Integer = Close_Paren(toks, uf + 1)
                    Dim tail As List(Of Tok) = toks.GetRange(c + 1, toks.Count - c - 1).Where(Function(x) Not x.Kw("AS") AndAlso Not x.IsOp(";")).ToList()
                    If tail.Count = 1 AndAlso String.Equals(tail(0).Text, toks(1).Text, StringComparison.OrdinalIgnoreCase) Then
                        Dim inner As List(Of Tok) = toks.GetRange(uf + 2, c - uf - 2)
                        Dim fi As Integer = SqlSession.Top_Level_Index(inner, "FROM")
                        Dim x As Integer = fi + 1
                        Dim table As String = Lexer.Object_Name(inner, x)
                        Dim topEnd As Integer = If(inner(1).Kw("TOP"), If(inner(2).IsOp("("), Close_Paren(inner, 2) + 1, 3), 1)
                        Dim cols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        For Each it In Split_Args(inner, topEnd, fi)
                            If it.Count > 0 AndAlso it(0).IsName Then cols(it(it.Count - 1).Text) = it(0).Text
                        Next
                        Dim nt As New List(Of Tok) From {W("UPDATE"), New Tok(TK.Quoted, table)}
                        For q As Integer = s To uf - 1
                            Dim t As Tok = toks(q)
                            If t.IsName AndAlso q + 1 < uf AndAlso toks(q + 1).IsOp("=") AndAlso (toks(q - 1).Kw("SET") OrElse toks(q - 1).IsOp(",")) AndAlso cols.ContainsKey(t.Text) Then t = New Tok(TK.Quoted, cols(t.Text))
                            nt.Add(t)
                        Next
                        nt.AddRange({W("WHERE"), W("rowid"), W("IN"), O("(")})
                        nt.AddRange(inner.GetRange(0, topEnd))
                        nt.Add(W("rowid"))
                        nt.AddRange(inner.GetRange(fi, inner.Count - fi))
                        nt.Add(O(")"))
                        toks = nt
                        Return Rewrite(toks)
                    End If
                End If
                Update_From(toks)
        End Select
        Return Rewrite(toks)
    End Function

    ''' <summary>INSERT ... VALUES: a date written as text into a datetime column is kept in the column's form,
    ''' as SQL Server converts it to the column's type.</summary>
    Private Shared Sub Date_Literals(toks As List(Of Tok), n As Integer, columns As List(Of Object()))
        Dim v As Integer = SqlSession.Top_Level_Index(toks, "VALUES", n)
        If v < 0 Then Return
        Dim decl As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each r In columns
            decl(CStr(r(0))) = CStr(r(1))
        Next
        Dim cols As List(Of String) = If(toks(n).IsOp("("), Split_Args(toks, n + 1, Close_Paren(toks, n)).Select(Function(c) c(c.Count - 1).Text).ToList(), decl.Keys.ToList())
        Dim p As Integer = v + 1
        While p < toks.Count AndAlso toks(p).IsOp("(")
            Dim at As Integer = p + 1, k As Integer = 0
            For Each item In Split_Args(toks, p + 1, Close_Paren(toks, p))
                If k < cols.Count AndAlso decl.ContainsKey(cols(k)) AndAlso item.Count = 1 AndAlso item(0).Kind = TK.Str AndAlso Values.Looks_Like_Date(item(0).Text) AndAlso
                   Values.Column_From_Declared("", decl(cols(k))).SqlType = "datetime" Then toks(at) = New Tok(TK.Str, Values.Date_Text(Values.To_Date(item(0).Text)))
                at += item.Count + 1
                k += 1
            Next
            p = Close_Paren(toks, p) + 1
            If p < toks.Count AndAlso toks(p).IsOp(",") Then p += 1
        End While
    End Sub

    ''' <summary>OUTER/CROSS APPLY (SELECT TOP 1 a, b FROM ... ) x: each x.a becomes a scalar subquery; CROSS APPLY
    ''' (VALUES ...) x(a, b) a join.</summary>
    Private Shared Sub Do_Apply(toks As List(Of Tok))
        Do
            Dim a As Integer = -1
            For k As Integer = 0 To toks.Count - 3
                If toks(k).Kw("OUTER", "CROSS") AndAlso toks(k + 1).Kw("APPLY") AndAlso toks(k + 2).IsOp("(") Then
                    a = k
                    Exit For
                End If
            Next
            If a < 0 Then Exit Do
            Dim open As Integer = a + 2
            Dim close As Integer = Close_Paren(toks, open)
            Dim e As Integer = close + 1
            If e < toks.Count AndAlso toks(e).Kw("AS") Then e += 1
            Dim aliasName As String = toks(e).Text
            e += 1
            Dim inner As List(Of Tok) = toks.GetRange(open + 1, close - open - 1)
            Dim map As New Dictionary(Of String, List(Of Tok))(StringComparer.OrdinalIgnoreCase)
            Dim join As New List(Of Tok)
            If inner(0).Kw("VALUES") Then
                ' (VALUES (...), (...)) t(c1, ...): a join to the rows' numbers (SQLite has no lateral join), each t.cK
                ' the K-th value of its row
                Dim cols = Split_Args(toks, e + 1, Close_Paren(toks, e))
                e = Close_Paren(toks, e) + 1
                Dim rows = Split_Args(inner, 1, inner.Count).Select(Function(r) Split_Args(r, 1, r.Count - 1)).ToList()
                join.AddRange({W("CROSS"), W("JOIN"), O("(")})
                For r As Integer = 0 To rows.Count - 1
                    If r > 0 Then join.AddRange({W("UNION"), W("ALL")})
                    join.AddRange({W("SELECT"), New Tok(TK.Num, CStr(r + 1)), W("AS"), W("apply_row")})
                Next
                join.AddRange({O(")"), New Tok(TK.Quoted, aliasName)})
                For k As Integer = 0 To cols.Count - 1
                    Dim cs As New List(Of Tok) From {O("("), W("CASE"), New Tok(TK.Quoted, aliasName), O("."), W("apply_row")}
                    For r As Integer = 0 To rows.Count - 1
                        cs.AddRange({W("WHEN"), New Tok(TK.Num, CStr(r + 1)), W("THEN")})
                        cs.AddRange(rows(r)(k))
                    Next
                    cs.AddRange({W("END"), O(")")})
                    map(cols(k)(0).Text) = cs
                Next
            Else
                ' CROSS and OUTER APPLY are handled alike here. Each selected column becomes its
                ' own scalar subquery, so an outer row whose subquery finds nothing stays, with
                ' NULLs; SQL Server's CROSS APPLY drops that row. A subquery without TOP is cut to
                ' its first row by the TOP 1 below, while SQL Server's APPLY returns one row for
                ' each of its rows.
                Dim p As Integer = 1
                Dim top As New List(Of Tok) From {W("TOP"), New Tok(TK.Num, "1")}
                If inner(p).Kw("TOP") Then
                    Dim te As Integer = If(inner(p + 1).IsOp("("), Close_Paren(inner, p + 1) + 1, p + 2)
                    top = inner.GetRange(p, te - p)
                    p = te
                End If
                Dim fromIdx As Integer = SqlSession.Top_Level_Index(inner, "FROM", p)
                Dim rest As List(Of Tok) = inner.GetRange(fromIdx, inner.Count - fromIdx)
                For Each it In Split_Args(inner, p, fromIdx)
                    If it.Count = 0 Then Continue For
                    Dim name As String = it(it.Count - 1).Text
                    Dim expr As List(Of Tok) = it
                    If it.Count >= 3 AndAlso it(it.Count - 2).Kw("AS") Then expr = it.GetRange(0, it.Count - 2)
                    Dim sq As New List(Of Tok) From {O("("), W("SELECT")}
                    sq.AddRange(top)
                    sq.AddRange(expr)
                    sq.AddRange(rest)
                    sq.Add(O(")"))
                    map(name) = sq
                Next
            End If
            toks.RemoveRange(a, e - a)
            toks.InsertRange(a, join)
            For k As Integer = toks.Count - 3 To 0 Step -1
                If toks(k).IsName AndAlso String.Equals(toks(k).Text, aliasName, StringComparison.OrdinalIgnoreCase) AndAlso toks(k + 1).IsOp(".") AndAlso map.ContainsKey(toks(k + 2).Text) Then
                    Dim sq As New List(Of Tok)(map(toks(k + 2).Text))
                    ' in the select list (not among a call's arguments) the column keeps its name
                    If k > 0 AndAlso (toks(k - 1).Kw("SELECT") OrElse toks(k - 1).IsOp(",")) AndAlso (k + 3 >= toks.Count OrElse toks(k + 3).IsOp(",") OrElse toks(k + 3).Kw("FROM")) AndAlso
                       Not In_Call(toks, k) Then
                        sq.Add(W("AS"))
                        sq.Add(New Tok(TK.Quoted, toks(k + 2).Text))
                    End If
                    toks.RemoveRange(k, 3)
                    toks.InsertRange(k, sq)
                End If
            Next
        Loop
    End Sub

    ''' <summary>True when toks(k) stands within parentheses opened after the SELECT of its list: a call's argument.</summary>
    Private Shared Function In_Call(toks As List(Of Tok), k As Integer) As Boolean
        Dim depth As Integer = 0
        For j As Integer = k - 1 To 0 Step -1
            If toks(j).IsOp(")") Then depth += 1
            If toks(j).IsOp("(") Then
                If depth = 0 Then Return True
                depth -= 1
            End If
            If depth = 0 AndAlso toks(j).Kw("SELECT") Then Return False
        Next
        Return False
    End Function

    ''' <summary>UPDATE alias SET ... FROM table AS alias JOIN ...: SQLite names the target only once, after UPDATE.</summary>
    Private Shared Sub Update_From(toks As List(Of Tok))
        Dim s As Integer = SqlSession.Top_Level_Index(toks, "SET")
        Dim f As Integer = SqlSession.Top_Level_Index(toks, "FROM", Math.Max(s, 0))
        If s < 0 OrElse f < 0 Then Return
        ' FROM (a JOIN b ON ...) JOIN c ...: the first joins are the same without their parentheses
        While f + 2 < toks.Count AndAlso toks(f + 1).IsOp("(") AndAlso Not toks(f + 2).Kw("SELECT")
            toks.RemoveAt(Close_Paren(toks, f + 1))
            toks.RemoveAt(f + 1)
        End While
        Dim wIdx As Integer = SqlSession.Top_Level_Index(toks, "WHERE", f)
        Dim fromEnd As Integer = If(wIdx > 0, wIdx, toks.Count)
        If toks(fromEnd - 1).IsOp(";") Then fromEnd -= 1
        Dim k0 As Integer = 1
        Dim target As String = Lexer.Object_Name(toks, k0)
        ' split the FROM list into segments: [joiner] table [alias] [ON cond]
        Dim segs As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim depth As Integer = 0
        For j As Integer = f + 1 To fromEnd - 1
            Dim t As Tok = toks(j)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            Dim starts As Boolean = depth = 0 AndAlso (t.IsOp(",") OrElse (t.Kw("INNER", "LEFT", "RIGHT", "FULL", "CROSS", "JOIN") AndAlso Not (cur.Count > 0 AndAlso cur(cur.Count - 1).Kw("INNER", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS"))))
            If starts AndAlso cur.Count > 0 Then
                segs.Add(cur)
                cur = New List(Of Tok)
            End If
            cur.Add(t)
        Next
        If cur.Count > 0 Then segs.Add(cur)
        Dim hit As Integer = -1
        Dim realTable As String = Nothing
        Dim conds As New List(Of List(Of Tok))
        For i As Integer = 0 To segs.Count - 1
            Dim sg As List(Of Tok) = segs(i)
            Dim p As Integer = 0
            While p < sg.Count AndAlso (sg(p).IsOp(",") OrElse sg(p).Kw("INNER", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS", "JOIN"))
                p += 1
            End While
            If p >= sg.Count OrElse Not sg(p).IsName Then Continue For
            Dim q As Integer = p
            Dim tbl As String = Lexer.Object_Name(sg, q)
            If q < sg.Count AndAlso sg(q).Kw("AS") Then q += 1
            Dim al As String = If(q < sg.Count AndAlso sg(q).IsName AndAlso Not sg(q).Kw("ON"), sg(q).Text, tbl)
            If String.Equals(al, target, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(tbl, target, StringComparison.OrdinalIgnoreCase) Then
                ' the target, by its alias or by its table's name
                hit = i
                realTable = tbl
                target = al
                Dim onIdx As Integer = sg.FindIndex(Function(x) x.Kw("ON"))
                If onIdx > 0 Then conds.Add(sg.GetRange(onIdx + 1, sg.Count - onIdx - 1))
                Exit For
            End If
        Next
        If hit < 0 Then Return
        segs.RemoveAt(hit)
        If hit = 0 AndAlso segs.Count > 0 Then
            ' the next table becomes the first of the FROM list
            Dim sg As List(Of Tok) = segs(0)
            Dim onIdx As Integer = sg.FindIndex(Function(x) x.Kw("ON"))
            If onIdx > 0 Then
                conds.Add(sg.GetRange(onIdx + 1, sg.Count - onIdx - 1))
                sg = sg.GetRange(0, onIdx)
            End If
            While sg.Count > 0 AndAlso (sg(0).IsOp(",") OrElse sg(0).Kw("INNER", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS", "JOIN"))
                sg.RemoveAt(0)
            End While
            segs(0) = sg
        End If
        Update_From_Target_Joins(segs, conds, target)
        Dim nt As New List(Of Tok) From {W("UPDATE"), New Tok(TK.Quoted, realTable)}
        If Not String.Equals(realTable, target, StringComparison.OrdinalIgnoreCase) Then
            nt.Add(W("AS"))
            nt.Add(New Tok(TK.Quoted, target))
        End If
        nt.AddRange(toks.GetRange(s, f - s))
        If segs.Count > 0 Then
            nt.Add(W("FROM"))
            For Each sg In segs
                nt.AddRange(sg)
            Next
        End If
        Dim whereParts As New List(Of List(Of Tok))(conds)
        If wIdx > 0 Then whereParts.Add(toks.GetRange(wIdx + 1, toks.Count - wIdx - 1).Where(Function(x) Not x.IsOp(";")).ToList())
        If whereParts.Count > 0 Then
            nt.Add(W("WHERE"))
            For i As Integer = 0 To whereParts.Count - 1
                If i > 0 Then nt.Add(W("AND"))
                nt.Add(O("("))
                nt.AddRange(whereParts(i))
                nt.Add(O(")"))
            Next
        End If
        toks.Clear()
        toks.AddRange(nt)
    End Sub

    ''' <summary>UPDATE ... FROM: an inner join whose ON names the target (which SQLite's FROM can't see) becomes a
    ''' comma join, its ON a WHERE term.</summary>
    Private Shared Sub Update_From_Target_Joins(segs As List(Of List(Of Tok)), conds As List(Of List(Of Tok)), target As String)
        For i As Integer = 1 To segs.Count - 1
            Dim sg As List(Of Tok) = segs(i)
            Dim onIdx As Integer = sg.FindIndex(Function(x) x.Kw("ON"))
            If onIdx < 0 OrElse Not sg(0).Kw("INNER", "JOIN") OrElse Not sg.Skip(onIdx).Any(Function(x) x.IsName AndAlso String.Equals(x.Text, target, StringComparison.OrdinalIgnoreCase)) Then Continue For
            conds.Add(sg.GetRange(onIdx + 1, sg.Count - onIdx - 1))
            Dim p As Integer = 0
            While sg(p).Kw("INNER", "JOIN")
                p += 1
            End While
            segs(i) = New List(Of Tok) From {O(",")}
            segs(i).AddRange(sg.GetRange(p, onIdx - p))
        Next
    End Sub

    ''' <summary>A SELECT TOP n that is one member of a UNION / EXCEPT / INTERSECT becomes SELECT * FROM (SELECT TOP n ...),
    ''' so that its LIMIT stays with that member and does not limit the whole compound.</summary>
    Private Shared Sub Wrap_Top_Members(t As List(Of Tok))
        Dim s As Integer = 0
        While s < t.Count - 1
            Dim p As Integer = If(t(s + 1).Kw("DISTINCT", "ALL"), s + 2, s + 1)
            If Not t(s).Kw("SELECT") OrElse p >= t.Count OrElse Not t(p).Kw("TOP") Then
                s += 1
                Continue While
            End If
            Dim member As Boolean = s > 0 AndAlso t(s - 1).Kw("UNION", "ALL", "EXCEPT", "INTERSECT")
            Dim depth As Integer = 0, e As Integer = s + 1
            While e < t.Count
                If t(e).IsOp("(") Then depth += 1
                If t(e).IsOp(")") Then depth -= 1
                If depth < 0 OrElse depth = 0 AndAlso (t(e).IsOp(";") OrElse t(e).Kw("ORDER")) Then Exit While
                If depth = 0 AndAlso t(e).Kw("UNION", "EXCEPT", "INTERSECT") Then
                    member = True
                    Exit While
                End If
                e += 1
            End While
            If member Then
                t.Insert(e, O(")"))
                t.InsertRange(s, {W("SELECT"), O("*"), W("FROM"), O("(")})
                s += 4
            End If
            s += 1
        End While
    End Sub

    ''' <summary>dbo.f( where f is a kept user scalar function becomes TSQL_UDF('f', (see ScalarFunctions.vb).</summary>
    Private Function Scalar_Function_Call(out As List(Of Tok), name As Tok, toks As List(Of Tok), paren As Integer) As Boolean
        If m_S.Object_Type(name.Text) <> "FN" Then Return False
        out.AddRange({W("TSQL_UDF"), O("("), New Tok(TK.Str, name.Text)})
        If paren + 1 < toks.Count AndAlso Not toks(paren + 1).IsOp(")") Then out.Add(O(","))
        Return True
    End Function

    ''' <summary>
    ''' Drops TOP n or TOP (n) and any following PERCENT. An INSERT, UPDATE or DELETE here therefore
    ''' writes every row it matches, while SQL Server stops after n rows or n percent.
    ''' </summary>
    Private Shared Sub Remove_Top_Arg(toks As List(Of Tok), p As Integer)
        Dim e As Integer = p + 2
        If toks(p + 1).IsOp("(") Then e = Close_Paren(toks, p + 1) + 1
        If e < toks.Count AndAlso toks(e).Kw("PERCENT") Then e += 1
        toks.RemoveRange(p, e - p)
    End Sub

    ''' <summary>The alias a table has in a FROM list (the table's own name when it has none).</summary>
    Private Shared Function Table_Alias(src As List(Of Tok), table As String) As String
        For k As Integer = 0 To src.Count - 2
            If src(k).IsName AndAlso String.Equals(src(k).Text, table, StringComparison.OrdinalIgnoreCase) Then
                Dim p As Integer = If(src(k + 1).Kw("AS"), k + 2, k + 1)
                If p < src.Count AndAlso src(p).IsName AndAlso Not Keywords.Contains(src(p).Up) AndAlso Not src(p).Kw("WITH") Then Return src(p).Text
            End If
        Next
        Return table
    End Function

    ''' <summary>The table an alias stands for in a FROM list (the alias itself when it is a table).</summary>
    Private Shared Function Alias_Table(src As List(Of Tok), aliasName As String) As String
        For k As Integer = 1 To src.Count - 1
            If src(k).IsName AndAlso String.Equals(src(k).Text, aliasName, StringComparison.OrdinalIgnoreCase) AndAlso Not src(k).Kw("ON", "WHERE", "JOIN") Then
                Dim p As Integer = k - 1
                If src(p).Kw("AS") Then p -= 1
                If p >= 0 AndAlso src(p).IsName AndAlso Not Keywords.Contains(src(p).Up) Then Return src(p).Text
            End If
        Next
        Return aliasName
    End Function

    Public Shared Function Close_Paren(toks As List(Of Tok), open As Integer) As Integer
        Dim depth As Integer = 0
        For j As Integer = open To toks.Count - 1
            If toks(j).IsOp("(") Then depth += 1
            If toks(j).IsOp(")") Then
                depth -= 1
                If depth = 0 Then Return j
            End If
        Next
        Return toks.Count - 1
    End Function

    ''' <summary>Splits toks(start..endEx) at commas outside parentheses.</summary>
    Public Shared Function Split_Args(toks As List(Of Tok), start As Integer, endEx As Integer) As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim depth As Integer = 0
        For j As Integer = start To endEx - 1
            Dim t As Tok = toks(j)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t.IsOp(",") Then
                res.Add(cur)
                cur = New List(Of Tok)
            Else
                cur.Add(t)
            End If
        Next
        If cur.Count > 0 OrElse res.Count > 0 Then res.Add(cur)
        Return res
    End Function

    Private Shared Function W(s As String) As Tok
        Return New Tok(TK.Word, s)
    End Function
    Private Shared Function O(s As String) As Tok
        Return New Tok(TK.Op, s)
    End Function

    Private Shared Function Catalog_Word(name As String) As String
        Select Case name.ToUpperInvariant()
            Case "SYSOBJECTS" : Return "sys_sysobjects"
            Case "SYSCOLUMNS" : Return "sys_syscolumns"
            Case "SYSDATABASES" : Return "sys_sysdatabases"
            Case "SYSINDEXES" : Return "sys_indexes"
            Case "SYSCOMMENTS" : Return "sys_sql_modules"
        End Select
        Return Nothing
    End Function

    Private Function Normalize(toks As List(Of Tok), start As Integer, endEx As Integer) As List(Of Tok)
        Dim out As New List(Of Tok)
        Dim i As Integer = start
        While i < endEx
            Dim t As Tok = toks(i)
            Dim nxt As Tok = If(i + 1 < endEx, toks(i + 1), Nothing)

            ' qualified names
            If t.IsName AndAlso nxt IsNot Nothing AndAlso nxt.IsOp(".") AndAlso Not (out.Count > 0 AndAlso out(out.Count - 1).IsOp(".")) Then
                Dim parts As New List(Of Tok) From {t}
                Dim j As Integer = i + 1
                While j < endEx AndAlso toks(j).IsOp(".")
                    If j + 1 < endEx AndAlso toks(j + 1).IsOp(".") Then
                        parts.Add(Nothing)
                        j += 1
                        Continue While
                    End If
                    If j + 1 < endEx AndAlso (toks(j + 1).IsName OrElse toks(j + 1).IsOp("*")) Then
                        parts.Add(toks(j + 1))
                        j += 2
                    Else
                        Exit While
                    End If
                End While
                ' [db.]dbo.table[.column], db..table: the database and schema parts go
                Dim schemaAt As Integer = -1
                For x As Integer = 0 To parts.Count - 2
                    If parts(x) Is Nothing OrElse parts(x).Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) Then
                        schemaAt = x
                        Exit For
                    End If
                Next
                If schemaAt >= 0 Then
                    parts = parts.GetRange(schemaAt + 1, parts.Count - schemaAt - 1)
                ElseIf parts.Count >= 3 AndAlso Not (parts(0).Text.Equals("sys", StringComparison.OrdinalIgnoreCase) OrElse parts(parts.Count - 2).Text.Equals("sys", StringComparison.OrdinalIgnoreCase)) Then
                    parts = parts.GetRange(parts.Count - 2, 2)
                End If
                Dim last As Tok = parts(parts.Count - 1)
                Dim up0 As String = If(parts(0) Is Nothing, "", parts(0).Text.ToUpperInvariant())
                Dim prevPart As Tok = If(parts.Count >= 2, parts(parts.Count - 2), Nothing)
                Dim prevUp As String = If(prevPart Is Nothing, "", prevPart.Text.ToUpperInvariant())
                If parts.Count >= 2 AndAlso (up0 = "SYS" OrElse prevUp = "SYS") AndAlso last.IsName Then
                    Dim c As String = "sys_" & last.Text.ToLowerInvariant()
                    If c = "sys_all_objects" OrElse c = "sys_system_objects" Then c = "sys_objects"
                    If c = "sys_all_columns" Then c = "sys_columns"
                    Catalog.Add(c)
                    out.Add(W(c))
                ElseIf parts.Count >= 2 AndAlso (up0 = "INFORMATION_SCHEMA" OrElse prevUp = "INFORMATION_SCHEMA") AndAlso last.IsName Then
                    Dim c As String = "information_schema_" & last.Text.ToLowerInvariant()
                    Catalog.Add(c)
                    out.Add(W(c))
                ElseIf parts.Count = 1 AndAlso schemaAt >= 0 AndAlso j < endEx AndAlso toks(j).IsOp("(") AndAlso Scalar_Function_Call(out, last, toks, j) Then
                    j += 1
                ElseIf parts.Count = 1 Then
                    Dim c As String = If(last.IsName, Catalog_Word(last.Text), Nothing)
                    If c IsNot Nothing Then
                        Catalog.Add(c)
                        out.Add(W(c))
                    Else
                        out.Add(last)
                    End If
                Else
                    out.Add(parts(parts.Count - 2))
                    out.Add(O("."))
                    out.Add(last)
                End If
                i = j
                Continue While
            End If

            If t.Kind = TK.Var Then
                If t.Text.StartsWith("@@") Then
                    Select Case t.Up
                        ' @@IDENTITY and SCOPE_IDENTITY() both become SQLite's
                        ' last_insert_rowid(), which reverts to its earlier value once a trigger
                        ' ends. @@IDENTITY therefore ignores rows inserted by triggers here, while
                        ' SQL Server's @@IDENTITY reports them and only SCOPE_IDENTITY() skips
                        ' them.
                        Case "@@IDENTITY" : out.AddRange({W("last_insert_rowid"), O("("), O(")")})
                        Case "@@ROWCOUNT" : out.Add(New Tok(TK.Num, m_S.LastRowCount.ToString()))
                        Case "@@TRANCOUNT" : out.Add(New Tok(TK.Num, m_S.TranCount.ToString()))
                        Case "@@SPID" : out.Add(New Tok(TK.Num, m_S.Spid.ToString()))
                        ' Always 0 here, while SQL Server gives the error number of the statement
                        ' just run.
                        Case "@@ERROR" : out.Add(New Tok(TK.Num, "0"))
                        ' Always -1 here, as if a FETCH had failed, while SQL Server gives 0 after
                        ' a FETCH that returned a row.
                        Case "@@FETCH_STATUS" : out.Add(New Tok(TK.Num, "-1"))
                        ' Always 7 here, so SET DATEFIRST does not change it as it does in SQL
                        ' Server.
                        Case "@@DATEFIRST" : out.Add(New Tok(TK.Num, "7"))
                        Case "@@VERSION" : out.Add(New Tok(TK.Str, "Microsoft SQL Server 2019 (stand-in on SQLite)"))
                        ' The upper-case machine name only, while a SQL Server named instance
                        ' reports the machine name and instance name joined by a backslash.
                        Case "@@SERVERNAME" : out.Add(New Tok(TK.Str, Environment.MachineName.ToUpperInvariant()))
                        Case Else : out.Add(W("NULL"))
                    End Select
                Else
                    ' one spelling per variable (T-SQL names ignore case, SQLite's parameters do not)
                    Dim spelled As String = Nothing
                    VarNames.Add(t.Text)
                    VarNames.TryGetValue(t.Text, spelled)
                    out.Add(New Tok(TK.Var, spelled))
                End If
                i += 1
                Continue While
            End If

            If t.Kind = TK.Word AndAlso nxt IsNot Nothing AndAlso nxt.IsOp("(") Then
                Dim close As Integer = Close_Paren(toks, i + 1)
                If close >= endEx Then close = endEx - 1
                Dim args As List(Of List(Of Tok)) = Split_Args(toks, i + 2, close)
                Dim handled As Boolean = True
                Select Case t.Up
                    ' ISNULL becomes IFNULL, which returns the replacement as it is. SQL Server
                    ' converts the replacement to the first argument's type, so ISNULL on a
                    ' varchar(2) column holding NULL with 'abc' gives 'ab'.
                    Case "ISNULL" : out.Add(W("IFNULL")) : handled = False
                    Case "LEFT" : out.Add(W("TSQL_LEFT")) : handled = False
                    Case "RIGHT" : out.Add(W("TSQL_RIGHT")) : handled = False
                    Case "COUNT_BIG" : out.Add(W("count")) : handled = False
                    Case "CEILING" : out.Add(W("ceil")) : handled = False
                    Case "SCOPE_IDENTITY" : out.AddRange({W("last_insert_rowid"), O("("), O(")")})
                    Case "DATEADD", "DATEDIFF", "DATEPART", "DATENAME"
                        ' DATENAME and DATEPART become the same call, so they cannot differ here.
                        ' In SQL Server, DATENAME gives text such as a month's name, where
                        ' DATEPART gives its number.
                        out.Add(W(If(t.Up = "DATENAME", "DATEPART", t.Up)))
                        out.Add(O("("))
                        If args.Count > 0 AndAlso args(0).Count = 1 Then
                            out.Add(New Tok(TK.Str, args(0)(0).Text))
                            i += 3
                            Continue While
                        End If
                        i += 2
                        Continue While
                    ' CONVERT and TRY_CONVERT, like CAST and TRY_CAST below, become the same
                    ' TSQL_CONVERT call with nothing to tell them apart. In SQL Server, only the
                    ' TRY_ forms give NULL on a failed conversion; the others raise an error.
                    Case "CONVERT", "TRY_CONVERT"
                        If args.Count >= 2 Then
                            Convert_Call(out, args(0), args(1), If(args.Count > 2, args(2), Nothing))
                        Else
                            handled = False
                            out.Add(t)
                        End If
                    Case "CAST", "TRY_CAST"
                        Dim inner As List(Of Tok) = toks.GetRange(i + 2, close - i - 2)
                        Dim asIdx As Integer = -1
                        Dim depth As Integer = 0
                        For k As Integer = 0 To inner.Count - 1
                            If inner(k).IsOp("(") Then depth += 1
                            If inner(k).IsOp(")") Then depth -= 1
                            If depth = 0 AndAlso inner(k).Kw("AS") Then asIdx = k
                        Next
                        If asIdx > 0 Then
                            Convert_Call(out, inner.GetRange(asIdx + 1, inner.Count - asIdx - 1), inner.GetRange(0, asIdx), Nothing)
                        Else
                            handled = False
                            out.Add(t)
                        End If
                    Case "OBJECT_ID"
                        Catalog.Add("sys_objects")
                        out.AddRange({O("("), W("SELECT"), W("object_id"), W("FROM"), W("sys_objects"), W("WHERE"), W("object_id"), O("="), W("TSQL_OBJNAME"), O("(")})
                        out.AddRange(Transform(args(0)))
                        out.Add(O(")"))
                        If args.Count > 1 Then
                            out.AddRange({W("AND"), W("type"), O("="), W("rtrim"), O("(")})
                            out.AddRange(Transform(args(1)))
                            out.Add(O(")"))
                        End If
                        out.Add(O(")"))
                    Case "TYPE_ID"
                        Catalog.Add("sys_types")
                        out.AddRange({O("("), W("SELECT"), W("user_type_id"), W("FROM"), W("sys_types"), W("WHERE"), W("user_type_id"), O("="), W("TSQL_OBJNAME"), O("(")})
                        out.AddRange(Transform(args(0)))
                        out.AddRange({O(")"), O(")")})
                    Case "OBJECT_NAME"
                        Catalog.Add("sys_objects")
                        out.AddRange({O("("), W("SELECT"), W("name"), W("FROM"), W("sys_objects"), W("WHERE"), W("object_id"), O("="), O("(")})
                        out.AddRange(Transform(args(0)))
                        out.AddRange({O(")"), O(")")})
                    Case "OBJECTPROPERTY"
                        Catalog.Add("sys_objects")
                        Dim prop As String = If(args.Count > 1 AndAlso args(1).Count = 1, args(1)(0).Text.ToUpperInvariant(), "")
                        Dim types As String() = Nothing
                        Select Case prop
                            Case "ISUSERTABLE", "ISTABLE" : types = {"U"}
                            Case "ISPROCEDURE" : types = {"P"}
                            Case "ISVIEW" : types = {"V"}
                            Case "ISTRIGGER" : types = {"TR"}
                            Case "ISFOREIGNKEY" : types = {"F"}
                            Case "ISPRIMARYKEY" : types = {"PK"}
                            Case "ISDEFAULTCNST" : types = {"D"}
                            Case "ISCHECKCNST" : types = {"C"}
                            Case "ISUNIQUECNST" : types = {"UQ"}
                            Case "ISCONSTRAINT" : types = {"PK", "UQ", "F", "C", "D"}
                            Case "ISSCALARFUNCTION" : types = {"FN"}
                            Case "ISINLINEFUNCTION" : types = {"IF"}
                            Case "ISTABLEFUNCTION" : types = {"IF", "TF"}
                            Case Else : types = {}
                        End Select
                        out.AddRange({O("("), W("SELECT"), W("CASE"), W("WHEN"), W("type"), W("IN"), O("(")})
                        If types.Length = 0 Then out.Add(New Tok(TK.Str, "-"))
                        For k As Integer = 0 To types.Length - 1
                            If k > 0 Then out.Add(O(","))
                            out.Add(New Tok(TK.Str, types(k)))
                        Next
                        out.AddRange({O(")"), W("THEN"), New Tok(TK.Num, "1"), W("ELSE"), New Tok(TK.Num, "0"), W("END"), W("FROM"), W("sys_objects"), W("WHERE"), W("object_id"), O("="), O("(")})
                        out.AddRange(Transform(args(0)))
                        out.AddRange({O(")"), O(")")})
                    Case "COL_LENGTH"
                        Catalog.Add("sys_columns")
                        out.AddRange({O("("), W("SELECT"), W("max_length"), W("FROM"), W("sys_columns"), W("WHERE"), W("object_id"), O("="), W("TSQL_OBJNAME"), O("(")})
                        out.AddRange(Transform(args(0)))
                        out.AddRange({O(")"), W("AND"), W("name"), O("="), O("(")})
                        out.AddRange(Transform(args(1)))
                        out.AddRange({O(")"), W("COLLATE"), W("NOCASE"), O(")")})
                    ' TYPE_NAME gives back its argument unchanged here, while SQL Server maps a
                    ' type id to that type's name.
                    Case "TYPE_NAME"
                        out.Add(O("("))
                        out.AddRange(Transform(args(0)))
                        out.Add(O(")"))
                    ' Always 'dbo' here, whatever schema id is passed, while SQL Server names the
                    ' schema with that id.
                    Case "SCHEMA_NAME" : out.Add(New Tok(TK.Str, "dbo"))
                    ' Always 1. SCHEMA_ID agrees with SQL Server for dbo. IDENT_SEED and
                    ' IDENT_INCR ignore the table here, while SQL Server returns the seed and
                    ' increment declared for its IDENTITY column.
                    Case "SCHEMA_ID", "IDENT_SEED", "IDENT_INCR" : out.Add(New Tok(TK.Num, "1"))
                    ' Every user and login function gives 'sa' here, whatever login the client
                    ' connected with.
                    Case "USER_NAME", "SUSER_SNAME", "SUSER_NAME", "ORIGINAL_LOGIN" : out.Add(New Tok(TK.Str, "sa"))
                    ' The server machine's name, while SQL Server's HOST_NAME gives the
                    ' workstation name the client sent at login.
                    Case "HOST_NAME" : out.Add(New Tok(TK.Str, Environment.MachineName))
                    ' Always empty here, while SQL Server gives the application name the client
                    ' sent at login.
                    Case "APP_NAME" : out.Add(New Tok(TK.Str, ""))
                    Case "DB_NAME"
                        If args.Count = 0 Then
                            out.Add(New Tok(TK.Str, m_S.Database))
                        Else
                            Catalog.Add("sys_databases")
                            out.AddRange({O("("), W("SELECT"), W("name"), W("FROM"), W("sys_databases"), W("WHERE"), W("database_id"), O("="), O("(")})
                            out.AddRange(Transform(args(0)))
                            out.AddRange({O(")"), O(")")})
                        End If
                    Case "DB_ID"
                        Catalog.Add("sys_databases")
                        out.AddRange({O("("), W("SELECT"), W("database_id"), W("FROM"), W("sys_databases"), W("WHERE"), W("name"), O("="), O("(")})
                        If args.Count = 0 Then out.Add(New Tok(TK.Str, m_S.Database)) Else out.AddRange(Transform(args(0)))
                        out.AddRange({O(")"), W("COLLATE"), W("NOCASE"), O(")")})
                    Case "IDENT_CURRENT"
                        If m_S.Query_Rows("SELECT 1 FROM sqlite_master WHERE name = 'sqlite_sequence'").Count = 0 Then
                            out.Add(W("NULL"))
                        Else
                            out.AddRange({O("("), W("SELECT"), W("seq"), W("FROM"), W("sqlite_sequence"), W("WHERE"), W("name"), O("="), W("TSQL_OBJNAME"), O("(")})
                            out.AddRange(Transform(args(0)))
                            out.AddRange({O(")"), W("COLLATE"), W("NOCASE"), O(")")})
                        End If
                    Case Else
                        handled = False
                        out.Add(t)
                End Select
                If handled Then
                    i = close + 1
                Else
                    i += 1
                End If
                Continue While
            End If

            If t.Kind = TK.Word Then
                Select Case t.Up
                    Case "CURRENT_TIMESTAMP"
                        out.AddRange({W("GETDATE"), O("("), O(")")})
                        i += 1
                        Continue While
                    Case "SYSTEM_USER", "SESSION_USER", "CURRENT_USER"
                        ' Likewise 'sa' here, regardless of the connected login.
                        out.Add(New Tok(TK.Str, "sa"))
                        i += 1
                        Continue While
                    Case "COLLATE"
                        out.Add(W("COLLATE"))
                        ' A collation whose name contains _CS becomes BINARY; any other becomes
                        ' NOCASE, which folds only ASCII letters. The accent and width sensitivity
                        ' of SQL Server collations, and their case folding of other letters, are
                        ' therefore not kept.
                        out.Add(W(If(nxt IsNot Nothing AndAlso nxt.Text.ToUpperInvariant().Contains("_CS"), "BINARY", "NOCASE")))
                        i += 2
                        Continue While
                End Select
                Dim c As String = Catalog_Word(t.Text)
                If c IsNot Nothing Then
                    Catalog.Add(c)
                    out.Add(W(c))
                    i += 1
                    Continue While
                End If
            End If

            ' table hints: WITH (NOLOCK), (NOLOCK)
            If t.IsOp("(") AndAlso nxt IsNot Nothing AndAlso nxt.Kind = TK.Word AndAlso Hints.Contains(nxt.Up) AndAlso out.Count > 0 AndAlso
               (out(out.Count - 1).IsName) Then
                ' Table hints are dropped with their parentheses, so NOLOCK, UPDLOCK, INDEX and
                ' the rest have no effect here, unlike in SQL Server.
                If out(out.Count - 1).Kw("WITH") Then out.RemoveAt(out.Count - 1)
                i = Close_Paren(toks, i) + 1
                Continue While
            End If

            out.Add(t)
            i += 1
        End While
        Return out
    End Function

    Private Sub Convert_Call(out As List(Of Tok), typeToks As List(Of Tok), expr As List(Of Tok), style As List(Of Tok))
        Dim typeText As String = String.Join("", typeToks.Select(Function(x) x.Text)).ToLowerInvariant()
        out.AddRange({W("TSQL_CONVERT"), O("("), New Tok(TK.Str, typeText), O(",")})
        out.AddRange(Transform(expr))
        out.Add(O(","))
        If style Is Nothing OrElse style.Count = 0 Then out.Add(W("NULL")) Else out.AddRange(Transform(style))
        out.Add(O(")"))
    End Sub

    ''' <summary>SELECT [DISTINCT] TOP n ... becomes SELECT ... LIMIT n.</summary>
    Private Shared Sub Do_Top(t As List(Of Tok))
        Do
            Dim found As Boolean = False
            For s As Integer = 0 To t.Count - 2
                If Not t(s).Kw("SELECT") Then Continue For
                Dim p As Integer = s + 1
                If t(p).Kw("DISTINCT", "ALL") Then p += 1
                If p >= t.Count OrElse Not t(p).Kw("TOP") Then Continue For
                Dim arg As List(Of Tok)
                Dim e As Integer
                If t(p + 1).IsOp("(") Then
                    Dim c As Integer = Close_Paren(t, p + 1)
                    arg = t.GetRange(p + 1, c - p)
                    e = c + 1
                Else
                    arg = New List(Of Tok) From {t(p + 1)}
                    e = p + 2
                End If
                ' With PERCENT the limit is dropped altogether, so TOP 10 PERCENT returns every
                ' row here. SQL Server returns a tenth of the rows, rounded up; only TOP 100
                ' PERCENT agrees.
                Dim percent As Boolean = e < t.Count AndAlso t(e).Kw("PERCENT")
                If percent Then e += 1
                ' WITH TIES is dropped, so the LIMIT stops at exactly n rows. SQL Server also
                ' returns the rows that tie with the last one on the ORDER BY columns.
                If e + 1 < t.Count AndAlso t(e).Kw("WITH") AndAlso t(e + 1).Kw("TIES") Then e += 2
                t.RemoveRange(p, e - p)
                ' TOP n PERCENT (views write TOP 100 PERCENT) sets no limit here
                If percent Then
                    found = True
                    Exit For
                End If
                Dim depth As Integer = 0
                Dim ins As Integer = t.Count
                For j As Integer = p To t.Count - 1
                    If t(j).IsOp("(") Then depth += 1
                    If t(j).IsOp(")") Then
                        If depth = 0 Then
                            ins = j
                            Exit For
                        End If
                        depth -= 1
                    End If
                    If depth = 0 AndAlso t(j).IsOp(";") Then
                        ins = j
                        Exit For
                    End If
                Next
                Dim lim As New List(Of Tok) From {W("LIMIT")}
                lim.AddRange(arg)
                t.InsertRange(ins, lim)
                found = True
                Exit For
            Next
            If Not found Then Exit Do
        Loop
    End Sub

    ''' <summary>+ between strings becomes ||, for a whole chain of + once one operand is a string.</summary>
    Private Sub Do_Concat(t As List(Of Tok))
        Dim chains As New Stack(Of List(Of Integer))
        Dim flags As New Stack(Of Boolean)
        chains.Push(New List(Of Integer))
        flags.Push(False)
        Dim Finish = Sub()
                         Dim ch As List(Of Integer) = chains.Pop()
                         Dim f As Boolean = flags.Pop()
                         If f Then
                             For Each k As Integer In ch
                                 t(k) = O("||")
                             Next
                         End If
                     End Sub
        For j As Integer = 0 To t.Count - 1
            Dim x As Tok = t(j)
            If x.IsOp("(") Then
                chains.Push(New List(Of Integer))
                flags.Push(False)
            ElseIf x.IsOp(")") Then
                Finish()
                If chains.Count = 0 Then
                    chains.Push(New List(Of Integer))
                    flags.Push(False)
                End If
            ElseIf x.IsOp("+") Then
                chains.Peek().Add(j)
                ' Once one operand of a + chain looks like text, the whole chain becomes ||, so 1
                ' + '2' gives '12' here. SQL Server converts the text to the number's type by data
                ' type precedence and gives 3.
                If Not flags.Peek() AndAlso (Stringy_Before(t, j - 1) OrElse Stringy_After(t, j + 1)) Then
                    flags.Pop()
                    flags.Push(True)
                End If
            ElseIf (x.Kind = TK.Op AndAlso (x.Text = "," OrElse x.Text = ";" OrElse x.Text = "=" OrElse x.Text = "<" OrElse x.Text = ">" OrElse x.Text = "<>" OrElse
                    x.Text = "!=" OrElse x.Text = ">=" OrElse x.Text = "<=")) OrElse (x.Kind = TK.Word AndAlso Keywords.Contains(x.Up)) Then
                Finish()
                chains.Push(New List(Of Integer))
                flags.Push(False)
            End If
        Next
        While chains.Count > 0
            Finish()
        End While
    End Sub

    Private Function Stringy_Before(t As List(Of Tok), j As Integer) As Boolean
        If j < 0 Then Return False
        Dim x As Tok = t(j)
        If x.Kind = TK.Str Then Return True
        If x.Kind = TK.Var Then Return m_S.Has_Var(x.Text) AndAlso TypeOf m_S.Get_Var(x.Text) Is String
        If x.IsOp(")") Then
            Dim depth As Integer = 0
            For m As Integer = j To 0 Step -1
                If t(m).IsOp(")") Then depth += 1
                If t(m).IsOp("(") Then
                    depth -= 1
                    If depth = 0 Then
                        If m > 0 AndAlso t(m - 1).Kind = TK.Word AndAlso Not Keywords.Contains(t(m - 1).Up) Then Return Stringy_Call(t, m - 1)
                        Return Stringy_After(t, m + 1)
                    End If
                End If
            Next
            Return False
        End If
        If x.Kw("END") Then
            ' a CASE: stringy when one of its results is
            Dim depth As Integer = 0
            For m As Integer = j To 0 Step -1
                If t(m).Kw("END") Then depth += 1
                If t(m).Kw("CASE") Then depth -= 1
                If depth = 0 Then Return Stringy_Case(t, m)
            Next
            Return False
        End If
        If x.IsName Then Return Text_Column(x.Text)
        Return False
    End Function

    ''' <summary>A CASE (at f) one of whose THEN / ELSE results is stringy.</summary>
    Private Function Stringy_Case(t As List(Of Tok), f As Integer) As Boolean
        Dim depth As Integer = 0
        For k As Integer = f + 1 To t.Count - 2
            If t(k).Kw("CASE") OrElse t(k).IsOp("(") Then depth += 1
            If t(k).IsOp(")") Then depth -= 1
            If t(k).Kw("END") Then
                If depth = 0 Then Return False
                depth -= 1
            End If
            If depth = 0 AndAlso t(k).Kw("THEN", "ELSE") AndAlso Stringy_After(t, k + 1) Then Return True
        Next
        Return False
    End Function

    Private Function Stringy_After(t As List(Of Tok), j As Integer) As Boolean
        If j >= t.Count Then Return False
        Dim x As Tok = t(j)
        If x.Kind = TK.Str Then Return True
        If x.Kind = TK.Var Then Return m_S.Has_Var(x.Text) AndAlso TypeOf m_S.Get_Var(x.Text) Is String
        If x.IsOp("(") Then Return Stringy_After(t, j + 1)
        If x.Kw("CASE") Then Return Stringy_Case(t, j)
        If x.Kind = TK.Word AndAlso j + 1 < t.Count AndAlso t(j + 1).IsOp("(") Then Return Stringy_Call(t, j)
        If x.IsName AndAlso j + 2 < t.Count AndAlso t(j + 1).IsOp(".") Then Return Text_Column(t(j + 2).Text)
        If x.IsName Then Return Text_Column(x.Text)
        Return False
    End Function

    Private Function Stringy_Call(t As List(Of Tok), f As Integer) As Boolean
        If StringFuncs.Contains(t(f).Up) Then Return True
        If t(f).Kw("IFNULL", "COALESCE", "NULLIF", "IIF") AndAlso f + 1 < t.Count Then
            ' stringy when one of its arguments is
            Dim close As Integer = Close_Paren(t, f + 1)
            Dim depth As Integer = 0
            For k As Integer = f + 2 To close - 1
                If t(k).IsOp("(") Then depth += 1
                If t(k).IsOp(")") Then depth -= 1
                If depth = 0 AndAlso (t(k).Kind = TK.Str OrElse (t(k).IsName AndAlso Not t(k).Kw("NULL") AndAlso Text_Column(t(k).Text))) Then Return True
            Next
        End If
        If t(f).Up = "TSQL_CONVERT" AndAlso f + 2 < t.Count AndAlso t(f + 2).Kind = TK.Str Then
            Return Values.Column_From_Declared("", t(f + 2).Text).SqlType = "nvarchar"
        End If
        Return False
    End Function

    Private Function Text_Column(name As String) As Boolean
        Return Catalog.Count = 0 AndAlso SchemaInfo.Is_Text_Column(m_S, name)
    End Function

End Class
