' Part of the SQL Server stand-in (see Program.vb): CREATE / ALTER / DROP / TRUNCATE. Tables and
' indexes are made in SQLite (IDENTITY becomes an AUTOINCREMENT key, declared types are kept,
' character and GUID columns compare without case); procedures, functions, triggers, T-SQL views
' SQLite cannot run, and constraints SQLite cannot add afterwards are kept by name in __objects.

Public Module Ddl

    Private Function W(s As String) As Tok
        Return New Tok(TK.Word, s)
    End Function

    Private Function Q(s As String) As String
        Return SqlSession.Q(s)
    End Function

    Public Sub Execute(s As SqlSession, st As List(Of Tok), outs As List(Of Outcome))
        Dim first As String = st(0).Up
        Dim k As Integer = 1
        Dim orAlter As Boolean = False
        If first = "CREATE" AndAlso st.Count > 2 AndAlso st(1).Kw("OR") AndAlso st(2).Kw("ALTER") Then
            orAlter = True
            k = 3
        End If
        Dim what As String = If(k < st.Count, st(k).Up, "")
        Select Case first
            Case "CREATE"
                Select Case what
                    Case "TABLE" : Create_Table(s, st, k + 1)
                    Case "UNIQUE", "CLUSTERED", "NONCLUSTERED", "INDEX" : Create_Index(s, st, k)
                    Case "VIEW" : Create_View(s, st, k + 1, If(orAlter, "REPLACE", "CREATE"))
                    Case "PROC", "PROCEDURE", "FUNCTION", "TRIGGER" : Keep_Routine(s, st, k, If(orAlter, "REPLACE", "CREATE"))
                    Case "DATABASE"
                        Dim j As Integer = k + 1
                        s.Create_Database(Lexer.Object_Name(st, j))
                    Case "TYPE"
                        ' a user-defined table type is kept by name (sys.table_types, TYPE_ID)
                        Dim j As Integer = k + 1
                        Dim name As String = Lexer.Object_Name(st, j)
                        If j + 1 < st.Count AndAlso st(j).Kw("AS") AndAlso st(j + 1).Kw("TABLE") Then
                            If s.Object_Type(name) <> "" Then Throw New SqlFailure("There is already an object named '" & name & "' in the database.", 2714)
                            Keep(s, name, "TT", Nothing, Lexer.Emit(st), "")
                        Else
                            Not_Run(s, st)
                        End If
                    ' Any other CREATE form is not carried out, only logged and reported as done,
                    ' whereas SQL Server would create the object or raise an error.
                    Case Else : Not_Run(s, st)
                End Select
            Case "ALTER"
                Select Case what
                    Case "TABLE" : Alter_Table(s, st, k + 1)
                    Case "VIEW" : Create_View(s, st, k + 1, "ALTER")
                    Case "PROC", "PROCEDURE", "FUNCTION", "TRIGGER" : Keep_Routine(s, st, k, "ALTER")
                    Case Else : Not_Run(s, st)
                End Select
            Case "DROP"
                Drop(s, st, what, k + 1)
            Case "TRUNCATE"
                Dim j As Integer = 2
                Dim t As String = Lexer.Object_Name(st, j)
                ' TRUNCATE is run as a plain DELETE with no check for foreign keys, whereas SQL
                ' Server refuses to truncate a table that a foreign key references.
                s.Run_Logged("DELETE FROM " & Q(t))
                If s.Query_Rows("SELECT 1 FROM sqlite_master WHERE name = 'sqlite_sequence'").Count > 0 Then s.Run_Raw("DELETE FROM sqlite_sequence WHERE name = @p0 COLLATE NOCASE", t)
        End Select
        outs.Add(New Outcome)
    End Sub

    Private Sub Not_Run(s As SqlSession, st As List(Of Tok))
        s.Not_Run(Lexer.Emit(st) & " (answered as done)")
    End Sub

    Private Sub Keep(s As SqlSession, name As String, type As String, parent As String, definition As String, extra As String)
        s.Run_Raw("INSERT OR REPLACE INTO __objects (name, type, parent, definition, extra) VALUES (@p0, @p1, @p2, @p3, @p4)", name, type, parent, definition, extra)
        s.Bump_Objects()
        Program.Log(s.Spid, "  kept", type & " " & name & If(parent IsNot Nothing, " on " & parent, "") & If(type = "P", " (kept by name, run when called)", " (kept by name, not run)"))
    End Sub

    Private Sub Forget(s As SqlSession, name As String)
        s.Run_Raw("DELETE FROM __objects WHERE name = @p0", name)
        s.Bump_Objects()
    End Sub

    ' ---------------------------------------------------------------- tables

    Private Class ColDef
        Public Name As String
        Public Sql As String
        Public Identity As Boolean
    End Class

    Private Sub Create_Table(s As SqlSession, st As List(Of Tok), k As Integer)
        Dim table As String = Lexer.Object_Name(st, k)
        If k >= st.Count OrElse Not st(k).IsOp("(") Then Throw New SqlFailure("Incorrect syntax near '" & table & "'.", 102)
        Dim close As Integer = Rewriter.Close_Paren(st, k)
        Dim items = Rewriter.Split_Args(st, k + 1, close)
        Dim cols As New List(Of ColDef)
        Dim later As New List(Of Action)
        Dim cons As New List(Of String)
        Dim identityCol As String = Nothing
        For Each item In items
            If item.Count = 0 Then Continue For
            ' Table-level constraints are read only after every column is known, so
            ' Table_Constraint can see which column is the IDENTITY one.
            If item(0).Kw("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then Continue For
            Dim cd As ColDef = Column_Def(s, table, item, later)
            If cd.Identity Then identityCol = cd.Name
            cols.Add(cd)
        Next
        For Each item In items
            If item.Count = 0 OrElse Not item(0).Kw("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then Continue For
            Dim sql As String = Table_Constraint(s, table, item, later, identityCol)
            If sql IsNot Nothing Then cons.Add(sql)
        Next
        Dim temp As Boolean = table.StartsWith("#")
        Dim text As String = "CREATE " & If(temp, "TEMP ", "") & "TABLE " & Q(table) & " (" & String.Join(", ", cols.Select(Function(c) c.Sql).Concat(cons)) & ")"
        If s.Object_Type(table) <> "" AndAlso Not temp Then Throw New SqlFailure("There is already an object named '" & table & "' in the database.", 2714)
        s.Run_Logged(text)
        For Each a In later
            a()
        Next
    End Sub

    ''' <summary>An expression that calls dbo.someFunction(...), which the stand-in keeps without running.</summary>
    Private Function Calls_User_Function(expr As List(Of Tok)) As Boolean
        Return Enumerable.Range(0, Math.Max(0, expr.Count - 3)).Any(Function(x) expr(x).Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso expr(x + 1).IsOp(".") AndAlso expr(x + 3).IsOp("("))
    End Function

    Private Function Type_Text(item As List(Of Tok), ByRef j As Integer) As String
        Dim t As String = item(j).Text.ToLowerInvariant()
        j += 1
        If j < item.Count AndAlso item(j).IsOp("(") Then
            Dim c As Integer = Rewriter.Close_Paren(item, j)
            Dim args As String = String.Join("", item.GetRange(j + 1, c - j - 1).Select(Function(x) x.Text)).ToLowerInvariant()
            If args = "max" Then args = "-1"
            t &= "(" & args & ")"
            j = c + 1
        End If
        Return t
    End Function

    Private Function Column_Def(s As SqlSession, table As String, item As List(Of Tok), later As List(Of Action)) As ColDef
        Dim cd As New ColDef With {.Name = item(0).Text}
        Dim j As Integer = 1
        Dim rw As New Rewriter(s)
        If j < item.Count AndAlso item(j).Kw("AS") Then
            ' computed column
            Dim e As Integer = item.Count
            For x As Integer = j + 1 To item.Count - 1
                If item(x).Kw("PERSISTED") Then e = x : Exit For
            Next
            Dim expr As List(Of Tok) = item.GetRange(j + 1, e - j - 1)
            If Calls_User_Function(expr) Then
                ' the function is kept by name and not run: the column is there, without values
                cd.Sql = Q(cd.Name)
                Program.Log(s.Spid, "  note", "computed column " & table & "." & cd.Name & " calls a kept function; made a plain column")
            Else
                cd.Sql = Q(cd.Name) & " AS (" & rw.Rewrite(expr) & ")"
            End If
            Return cd
        End If
        Dim typeText As String = If(j < item.Count, Type_Text(item, j), "sql_variant")
        Dim parts As New List(Of String)
        Dim conName As String = Nothing
        Dim notNull As Boolean = False
        While j < item.Count
            Dim t As Tok = item(j)
            If t.Kw("IDENTITY") Then
                cd.Identity = True
                j += 1
                ' The seed and increment in IDENTITY(seed, increment) are skipped, so values start
                ' at 1 and step by 1 through AUTOINCREMENT, whereas SQL Server uses the declared
                ' seed and step.
                If j < item.Count AndAlso item(j).IsOp("(") Then j = Rewriter.Close_Paren(item, j) + 1
            ElseIf t.Kw("NOT") AndAlso j + 1 < item.Count AndAlso item(j + 1).Kw("NULL") Then
                parts.Add("NOT NULL") : notNull = True : j += 2
            ElseIf t.Kw("NOT") AndAlso j + 1 < item.Count AndAlso item(j + 1).Kw("FOR") Then
                j += 3
            ElseIf t.Kw("NULL") Then
                j += 1
            ElseIf t.Kw("CONSTRAINT") Then
                conName = item(j + 1).Text : j += 2
            ElseIf t.Kw("DEFAULT") Then
                Dim e As Integer = j + 1
                If e < item.Count AndAlso item(e).IsOp("(") Then
                    e = Rewriter.Close_Paren(item, e) + 1
                ElseIf e + 1 < item.Count AndAlso item(e).Kind = TK.Word AndAlso item(e + 1).IsOp("(") Then
                    e = Rewriter.Close_Paren(item, e + 1) + 1
                Else
                    If e < item.Count AndAlso item(e).IsOp("-") Then e += 1
                    e += 1
                End If
                Dim expr As List(Of Tok) = item.GetRange(j + 1, Math.Min(e, item.Count) - j - 1)
                ' a default that calls a user function (kept, not run) is kept by name only
                If Not Calls_User_Function(expr) Then parts.Add("DEFAULT (" & rw.Rewrite(expr) & ")")
                Dim dn As String = If(conName, "DF__" & table & "__" & cd.Name)
                Dim exprText As String = Lexer.Emit(expr)
                Dim colName As String = cd.Name
                later.Add(Sub() Keep(s, dn, "D", table, exprText, colName))
                conName = Nothing
                j = e
            ElseIf t.Kw("PRIMARY") Then
                parts.Add("PRIMARY KEY")
                Dim pn As String = If(conName, "PK__" & table)
                later.Add(Sub() Keep(s, pn, "PK", table, "", ""))
                conName = Nothing
                j += 2
            ElseIf t.Kw("UNIQUE") Then
                parts.Add("UNIQUE")
                Dim un As String = If(conName, "UQ__" & table & "__" & cd.Name)
                later.Add(Sub() Keep(s, un, "UQ", table, "", ""))
                conName = Nothing
                j += 1
            ElseIf t.Kw("REFERENCES") Then
                Dim x As Integer = j + 1
                Dim refTable As String = Lexer.Object_Name(item, x)
                Dim refText As String = "REFERENCES " & Q(refTable)
                If x < item.Count AndAlso item(x).IsOp("(") Then
                    Dim c As Integer = Rewriter.Close_Paren(item, x)
                    refText &= " (" & String.Join(", ", item.GetRange(x + 1, c - x - 1).Where(Function(y) y.IsName).Select(Function(y) Q(y.Text))) & ")"
                    x = c + 1
                End If
                Dim act As Integer = 0
                While x + 2 < item.Count AndAlso item(x).Kw("ON")
                    Dim isDelete As Boolean = item(x + 1).Kw("DELETE")
                    Dim a As Integer = If(item(x + 2).Kw("CASCADE"), 1, If(item(x + 2).Kw("SET") AndAlso x + 3 < item.Count AndAlso item(x + 3).Kw("NULL"), 2, If(item(x + 2).Kw("SET"), 3, 0)))
                    If isDelete Then act = a
                    x += If(item(x + 2).Kw("SET", "NO"), 4, 3)
                End While
                parts.Add(refText)
                Dim fn As String = If(conName, "FK__" & table & "__" & cd.Name)
                later.Add(Sub() Keep(s, fn, "F", table, refTable, act.ToString()))
                conName = Nothing
                j = x
            ElseIf t.Kw("CHECK") Then
                Dim c As Integer = Rewriter.Close_Paren(item, j + 1)
                Dim cn As String = If(conName, "CK__" & table & "__" & cd.Name)
                Dim def As String = Lexer.Emit(item.GetRange(j + 1, c - j))
                ' A column CHECK is only recorded in __objects and never added to the SQLite
                ' column, so rows that break it are accepted, whereas SQL Server rejects them.
                later.Add(Sub() Keep(s, cn, "C", table, def, ""))
                conName = Nothing
                j = c + 1
            ElseIf t.Kw("WITH") AndAlso j + 1 < item.Count AndAlso item(j + 1).IsOp("(") Then
                j = Rewriter.Close_Paren(item, j + 1) + 1
            ElseIf t.Kw("COLLATE") Then
                j += 2
            Else
                ' ROWGUIDCOL, SPARSE, CLUSTERED, NONCLUSTERED, ASC, DESC, PERSISTED, FILESTREAM ...
                j += 1
            End If
        End While
        Dim ci As ColumnInfo = Values.Column_From_Declared("", typeText)
        If (typeText = "timestamp" OrElse typeText = "rowversion") AndAlso Not table.StartsWith("#") Then
            ' a row version: a new value on every insert and update
            parts.Add("DEFAULT (randomblob(8))")
            Dim col As String = cd.Name
            later.Add(Sub() s.Run_Logged("CREATE TRIGGER " & Q("__rowversion__" & table) & " AFTER UPDATE ON " & Q(table) & " FOR EACH ROW WHEN NEW." & Q(col) & " IS OLD." & Q(col) &
                                         " BEGIN UPDATE " & Q(table) & " SET " & Q(col) & " = randomblob(8) WHERE rowid = NEW.rowid; END"))
        End If
        If cd.Identity Then
            cd.Sql = Q(cd.Name) & " Integer PRIMARY KEY AUTOINCREMENT"
        Else
            Dim nocase As Boolean = ci.SqlType = "nvarchar" OrElse ci.SqlType = "uniqueidentifier"
            cd.Sql = Q(cd.Name) & " " & typeText & If(nocase, " COLLATE NOCASE", "") & If(parts.Count > 0, " " & String.Join(" ", parts), "")
        End If
        Return cd
    End Function

    ''' <summary>A table-level constraint: SQLite text, or Nothing when it is only kept by name.</summary>
    Private Function Table_Constraint(s As SqlSession, table As String, item As List(Of Tok), later As List(Of Action), identityCol As String) As String
        Dim j As Integer = 0
        Dim conName As String = Nothing
        If item(0).Kw("CONSTRAINT") Then
            conName = item(1).Text
            j = 2
        End If
        Dim kind As String = item(j).Up
        Select Case kind
            Case "PRIMARY", "UNIQUE"
                Dim p As Integer = j
                While p < item.Count AndAlso Not item(p).IsOp("(")
                    p += 1
                End While
                Dim c As Integer = Rewriter.Close_Paren(item, p)
                Dim colToks = item.GetRange(p + 1, c - p - 1)
                Dim colsText As String = String.Join(", ", Rewriter.Split_Args(colToks, 0, colToks.Count).Select(Function(a) Q(a(0).Text) & If(a.Count > 1 AndAlso a(1).Kw("DESC"), " DESC", "")))
                Dim type As String = If(kind = "PRIMARY", "PK", "UQ")
                Dim n As String = If(conName, type & "__" & table)
                later.Add(Sub() Keep(s, n, type, table, "", ""))
                Dim onlyIdentity As Boolean = identityCol IsNot Nothing AndAlso colToks.Count >= 1 AndAlso String.Equals(colToks(0).Text, identityCol, StringComparison.OrdinalIgnoreCase) AndAlso
                    Rewriter.Split_Args(colToks, 0, colToks.Count).Count = 1
                If onlyIdentity Then Return Nothing
                ' In SQLite a UNIQUE constraint lets NULLs through, whereas SQL Server's primary
                ' key makes its columns NOT NULL.
                If kind = "PRIMARY" AndAlso identityCol IsNot Nothing Then Return "UNIQUE (" & colsText & ")"
                Return If(kind = "PRIMARY", "PRIMARY KEY (", "UNIQUE (") & colsText & ")"
            Case "FOREIGN"
                Dim p As Integer = j + 2
                Dim c As Integer = Rewriter.Close_Paren(item, p)
                Dim own As String = String.Join(", ", item.GetRange(p + 1, c - p - 1).Where(Function(y) y.IsName).Select(Function(y) Q(y.Text)))
                Dim x As Integer = c + 2
                Dim refTable As String = Lexer.Object_Name(item, x)
                Dim refCols As String = ""
                If x < item.Count AndAlso item(x).IsOp("(") Then
                    Dim c2 As Integer = Rewriter.Close_Paren(item, x)
                    refCols = " (" & String.Join(", ", item.GetRange(x + 1, c2 - x - 1).Where(Function(y) y.IsName).Select(Function(y) Q(y.Text))) & ")"
                    x = c2 + 1
                End If
                Dim act As Integer = 0
                Dim tail As String = ""
                While x + 2 < item.Count AndAlso item(x).Kw("ON")
                    Dim isDelete As Boolean = item(x + 1).Kw("DELETE")
                    Dim a As Integer = If(item(x + 2).Kw("CASCADE"), 1, If(item(x + 2).Kw("SET") AndAlso x + 3 < item.Count AndAlso item(x + 3).Kw("NULL"), 2, If(item(x + 2).Kw("SET"), 3, 0)))
                    If isDelete Then act = a
                    tail &= " ON " & item(x + 1).Up & " " & If(a = 1, "CASCADE", If(a = 2, "SET NULL", If(a = 3, "SET DEFAULT", "NO ACTION")))
                    x += If(item(x + 2).Kw("SET", "NO"), 4, 3)
                End While
                Dim n As String = If(conName, "FK__" & table & "__" & refTable)
                later.Add(Sub() Keep(s, n, "F", table, refTable, act.ToString()))
                Return "FOREIGN KEY (" & own & ") REFERENCES " & Q(refTable) & refCols & tail
            Case "CHECK"
                Dim n As String = If(conName, "CK__" & table)
                Dim def As String = Lexer.Emit(item.GetRange(j + 1, item.Count - j - 1))
                later.Add(Sub() Keep(s, n, "C", table, def, ""))
                ' A table CHECK is only recorded and not enforced, whereas SQL Server checks it on
                ' each insert and update.
                Return Nothing
        End Select
        Return Nothing
    End Function

    Private Sub Alter_Table(s As SqlSession, st As List(Of Tok), k As Integer)
        Dim table As String = Lexer.Object_Name(st, k)
        If k < st.Count AndAlso st(k).Kw("WITH") Then k += 2
        If k >= st.Count Then Return
        Dim verb As String = st(k).Up
        Dim rest As List(Of Tok) = st.GetRange(k + 1, st.Count - k - 1)
        If rest.Count > 0 AndAlso rest(rest.Count - 1).IsOp(";") Then rest.RemoveAt(rest.Count - 1)
        Select Case verb
            Case "ADD"
                If rest.Count > 0 AndAlso rest(0).Kw("CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "DEFAULT") Then
                    Add_Constraint(s, table, rest)
                    Return
                End If
                For Each item In Rewriter.Split_Args(rest, 0, rest.Count)
                    If item.Count = 0 Then Continue For
                    If item(0).Kw("COLUMN") Then item.RemoveAt(0)
                    Dim later As New List(Of Action)
                    Dim cd As ColDef = Column_Def(s, table, item, later)
                    Dim sql As String = cd.Sql
                    ' The added column gets no automatic values, whereas SQL Server numbers
                    ' existing and new rows for an added IDENTITY column.
                    If cd.Identity Then sql = Q(cd.Name) & " Integer"
                    ' SQLite cannot add a NOT NULL column without a default; SQL Server can to an empty table
                    If sql.Contains("NOT NULL") AndAlso Not sql.Contains("DEFAULT") Then sql = sql.Replace("NOT NULL", "")
                    ' A PRIMARY KEY or UNIQUE given on an added column is recorded by name but not
                    ' enforced, whereas SQL Server enforces it.
                    sql = sql.Replace(" PRIMARY KEY", "").Replace(" UNIQUE", "")
                    s.Run_Logged("ALTER TABLE " & Q(table) & " ADD COLUMN " & sql)
                    For Each a In later
                        a()
                    Next
                Next
            Case "DROP"
                If rest.Count > 0 AndAlso rest(0).Kw("CONSTRAINT") Then
                    Dim x As Integer = 1
                    If rest.Count > 2 AndAlso rest(1).Kw("IF") Then x = 3
                    For Each item In Rewriter.Split_Args(rest, x, rest.Count)
                        If item.Count = 0 Then Continue For
                        Dim n As String = item(0).Text
                        If s.Object_Type(n) = "" Then Throw New SqlFailure("'" & n & "' is not a constraint.", 3728)
                        Forget(s, n)
                        If s.Query_Rows("SELECT 1 FROM sqlite_master WHERE type = 'index' AND name = @p0 COLLATE NOCASE", n).Count > 0 Then s.Run_Logged("DROP INDEX " & Q(n))
                        Program.Log(s.Spid, "  ran", "constraint " & n & " dropped")
                    Next
                Else
                    Dim x As Integer = If(rest.Count > 0 AndAlso rest(0).Kw("COLUMN"), 1, 0)
                    If rest.Count > x + 1 AndAlso rest(x).Kw("IF") Then x += 2
                    For Each item In Rewriter.Split_Args(rest, x, rest.Count)
                        If item.Count = 0 Then Continue For
                        ' The column is dropped even when a kept default or constraint names it,
                        ' whereas SQL Server refuses until such objects are dropped first.
                        s.Run_Logged("ALTER TABLE " & Q(table) & " DROP COLUMN " & Q(item(0).Text))
                    Next
                End If
            Case "ALTER"
                Dim x As Integer = If(rest.Count > 0 AndAlso rest(0).Kw("COLUMN"), 1, 0)
                Alter_Column(s, table, rest.GetRange(x, rest.Count - x))
            Case Else
                ' NOCHECK / CHECK CONSTRAINT, ENABLE / DISABLE TRIGGER, SET (...)
                Not_Run(s, st)
        End Select
    End Sub

    Private Sub Add_Constraint(s As SqlSession, table As String, rest As List(Of Tok))
        Dim j As Integer = 0
        Dim conName As String = Nothing
        If rest(0).Kw("CONSTRAINT") Then
            conName = rest(1).Text
            j = 2
        End If
        If rest(j).Kw("DEFAULT") Then
            ' DEFAULT (expr) FOR col
            Dim f As Integer = SqlSession.Top_Level_Index(rest, "FOR", j)
            Dim col As String = rest(f + 1).Text
            Dim expr As List(Of Tok) = rest.GetRange(j + 1, f - j - 1)
            Keep(s, If(conName, "DF__" & table & "__" & col), "D", table, Lexer.Emit(expr), col)
            Set_Default(s, table, col, expr)
            Return
        End If
        Dim later As New List(Of Action)
        Dim sql As String = Table_Constraint(s, table, rest, later, Nothing)
        For Each a In later
            a()
        Next
        If (rest(j).Kw("PRIMARY") OrElse rest(j).Kw("UNIQUE")) AndAlso sql IsNot Nothing AndAlso conName IsNot Nothing Then
            ' kept as a unique index of that name, so the key is enforced and sys.indexes shows it
            Dim p As Integer = sql.IndexOf("("c)
            s.Run_Logged("CREATE UNIQUE INDEX " & Q(Index_Name(s, conName, table)) & " ON " & Q(table) & " " & sql.Substring(p))
        End If
    End Sub

    ''' <summary>Rebuilds a table with one column definition changed (ALTER COLUMN, added defaults).</summary>
    Private Sub Rebuild(s As SqlSession, table As String, col As String, change As Func(Of List(Of Tok), String))
        Dim rows = s.Query_Rows("SELECT name, sql FROM sqlite_master WHERE type = 'table' AND name = @p0 COLLATE NOCASE", table)
        If rows.Count = 0 Then Throw New SqlFailure("Cannot find the object """ & table & """ because it does not exist or you do not have permissions.", 4902)
        Dim realName As String = CStr(rows(0)(0))
        Dim toks = Lexer.Tokenize(CStr(rows(0)(1)))
        Dim open As Integer = toks.FindIndex(Function(x) x.IsOp("("))
        Dim close As Integer = Rewriter.Close_Paren(toks, open)
        Dim items = Rewriter.Split_Args(toks, open + 1, close)
        Dim found As Boolean = False
        Dim defs As New List(Of String)
        For Each item In items
            If item.Count > 0 AndAlso item(0).Kind <> TK.Word AndAlso String.Equals(item(0).Text, col, StringComparison.OrdinalIgnoreCase) Then
                defs.Add(change(item))
                found = True
            Else
                defs.Add(Lexer.Emit(item))
            End If
        Next
        If Not found Then Throw New SqlFailure("Invalid column name '" & col & "'.", 207)
        Dim indexes = s.Query_Rows("SELECT sql FROM sqlite_master WHERE type IN ('index', 'trigger') AND tbl_name = @p0 AND sql IS NOT NULL", realName)
        Dim tmp As String = "__rebuild_" & realName
        Dim colNames As String = String.Join(", ", s.Query_Rows("SELECT name FROM pragma_table_info(@p0)", realName).Select(Function(r) Q(CStr(r(0)))))
        s.Run_Raw("SAVEPOINT rebuild")
        Try
            s.Run_Logged("CREATE TABLE " & Q(tmp) & " (" & String.Join(", ", defs) & ")")
            s.Run_Logged("INSERT INTO " & Q(tmp) & " (" & colNames & ") SELECT " & colNames & " FROM " & Q(realName))
            s.Run_Logged("DROP TABLE " & Q(realName))
            ' the views that name the table keep naming it (SQLite would check them against the table dropped)
            s.Run_Raw("PRAGMA legacy_alter_table=ON")
            s.Run_Logged("ALTER TABLE " & Q(tmp) & " RENAME TO " & Q(realName))
            s.Run_Raw("PRAGMA legacy_alter_table=OFF")
            For Each ix In indexes
                s.Run_Logged(CStr(ix(0)))
            Next
            s.Run_Raw("RELEASE rebuild")
        Catch
            s.Run_Raw("ROLLBACK TO rebuild")
            s.Run_Raw("RELEASE rebuild")
            Throw
        End Try
    End Sub

    Private Sub Alter_Column(s As SqlSession, table As String, spec As List(Of Tok))
        Dim col As String = spec(0).Text
        Dim j As Integer = 1
        Dim typeText As String = Type_Text(spec, j)
        Dim notNull As Boolean = False
        For x As Integer = j To spec.Count - 2
            If spec(x).Kw("NOT") AndAlso spec(x + 1).Kw("NULL") Then notNull = True
        Next
        Rebuild(s, table, col,
            Function(item)
                Dim text As String = Lexer.Emit(item)
                If item.Count > 1 AndAlso item(1).Text = "Integer" Then Return text
                ' keep DEFAULT / REFERENCES clauses, change type and nullability
                Dim keepFrom As Integer = item.FindIndex(Function(x) x.Kw("DEFAULT", "REFERENCES", "PRIMARY", "UNIQUE"))
                Dim tail As String = If(keepFrom > 0, " " & Lexer.Emit(item.GetRange(keepFrom, item.Count - keepFrom)), "")
                Dim ci As ColumnInfo = Values.Column_From_Declared("", typeText)
                Dim nocase As Boolean = ci.SqlType = "nvarchar" OrElse ci.SqlType = "uniqueidentifier"
                Return Q(col) & " " & typeText & If(nocase, " COLLATE NOCASE", "") & If(notNull, " NOT NULL", "") & tail
            End Function)
    End Sub

    Private Sub Set_Default(s As SqlSession, table As String, col As String, expr As List(Of Tok))
        Dim rw As New Rewriter(s)
        Dim def As String = "DEFAULT (" & rw.Rewrite(expr) & ")"
        Rebuild(s, table, col,
            Function(item)
                Dim d As Integer = item.FindIndex(Function(x) x.Kw("DEFAULT"))
                If d > 0 Then
                    Dim e As Integer = d + 1
                    If e < item.Count AndAlso item(e).IsOp("(") Then e = Rewriter.Close_Paren(item, e) + 1 Else e += 1
                    Dim copy As New List(Of Tok)(item)
                    copy.RemoveRange(d, e - d)
                    Return Lexer.Emit(copy) & " " & def
                End If
                Return Lexer.Emit(item) & " " & def
            End Function)
    End Sub

    ' ---------------------------------------------------------------- indexes

    ''' <summary>SQLite index names are per database; a name already used on another table gets "__on__table".</summary>
    Private Function Index_Name(s As SqlSession, name As String, table As String) As String
        Dim rows = s.Query_Rows("SELECT tbl_name FROM sqlite_master WHERE type = 'index' AND name = @p0 COLLATE NOCASE", name)
        If rows.Count = 0 OrElse String.Equals(CStr(rows(0)(0)), table, StringComparison.OrdinalIgnoreCase) Then Return name
        Return name & "__on__" & table
    End Function

    Private Sub Create_Index(s As SqlSession, st As List(Of Tok), k As Integer)
        Dim unique As Boolean = False
        While k < st.Count AndAlso Not st(k).Kw("INDEX")
            If st(k).Kw("UNIQUE") Then unique = True
            k += 1
        End While
        k += 1
        Dim name As String = st(k).Text
        k += 2 ' name ON
        Dim table As String = Lexer.Object_Name(st, k)
        If s.Object_Type(table) = "V" Then
            ' an indexed view: SQLite indexes no views, and the view reads the same without it
            s.Not_Run(Lexer.Emit(st) & " (an index on a view; answered as done)")
            Return
        End If
        Dim close As Integer = Rewriter.Close_Paren(st, k)
        Dim colToks = st.GetRange(k + 1, close - k - 1)
        Dim colsText As String = String.Join(", ", Rewriter.Split_Args(colToks, 0, colToks.Count).Select(Function(a) Q(a(0).Text) & If(a.Count > 1 AndAlso a(1).Kw("DESC"), " DESC", "")))
        Dim where As String = ""
        Dim w As Integer = SqlSession.Top_Level_Index(st, "WHERE", close)
        If w > 0 Then
            Dim e As Integer = w + 1
            While e < st.Count AndAlso Not st(e).Kw("WITH", "ON") AndAlso Not st(e).IsOp(";")
                e += 1
            End While
            where = " WHERE " & New Rewriter(s).Rewrite(st.GetRange(w + 1, e - w - 1))
        End If
        s.Run_Logged("CREATE " & If(unique, "UNIQUE ", "") & "INDEX " & Q(Index_Name(s, name, table)) & " ON " & Q(table) & " (" & colsText & ")" & where)
    End Sub

    ' ---------------------------------------------------------------- views and routines

    Private Sub Create_View(s As SqlSession, st As List(Of Tok), k As Integer, mode As String)
        Dim name As String = Lexer.Object_Name(st, k)
        Dim asIdx As Integer = SqlSession.Top_Level_Index(st, "AS", k)
        Dim existing As String = s.Object_Type(name)
        If mode = "CREATE" AndAlso existing <> "" Then Throw New SqlFailure("There is already an object named '" & name & "' in the database.", 2714)
        If mode = "ALTER" AndAlso existing = "" Then Throw New SqlFailure("Invalid object name '" & name & "'.", 208)
        If existing = "V" Then
            If s.Query_Rows("SELECT 1 FROM sqlite_master WHERE type = 'view' AND name = @p0 COLLATE NOCASE", name).Count > 0 Then s.Run_Logged("DROP VIEW " & Q(name))
            Forget(s, name)
        End If
        Dim text As String = Lexer.Emit(st)
        Try
            Dim sel As List(Of Tok) = st.GetRange(asIdx + 1, st.Count - asIdx - 1)
            Dim rw As New Rewriter(s)
            Dim sql As String = rw.Rewrite_Dml(sel)
            If rw.Catalog.Count > 0 OrElse rw.VarNames.Count > 0 Then Throw New SqlFailure("view uses the catalog or variables")
            s.Run_Logged("CREATE VIEW " & Q(name) & " AS " & sql)
            ' check that SQLite can read it
            s.Query_Rows("SELECT * FROM " & Q(name) & " LIMIT 0")
        Catch ex As Exception
            If s.Query_Rows("SELECT 1 FROM sqlite_master WHERE type = 'view' AND name = @p0 COLLATE NOCASE", name).Count > 0 Then s.Run_Raw("DROP VIEW " & Q(name))
            Program.Log(s.Spid, "  not run", "view " & name & " cannot run on SQLite: " & ex.Message.Replace(vbCr, " ").Replace(vbLf, " "))
            Keep(s, name, "V", Nothing, text, "")
        End Try
    End Sub

    Private Sub Keep_Routine(s As SqlSession, st As List(Of Tok), k As Integer, mode As String)
        Dim kind As String = st(k).Up
        Dim j As Integer = k + 1
        Dim name As String = Lexer.Object_Name(st, j)
        Dim type As String = "P"
        Dim parent As String = Nothing
        If kind = "FUNCTION" Then
            Dim r As Integer = SqlSession.Top_Level_Index(st, "RETURNS", j)
            type = "FN"
            If r > 0 AndAlso r + 1 < st.Count Then
                If st(r + 1).Kw("TABLE") Then type = "IF"
                If st(r + 1).Kind = TK.Var Then type = "TF"
            End If
        ElseIf kind = "TRIGGER" Then
            type = "TR"
            If j < st.Count AndAlso st(j).Kw("ON") Then
                j += 1
                parent = Lexer.Object_Name(st, j)
            End If
        End If
        Dim existing As String = s.Object_Type(name)
        If mode = "CREATE" AndAlso existing <> "" Then Throw New SqlFailure("There is already an object named '" & name & "' in the database.", 2714)
        If mode = "ALTER" AndAlso existing = "" Then Throw New SqlFailure("Invalid object name '" & name & "'.", 208)
        Keep(s, name, type, parent, Lexer.Emit(st), "")
    End Sub

    ' ---------------------------------------------------------------- drop

    Private Sub Drop(s As SqlSession, st As List(Of Tok), what As String, k As Integer)
        Dim ifExists As Boolean = False
        If k + 1 < st.Count AndAlso st(k).Kw("IF") AndAlso st(k + 1).Kw("EXISTS") Then
            ifExists = True
            k += 2
        End If
        Dim rest As List(Of Tok) = st.GetRange(k, st.Count - k)
        If rest.Count > 0 AndAlso rest(rest.Count - 1).IsOp(";") Then rest.RemoveAt(rest.Count - 1)
        For Each item In Rewriter.Split_Args(rest, 0, rest.Count)
            If item.Count = 0 Then Continue For
            Dim x As Integer = 0
            Dim name As String = Lexer.Object_Name(item, x)
            Select Case what
                Case "DATABASE"
                    If ifExists AndAlso Not SqlSession.Database_Exists(name) Then Continue For
                    s.Drop_Database(name)
                Case "TABLE"
                    Dim exists As Boolean = name.StartsWith("#") OrElse s.Object_Type(name) = "U"
                    If Not exists Then
                        If ifExists Then Continue For
                        Throw New SqlFailure("Cannot drop the table '" & name & "', because it does not exist or you do not have permission.", 3701)
                    End If
                    s.Run_Logged("DROP TABLE " & Q(name))
                    ' The table is dropped without checking whether a foreign key references it,
                    ' whereas SQL Server refuses to drop such a table.
                    s.Run_Raw("DELETE FROM __objects WHERE parent = @p0", name)
                    s.Bump_Objects()
                Case "VIEW"
                    If s.Object_Type(name) <> "V" Then
                        If ifExists Then Continue For
                        Throw New SqlFailure("Cannot drop the view '" & name & "', because it does not exist or you do not have permission.", 3701)
                    End If
                    If s.Query_Rows("SELECT 1 FROM sqlite_master WHERE type = 'view' AND name = @p0 COLLATE NOCASE", name).Count > 0 Then s.Run_Logged("DROP VIEW " & Q(name))
                    Forget(s, name)
                Case "TYPE"
                    If s.Object_Type(name) <> "TT" Then
                        If ifExists Then Continue For
                        Throw New SqlFailure("Cannot drop the type '" & name & "', because it does not exist or you do not have permission.", 218)
                    End If
                    Forget(s, name)
                    Program.Log(s.Spid, "  ran", "DROP TYPE " & name)
                Case "PROC", "PROCEDURE", "FUNCTION", "TRIGGER"
                    Dim t As String = s.Object_Type(name)
                    Dim ok As Boolean = If(what = "FUNCTION", t = "FN" OrElse t = "IF" OrElse t = "TF", If(what = "TRIGGER", t = "TR", t = "P"))
                    If Not ok Then
                        If ifExists Then Continue For
                        Throw New SqlFailure("Cannot drop the " & what.ToLowerInvariant() & " '" & name & "', because it does not exist or you do not have permission.", 3701)
                    End If
                    Forget(s, name)
                    Program.Log(s.Spid, "  ran", "DROP " & what & " " & name)
                Case "INDEX"
                    ' DROP INDEX ix ON table, or DROP INDEX table.ix
                    Dim ix As String = name
                    Dim table As String = Nothing
                    If x + 1 < item.Count AndAlso item(x).Kw("ON") Then
                        x += 1
                        table = Lexer.Object_Name(item, x)
                    ElseIf item.Count >= 3 AndAlso item(1).IsOp(".") Then
                        table = item(0).Text
                    End If
                    Dim candidates = s.Query_Rows("SELECT name FROM sqlite_master WHERE type = 'index' AND (name = @p0 COLLATE NOCASE OR name = @p1 COLLATE NOCASE)", ix, ix & "__on__" & If(table, ""))
                    If candidates.Count = 0 Then
                        If ifExists Then Continue For
                        Throw New SqlFailure("Cannot drop the index '" & ix & "', because it does not exist or you do not have permission.", 3701)
                    End If
                    s.Run_Logged("DROP INDEX " & Q(CStr(candidates(candidates.Count - 1)(0))))
                Case Else
                    ' An unhandled DROP kind is reported as done for the whole statement, whereas
                    ' SQL Server would drop each object named.
                    Not_Run(s, st)
                    Return
            End Select
        Next
    End Sub

End Module
