' Part of the SQL Server stand-in (see Program.vb): splits T-SQL text into tokens and writes tokens
' back as SQLite text ([names] and "names" become "names", N'text' becomes 'text').

Public Enum TK
    Word
    Quoted
    Str
    Num
    Var
    Op
End Enum

Public Class Tok
    Public Kind As TK
    Public Text As String
    Public Up As String
    Public Sub New(kind As TK, text As String)
        Me.Kind = kind
        Me.Text = text
        Me.Up = If(kind = TK.Word OrElse kind = TK.Var, text.ToUpperInvariant(), text)
    End Sub
    ''' <summary>A keyword (unquoted word) with this upper-case spelling.</summary>
    Public Function Kw(ParamArray words As String()) As Boolean
        Return Kind = TK.Word AndAlso Array.IndexOf(words, Up) >= 0
    End Function
    Public Function IsOp(s As String) As Boolean
        Return Kind = TK.Op AndAlso Text = s
    End Function
    ''' <summary>A name: a word or a quoted identifier.</summary>
    Public ReadOnly Property IsName As Boolean
        Get
            Return Kind = TK.Word OrElse Kind = TK.Quoted
        End Get
    End Property
    Public Overrides Function ToString() As String
        Select Case Kind
            Case TK.Quoted : Return """" & Text.Replace("""", """""") & """"
            Case TK.Str : Return "'" & Text.Replace("'", "''") & "'"
            Case TK.Num
                If Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                    Dim h As String = Text.Substring(2)
                    If h.Length Mod 2 = 1 Then h = "0" & h
                    Return "X'" & h & "'"
                End If
                Return Text
            Case Else : Return Text
        End Select
    End Function
End Class

Public Module Lexer

    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        Dim i As Integer = 0
        Dim n As Integer = sql.Length
        While i < n
            Dim c As Char = sql(i)
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf
                    i += 1
                End While
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim depth As Integer = 0
                Do
                    If i + 1 < n AndAlso sql(i) = "/"c AndAlso sql(i + 1) = "*"c Then
                        depth += 1 : i += 2
                    ElseIf i + 1 < n AndAlso sql(i) = "*"c AndAlso sql(i + 1) = "/"c Then
                        depth -= 1 : i += 2
                    Else
                        i += 1
                    End If
                Loop While depth > 0 AndAlso i < n
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                ' The N prefix is dropped, so N'x' and 'x' give the same Str token, while SQL
                ' Server types the first nvarchar and the second varchar.
                If c <> "'"c Then i += 1
                i += 1
                Dim sb As New StringBuilder
                ' With no closing quote the rest of the text becomes the string here; SQL Server
                ' reports an unclosed quotation mark instead.
                While i < n
                    If sql(i) = "'"c Then
                        If i + 1 < n AndAlso sql(i + 1) = "'"c Then
                            sb.Append("'"c) : i += 2
                        Else
                            i += 1 : Exit While
                        End If
                    Else
                        sb.Append(sql(i)) : i += 1
                    End If
                End While
                toks.Add(New Tok(TK.Str, sb.ToString()))
            ElseIf c = "["c OrElse c = """"c Then
                ' Double quotes always mark a name here, while SQL Server reads them as a string
                ' when QUOTED_IDENTIFIER is OFF.
                Dim close As Char = If(c = "["c, "]"c, """"c)
                i += 1
                Dim sb As New StringBuilder
                While i < n
                    If sql(i) = close Then
                        If i + 1 < n AndAlso sql(i + 1) = close Then
                            sb.Append(close) : i += 2
                        Else
                            i += 1 : Exit While
                        End If
                    Else
                        sb.Append(sql(i)) : i += 1
                    End If
                End While
                toks.Add(New Tok(TK.Quoted, sb.ToString()))
            ElseIf c = "@"c Then
                Dim s As Integer = i
                i += 1
                If i < n AndAlso sql(i) = "@"c Then i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c OrElse sql(i) = "@"c)
                    i += 1
                End While
                toks.Add(New Tok(TK.Var, sql.Substring(s, i - s)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim s As Integer = i
                If c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                    i += 2
                    While i < n AndAlso Uri.IsHexDigit(sql(i))
                        i += 1
                    End While
                Else
                    While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                        i += 1
                    End While
                    If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                        i += 2
                        While i < n AndAlso Char.IsDigit(sql(i))
                            i += 1
                        End While
                    End If
                End If
                toks.Add(New Tok(TK.Num, sql.Substring(s, i - s)))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c Then
                Dim s As Integer = i
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse sql(i) = "_"c OrElse sql(i) = "#"c OrElse sql(i) = "$"c OrElse sql(i) = "@"c)
                    i += 1
                End While
                Dim w As String = sql.Substring(s, i - s)
                ' a temporary table name keeps its # but is written quoted
                toks.Add(If(w.StartsWith("#"), New Tok(TK.Quoted, w), New Tok(TK.Word, w)))
            Else
                Dim two As String = If(i + 1 < n, sql.Substring(i, 2), "")
                If two = "<>" OrElse two = "!=" OrElse two = ">=" OrElse two = "<=" OrElse two = "!<" OrElse two = "!>" OrElse
                   two = "||" OrElse two = "+=" OrElse two = "-=" OrElse two = "*=" OrElse two = "/=" OrElse two = "::" Then
                    toks.Add(New Tok(TK.Op, two))
                    i += 2
                Else
                    toks.Add(New Tok(TK.Op, c.ToString()))
                    i += 1
                End If
            End If
        End While
        Return toks
    End Function

    Public Function Emit(toks As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder
        Dim prev As Tok = Nothing
        For Each t As Tok In toks
            If prev IsNot Nothing AndAlso Not (t.IsOp(".") OrElse prev.IsOp(".") OrElse t.IsOp(",") OrElse t.IsOp(")") OrElse prev.IsOp("(")) Then sb.Append(" "c)
            sb.Append(t.ToString())
            prev = t
        Next
        Return sb.ToString()
    End Function

    ''' <summary>The plain name of a possibly qualified object name such as [dbo].[tblX] or db..tblX.</summary>
    Public Function Object_Name(toks As List(Of Tok), ByRef i As Integer) As String
        ' Only the last part is kept, so other databases and schemas are not told apart here as
        ' they are in SQL Server.
        Dim name As String = toks(i).Text
        i += 1
        While i + 1 < toks.Count AndAlso toks(i).IsOp(".")
            If toks(i + 1).IsOp(".") Then
                i += 1
                Continue While
            End If
            If Not toks(i + 1).IsName Then Exit While
            name = toks(i + 1).Text
            i += 2
        End While
        Return name
    End Function

End Module
