' Part of the SQL Server stand-in (see Program.vb): one SqlSession per TDS connection. It runs
' T-SQL batches statement by statement against one SQLite file per database: control flow (IF,
' ELSE, BEGIN...END, WHILE), variables (DECLARE, SET, SELECT @v =; a table variable is a temporary
' table of its scope), ENABLE/DISABLE TRIGGER, USE, transactions, and each
' statement rewritten by Rewriter. CREATE PROCEDURE/FUNCTION/TRIGGER are kept by name in the
' table __objects of the database, and so are constraints SQLite cannot add afterwards. A kept
' procedure is run when called if every statement of its body runs here; else the call is
' answered as done with no rows.
Imports Mono.Data.Sqlite

Public Class SqlSession

    Public Property Database As String = "master"
    Public TransactionNumber As Integer
    Private ReadOnly m_Spid As Integer
    Private ReadOnly m_Conns As New Dictionary(Of String, SqliteConnection)(StringComparer.OrdinalIgnoreCase)
    Private m_TranDepth As Integer
    Private m_TranConn As SqliteConnection
    Private m_NoCount As Boolean
    Private m_FmtOnly As Boolean
    Private m_BrowseInfo As Boolean
    Private m_Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The declared types of the variables of the running scope: a SET converts to them.</summary>
    Private m_Types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private m_LastRowCount As Long
    Private m_BulkTable As String
    Private ReadOnly m_CatalogCache As New Dictionary(Of String, String)

    Private Class ReturnSignal
        Inherits Exception
        Public Value As Object
    End Class

    ''' <summary>What a procedure run hands back: its parameters in order, their last values, its RETURN value.</summary>
    Private Class ProcResult
        Public Names As New List(Of String)
        Public Finals As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public ReturnValue As Integer
    End Class

    ''' <summary>How many statements (and calls) were answered as done without running, this session.</summary>
    Private m_NotRun As Integer

    Public Sub Not_Run(text As String)
        m_NotRun += 1
        Program.Log(m_Spid, "  not run", text)
    End Sub

    Public Sub New(spid As Integer)
        m_Spid = spid
    End Sub

    Public ReadOnly Property Spid As Integer
        Get
            Return m_Spid
        End Get
    End Property

    ' ---------------------------------------------------------------- databases

    Public Shared Function Database_File(name As String) As String
        Return Path.Combine(Program.DataFolder, name.ToLowerInvariant() & ".sqlite")
    End Function

    Public Shared Function Database_Exists(name As String) As Boolean
        Return name.Equals("master", StringComparison.OrdinalIgnoreCase) OrElse File.Exists(Database_File(name))
    End Function

    Private m_LoginDatabase As String

    ''' <summary>What sp_reset_connection does for a pooled connection: options off, the login's database again.</summary>
    Public Sub Reset_Connection()
        ' sp_reset_connection on SQL Server also drops the connection's temporary tables and
        ' restores every SET option. This one resets only NOCOUNT, FMTONLY and NO_BROWSETABLE,
        ' rolls back an open transaction while ignoring any error from that, and returns to the
        ' login database. The connection's temporary tables stay in place.
        m_NoCount = False
        m_FmtOnly = False
        m_BrowseInfo = False
        If m_TranDepth > 0 Then
            Try
                Rollback_Transaction("connection reset")
            Catch
            End Try
        End If
        If m_LoginDatabase IsNot Nothing AndAlso Database_Exists(m_LoginDatabase) Then Use_Database(m_LoginDatabase)
        Program.Log(m_Spid, "reset", "pooled connection reset to " & Database)
    End Sub

    Public Sub Login_Database(name As String)
        Use_Database(name)
        m_LoginDatabase = Database
    End Sub

    Public Sub Use_Database(name As String)
        If Not Database_Exists(name) Then Throw New SqlFailure("Database '" & name & "' does not exist. Make sure that the name is entered correctly.", 911)
        Database = Canonical_Name(name)
        Conn()
    End Sub

    ''' <summary>A database's name as it was created (files are named in lower case); master keeps them in __databases.</summary>
    Public Function Canonical_Name(name As String) As String
        Dim m As SqliteConnection = Conn_For("master")
        Raw(m, "CREATE TABLE IF NOT EXISTS __databases (name TEXT PRIMARY KEY COLLATE NOCASE)")
        Dim rows = Query(m, "SELECT name FROM __databases WHERE name = @p0", name)
        Return If(rows.Count > 0, CStr(rows(0)(0)), name)
    End Function

    Public Function Conn() As SqliteConnection
        Return Conn_For(Database)
    End Function

    ' A database dropped (and perhaps made again) by one session: the others reopen its file.
    Private Shared ReadOnly m_Generation As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly m_OpenedGeneration As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)

    Private Function Conn_For(db As String, Optional create As Boolean = False) As SqliteConnection
        Dim c As SqliteConnection = Nothing
        Dim gen As Integer = m_Generation.GetOrAdd(db, 0)
        If m_Conns.TryGetValue(db, c) Then
            If m_OpenedGeneration(db) = gen Then Return c
            Forget(db)
        End If
        If Not create AndAlso Not Database_Exists(db) Then Throw New SqlFailure("Database '" & db & "' does not exist. Make sure that the name is entered correctly.", 911)
        m_OpenedGeneration(db) = gen
        c = New SqliteConnection("Data Source=" & Database_File(db) & ";Version=3;BinaryGUID=False;Journal Mode=WAL;Default Timeout=30;")
        c.Open()
        Raw(c, "PRAGMA busy_timeout=20000")
        Raw(c, "CREATE TABLE IF NOT EXISTS __objects (name TEXT PRIMARY KEY COLLATE NOCASE, type TEXT, parent TEXT COLLATE NOCASE, definition TEXT, extra TEXT)")
        m_Conns(db) = c
        Return c
    End Function

    Private Shared Sub Raw(c As SqliteConnection, sql As String, ParamArray args As Object())
        Using cmd As New SqliteCommand(sql, c)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.Add(New SqliteParameter("@p" & i, Values.To_Storage(args(i))))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Query(c As SqliteConnection, sql As String, ParamArray args As Object()) As List(Of Object())
        Dim rows As New List(Of Object())
        Using cmd As New SqliteCommand(sql, c)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.Add(New SqliteParameter("@p" & i, Values.To_Storage(args(i))))
            Next
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                While rd.Read()
                    Dim r(rd.FieldCount - 1) As Object
                    For i As Integer = 0 To rd.FieldCount - 1
                        r(i) = Safe_Value(rd, i)
                    Next
                    rows.Add(r)
                End While
            End Using
        End Using
        Return rows
    End Function

    Private Shared Function Safe_Value(rd As SqliteDataReader, i As Integer) As Object
        Try
            Return rd.GetValue(i)
        Catch ex As Exception
            Try
                Return rd.GetString(i)
            Catch ex2 As Exception
                Return DBNull.Value
            End Try
        End Try
    End Function

    Public Sub Close()
        For Each c In m_Conns.Values
            Try
                c.Close()
            Catch
            End Try
        Next
        m_Conns.Clear()
    End Sub

    ''' <summary>Closes this session's connections to a database (before it is dropped).</summary>
    Private Sub Forget(db As String)
        Dim c As SqliteConnection = Nothing
        If m_Conns.TryGetValue(db, c) Then
            c.Close()
            m_Conns.Remove(db)
        End If
    End Sub

    Public Sub Bump_Objects()
        Dim v As Long = Convert.ToInt64(Query(Conn(), "PRAGMA user_version")(0)(0))
        Raw(Conn(), "PRAGMA user_version=" & (v + 1))
    End Sub

    ' ---------------------------------------------------------------- transactions

    Public Sub Begin_Transaction(why As String)
        If m_TranDepth = 0 Then
            ' BEGIN IMMEDIATE takes SQLite's write lock on the whole database file at once. A
            ' second session that begins a transaction or writes to the same database waits, up to
            ' the busy timeout, until this one commits or rolls back. SQL Server would lock only
            ' the rows and pages touched.
            Raw(Conn(), "BEGIN IMMEDIATE")
            ' The transaction lives on the connection of the database that is current at the
            ' outermost BEGIN. Statements run after a USE go to another connection outside it,
            ' while COMMIT and ROLLBACK are sent to this one. A SQL Server transaction covers
            ' every database the session touches.
            m_TranConn = Conn()
            TransactionNumber += 1
        End If
        m_TranDepth += 1
        Program.Log(m_Spid, "transaction", why & " (depth " & m_TranDepth & ")")
    End Sub

    Public Sub Commit_Transaction(why As String)
        If m_TranDepth = 0 Then Throw New SqlFailure("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902)
        m_TranDepth -= 1
        If m_TranDepth = 0 Then Raw(m_TranConn, "COMMIT")
        Program.Log(m_Spid, "transaction", why & " (depth " & m_TranDepth & ")")
    End Sub

    Public Sub Rollback_Transaction(why As String)
        If m_TranDepth = 0 Then Throw New SqlFailure("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3903)
        m_TranDepth = 0
        Raw(m_TranConn, "ROLLBACK")
        m_CatalogCache.Clear()
        Program.Log(m_Spid, "transaction", why)
    End Sub

    ' ---------------------------------------------------------------- entry points

    ''' <summary>Runs a batch. pParams are the sp_executesql parameters (name with @), or Nothing.</summary>
    Public Sub Execute_Batch(text As String, pParams As Dictionary(Of String, Object), outs As List(Of Outcome), kind As String)
        m_Vars = If(pParams, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
        Dim logText As String = kind & ": " & text.Trim()
        If pParams IsNot Nothing AndAlso pParams.Count > 0 Then
            logText &= vbLf & "    params: " & String.Join(", ", pParams.Select(Function(kv) kv.Key & "=" & Values.To_Log(kv.Value)))
        End If
        Program.Log(m_Spid, "[" & Database & "] received", logText)
        Dim toks As List(Of Tok) = Lexer.Tokenize(text)
        ' a batch that begins with a name, not a statement word, calls that procedure
        If toks.Count > 0 AndAlso toks(0).IsName AndAlso Not (toks(0).Kind = TK.Word AndAlso StartWords.Contains(toks(0).Up)) Then toks.Insert(0, New Tok(TK.Word, "EXEC"))
        Dim i As Integer = 0
        Dim options As Boolean() = {m_NoCount, m_FmtOnly, m_BrowseInfo}
        Try
            Exec_Range(toks, i, toks.Count, outs)
        Catch ex As ReturnSignal
        Finally
            ' SET options set inside sp_executesql are put back when it returns
            If kind = "sp_executesql" Then
                m_NoCount = options(0)
                m_FmtOnly = options(1)
                m_BrowseInfo = options(2)
            End If
            ' the batch's table variables end with it
            For Each v In m_Vars.Values.OfType(Of Tok)()
                Raw(Conn(), "DROP TABLE IF EXISTS temp." & Q(v.Text))
            Next
        End Try
    End Sub

    Public Function Execute_Rpc(procName As String, pars As List(Of RpcParam), outs As List(Of Outcome)) As Integer
        Dim name As String = Plain_Name(procName)
        Select Case name.ToLowerInvariant()
            Case "sp_executesql"
                Dim stmt As String = If(pars.Count > 0, Values.To_Text(pars(0).Value), "")
                Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For k As Integer = 2 To pars.Count - 1
                    d(pars(k).Name) = pars(k).Value
                Next
                Execute_Batch(stmt, d, outs, "sp_executesql")
                For k As Integer = 2 To pars.Count - 1
                    If pars(k).IsOutput AndAlso m_Vars.ContainsKey(pars(k).Name) Then pars(k).Value = m_Vars(pars(k).Name)
                Next
                Return 0
        End Select
        Dim text As String = "rpc " & procName & " " & String.Join(", ", pars.Select(Function(p) p.Name & "=" & Values.To_Log(p.Value) & If(p.IsOutput, " OUTPUT", "")))
        Program.Log(m_Spid, "[" & Database & "] received", text)
        Dim r As ProcResult = Call_Procedure(name, pars.Select(Function(p) p.Value).ToList(), outs, pars.Select(Function(p) p.Name).ToList())
        If r Is Nothing Then Return 0
        For k As Integer = 0 To pars.Count - 1
            Dim target As String = If(String.IsNullOrEmpty(pars(k).Name), If(k < r.Names.Count, r.Names(k), ""), pars(k).Name)
            If pars(k).IsOutput AndAlso r.Finals.ContainsKey(target) Then pars(k).Value = r.Finals(target)
        Next
        Return r.ReturnValue
    End Function

    ''' <summary>A stored procedure call: system procedures the code uses run, and kept procedures whose
    ''' body runs here. Gives the procedure's result, or Nothing when it was answered as done.</summary>
    Private Function Call_Procedure(name As String, args As List(Of Object), outs As List(Of Outcome), names As List(Of String)) As ProcResult
        Select Case name.ToLowerInvariant()
            Case "sp_tablecollations_100", "sp_tablecollations_90", "sp_tablecollations"
                Dim tbl As String = Last_Part(Values.To_Text(args(0)))
                Program.Log(m_Spid, "  ran", name & " for " & tbl)
                outs.Add(Table_Collations(tbl))
            Case "sp_rename"
                Dim oldName As String = Values.To_Text(args(0)).Replace("[", "").Replace("]", "")
                Dim newName As String = Values.To_Text(args(1)).Replace("[", "").Replace("]", "")
                Dim kind As String = If(args.Count > 2 AndAlso Not SqlFunctions.IsNull(args(2)), Values.To_Text(args(2)).ToUpperInvariant(), "")
                Dim parts As String() = oldName.Split("."c)
                If kind = "COLUMN" Then
                    Dim tbl As String = parts(parts.Length - 2), col As String = parts(parts.Length - 1)
                    Run_Logged("ALTER TABLE " & Q(tbl) & " RENAME COLUMN " & Q(col) & " TO " & Q(newName))
                ElseIf kind = "INDEX" OrElse kind = "OBJECT" AndAlso Object_Type(parts(parts.Length - 1)) <> "" Then
                    Raw(Conn(), "UPDATE __objects SET name = @p0 WHERE name = @p1", newName, parts(parts.Length - 1))
                    Bump_Objects()
                    Program.Log(m_Spid, "  kept", "sp_rename of object " & oldName & " to " & newName)
                Else
                    Run_Logged("ALTER TABLE " & Q(parts(parts.Length - 1)) & " RENAME TO " & Q(newName))
                End If
            Case Else
                Dim t As String = Object_Type(name)
                If t = "P" Then
                    Dim r As ProcResult = Run_Procedure(name, args, names, outs)
                    If r IsNot Nothing Then Return r
                End If
                ' A procedure that is not in __objects, or is kept but cannot run, is answered as
                ' done with no rows. Through the callers it also gets RETURN value 0. SQL Server
                ' would raise error 2812 for a procedure that does not exist.
                Not_Run("procedure " & name & If(t = "", " (no such procedure here)", " (kept by name, its body does not run here)") & "; answered as done")
        End Select
        Return Nothing
    End Function

    ''' <summary>Runs a kept procedure: its @parameters (before AS) bound to the arguments by position
    ''' or name, then its body. Its results go to outs only if every statement ran; else Nothing.</summary>
    Private Function Run_Procedure(name As String, args As List(Of Object), names As List(Of String), outs As List(Of Outcome)) As ProcResult
        Dim st As List(Of Tok) = Lexer.Tokenize(CStr(Query(Conn(), "SELECT definition FROM __objects WHERE name = @p0", name)(0)(0)))
        Dim j As Integer = 0
        While j < st.Count AndAlso Not st(j).Kw("PROC", "PROCEDURE")
            j += 1
        End While
        j += 1
        Lexer.Object_Name(st, j)
        Dim asIdx As Integer = Top_Level_Index(st, "AS", j)
        If asIdx < 0 Then Return Nothing
        Dim ps As List(Of Tok) = st.GetRange(j, asIdx - j)
        Dim w As Integer = Top_Level_Index(ps, "WITH")
        If w >= 0 Then ps = ps.GetRange(0, w)
        If ps.Count >= 2 AndAlso ps(0).IsOp("(") AndAlso ps(ps.Count - 1).IsOp(")") Then ps = ps.GetRange(1, ps.Count - 2)
        Dim r As New ProcResult
        Dim vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim saved = m_Vars, savedNoCount As Boolean = m_NoCount, notRunBefore As Integer = m_NotRun, savedTypes = m_Types
        Dim temps As List(Of Object()) = Query(Conn(), "SELECT name FROM sqlite_temp_master WHERE type = 'table'")
        Dim mine As New List(Of Outcome)
        Dim ran As Boolean = True
        Try
            ' @name [AS] type [= default] [OUTPUT | OUT | READONLY]
            For Each item In Rewriter.Split_Args(ps, 0, ps.Count)
                If item.Count = 0 OrElse item(0).Kind <> TK.Var Then Continue For
                Dim e As Integer = 1
                While e < item.Count AndAlso Not item(e).IsOp("=") AndAlso Not item(e).Kw("OUTPUT", "OUT", "READONLY")
                    e += 1
                End While
                Dim pn As String = item(0).Text
                r.Names.Add(pn)
                types(pn) = Lexer.Emit(item.GetRange(1, e - 1).Where(Function(x) Not x.Kw("AS")))
                ' A parameter with no default and no argument stays NULL, and the body still runs.
                ' SQL Server refuses such a call with error 201, saying the parameter was expected
                ' but not supplied.
                vars(pn) = DBNull.Value
                If e < item.Count AndAlso item(e).IsOp("=") Then
                    Dim d As Integer = e + 1
                    While d < item.Count AndAlso Not item(d).Kw("OUTPUT", "OUT", "READONLY")
                        d += 1
                    End While
                    vars(pn) = Eval(item.GetRange(e + 1, d - e - 1))
                End If
            Next
            For a As Integer = 0 To args.Count - 1
                Dim target As String = If(names IsNot Nothing AndAlso a < names.Count AndAlso Not String.IsNullOrEmpty(names(a)), names(a), If(a < r.Names.Count, r.Names(a), ""))
                ' A named argument whose name is not a parameter also gets error 8144 here. SQL
                ' Server reports error 8145 instead, saying the name is not a parameter of the
                ' procedure.
                If Not vars.ContainsKey(target) Then Throw New SqlFailure("Procedure or function " & name & " has too many arguments specified.", 8144)
                Dim v As Object = args(a)
                ' An argument that cannot be converted to the parameter's declared type is kept
                ' unconverted. SQL Server fails the call with a conversion error.
                Try
                    v = SqlFunctions.Convert_To(types(target), v, DBNull.Value)
                Catch
                End Try
                vars(target) = v
            Next
            Program.Log(m_Spid, "  run", "procedure " & name & " " & String.Join(", ", r.Names.Select(Function(n) n & "=" & Values.To_Log(vars(n)))))
            m_Vars = vars
            m_Types = types
            Dim i As Integer = asIdx + 1
            Try
                Exec_Range(st, i, st.Count, mine)
            Catch ex As ReturnSignal
                If ex.Value IsNot Nothing AndAlso Not SqlFunctions.IsNull(ex.Value) Then r.ReturnValue = CInt(Values.To_Long(ex.Value))
            End Try
        Catch ex As SqlFailure When ex.Message.Contains("stand-in")
            Program.Log(m_Spid, "  error", ex.Message)
            ran = False
        Finally
            For Each k As String In vars.Keys
                r.Finals(k) = vars(k)
            Next
            m_Vars = saved
            m_Types = savedTypes
            m_NoCount = savedNoCount
            ' temporary tables made by the procedure end with it (SQLite's own sqlite_sequence stays)
            For Each t In Query(Conn(), "SELECT name FROM sqlite_temp_master WHERE type = 'table' AND name <> 'sqlite_sequence'")
                If Not temps.Any(Function(x) CStr(x(0)) = CStr(t(0))) Then Raw(Conn(), "DROP TABLE temp." & Q(CStr(t(0))))
            Next
        End Try
        If Not ran OrElse m_NotRun > notRunBefore Then Return Nothing
        outs.AddRange(mine)
        Program.Log(m_Spid, "  ran", "procedure " & name & ", return " & r.ReturnValue)
        Return r
    End Function

    Private Function Table_Collations(tbl As String) As Outcome
        Dim rs As New ResultSet
        rs.Columns.Add(New ColumnInfo("colid", "int"))
        rs.Columns.Add(New ColumnInfo("name", "nvarchar"))
        rs.Columns.Add(New ColumnInfo("tds_collation", "varbinary"))
        rs.Columns.Add(New ColumnInfo("collation", "nvarchar"))
        Dim k As Integer = 1
        For Each r In Query(Conn(), "SELECT name FROM pragma_table_info(@p0)", tbl)
            ' Every column gets NULL for tds_collation and collation. SQL Server's
            ' sp_tablecollations returns the collation of each character column.
            rs.Rows.Add(New Object() {k, r(0), DBNull.Value, DBNull.Value})
            k += 1
        Next
        Return New Outcome With {.Result = rs, .RowCount = rs.Rows.Count}
    End Function

    Public Function Bulk_Insert(cols As List(Of ColumnInfo), rows As List(Of Object())) As Integer
        If m_BulkTable Is Nothing Then Throw New SqlFailure("Bulk load data came without an INSERT BULK statement.")
        Dim own As Boolean = m_TranDepth = 0
        If own Then Raw(Conn(), "BEGIN IMMEDIATE")
        Try
            For Each r As Object() In rows
                ' a null takes the column's default, as bulk loads do unless told to keep nulls
                Dim ks As List(Of Integer) = Enumerable.Range(0, cols.Count).Where(Function(k) Not SqlFunctions.IsNull(r(k))).ToList()
                Raw(Conn(), "INSERT INTO " & Q(m_BulkTable) & If(ks.Count = 0, " DEFAULT VALUES", " (" & String.Join(", ", ks.Select(Function(k) Q(cols(k).Name))) & ") VALUES (" &
                    String.Join(", ", ks.Select(Function(k) "@p" & ks.IndexOf(k))) & ")"), ks.Select(Function(k) r(k)).ToArray())
            Next
            If own Then Raw(Conn(), "COMMIT")
        Catch
            If own Then Raw(Conn(), "ROLLBACK")
            Throw
        End Try
        Program.Log(m_Spid, "  ran", "bulk load of " & rows.Count & " rows into " & m_BulkTable & " (" & String.Join(", ", cols.Select(Function(c) c.Name)) & ")")
        m_BulkTable = Nothing
        Return rows.Count
    End Function

    ' ---------------------------------------------------------------- control flow

    Private Shared ReadOnly StartWords As New HashSet(Of String)(New String() {"SELECT", "INSERT", "UPDATE", "DELETE", "SET", "CREATE", "DROP", "ALTER",
        "DECLARE", "IF", "WHILE", "EXEC", "EXECUTE", "PRINT", "BEGIN", "COMMIT", "ROLLBACK", "USE", "TRUNCATE", "RETURN", "RAISERROR", "GRANT",
        "WITH", "MERGE", "GO", "DBCC", "CHECKPOINT", "DENY", "REVOKE", "SAVE", "THROW", "OPEN", "FETCH", "CLOSE", "DEALLOCATE", "BREAK", "CONTINUE", "WAITFOR", "RECONFIGURE", "ENABLE", "DISABLE"})

    Private Sub Exec_Range(toks As List(Of Tok), ByRef i As Integer, endIdx As Integer, outs As List(Of Outcome))
        While i < endIdx
            Dim t As Tok = toks(i)
            If t.IsOp(";") OrElse t.Kw("GO") Then
                i += 1
                Continue While
            End If
            If t.Kw("IF") Then
                i += 1
                Dim condEnd As Integer = Condition_End(toks, i, endIdx)
                Dim cond As Boolean = Eval_Condition(toks.GetRange(i, condEnd - i))
                i = condEnd
                Dim thenStart As Integer = i
                Dim thenEnd As Integer = Statement_Extent(toks, i, endIdx)
                Dim j As Integer = thenEnd
                While j < endIdx AndAlso toks(j).IsOp(";")
                    j += 1
                End While
                Dim elseStart As Integer = -1, elseEnd As Integer = -1
                If j < endIdx AndAlso toks(j).Kw("ELSE") Then
                    elseStart = j + 1
                    elseEnd = Statement_Extent(toks, elseStart, endIdx)
                    j = elseEnd
                Else
                    j = thenEnd
                End If
                If cond Then
                    Dim k As Integer = thenStart
                    Exec_Range(toks, k, thenEnd, outs)
                ElseIf elseStart >= 0 Then
                    Dim k As Integer = elseStart
                    Exec_Range(toks, k, elseEnd, outs)
                End If
                i = j
            ElseIf t.Kw("WHILE") Then
                i += 1
                Dim condEnd As Integer = Condition_End(toks, i, endIdx)
                Dim condToks As List(Of Tok) = toks.GetRange(i, condEnd - i)
                Dim bodyEnd As Integer = Statement_Extent(toks, condEnd, endIdx)
                Dim guard As Integer = 0
                ' The loop stops after 100000 passes even if its condition still holds, which SQL
                ' Server does not do. BREAK inside the body does not end it, so a loop that
                ' depends on BREAK runs until its condition turns false or the cap is reached.
                While Eval_Condition(condToks) AndAlso guard < 100000
                    Dim k As Integer = condEnd
                    Exec_Range(toks, k, bodyEnd, outs)
                    guard += 1
                End While
                i = bodyEnd
            ElseIf t.Kw("BEGIN") AndAlso i + 1 < endIdx AndAlso toks(i + 1).Kw("TRY") Then
                Dim tryEnd As Integer = Matching_End(toks, i)
                Dim catchStart As Integer = tryEnd + 2
                Dim catchEnd As Integer = catchStart
                If catchStart + 1 < endIdx AndAlso toks(catchStart).Kw("BEGIN") AndAlso toks(catchStart + 1).Kw("CATCH") Then
                    catchEnd = Matching_End(toks, catchStart)
                End If
                Try
                    Dim k As Integer = i + 2
                    Exec_Range(toks, k, tryEnd, outs)
                Catch ex As SqlFailure
                    Program.Log(m_Spid, "  caught", ex.Message)
                    Dim k As Integer = catchStart + 2
                    Exec_Range(toks, k, catchEnd, outs)
                End Try
                i = If(catchEnd > catchStart, catchEnd + 2, tryEnd + 2)
            ElseIf t.Kw("BEGIN") AndAlso Not (i + 1 < endIdx AndAlso toks(i + 1).Kw("TRAN", "TRANSACTION", "DISTRIBUTED")) Then
                Dim e As Integer = Matching_End(toks, i)
                Dim k As Integer = i + 1
                Exec_Range(toks, k, e, outs)
                i = e + 1
            ElseIf t.Kw("RETURN") Then
                Dim sig As New ReturnSignal()
                If i + 1 < endIdx AndAlso Not toks(i + 1).IsOp(";") AndAlso Not toks(i + 1).Kw("END", "ELSE") AndAlso
                   Not (toks(i + 1).Kind = TK.Word AndAlso StartWords.Contains(toks(i + 1).Up)) Then
                    sig.Value = Eval(toks.GetRange(i + 1, Statement_End(toks, i, endIdx) - i - 1))
                End If
                Throw sig
            ElseIf t.Kw("BREAK", "CONTINUE") Then
                i += 1
            Else
                Dim e As Integer = Statement_End(toks, i, endIdx)
                Exec_Statement(toks.GetRange(i, e - i), outs)
                i = e
            End If
        End While
    End Sub

    ''' <summary>Index of the END that closes the BEGIN (or CASE) at i.</summary>
    Private Shared Function Matching_End(toks As List(Of Tok), i As Integer) As Integer
        Dim depth As Integer = 0
        For j As Integer = i To toks.Count - 1
            Dim t As Tok = toks(j)
            If t.Kw("BEGIN") AndAlso Not (j + 1 < toks.Count AndAlso toks(j + 1).Kw("TRAN", "TRANSACTION", "DISTRIBUTED")) Then
                depth += 1
            ElseIf t.Kw("CASE") Then
                depth += 1
            ElseIf t.Kw("END") Then
                depth -= 1
                If depth = 0 Then Return j
            End If
        Next
        Throw New SqlFailure("Incorrect syntax: BEGIN without END.", 102)
    End Function

    Private Function Condition_End(toks As List(Of Tok), i As Integer, endIdx As Integer) As Integer
        Dim depth As Integer = 0
        For j As Integer = i To endIdx - 1
            Dim t As Tok = toks(j)
            If t.IsOp("(") Then
                depth += 1
            ElseIf t.IsOp(")") Then
                depth -= 1
            ElseIf depth = 0 AndAlso j > i AndAlso t.Kind = TK.Word AndAlso StartWords.Contains(t.Up) Then
                Return j
            End If
        Next
        Return endIdx
    End Function

    ''' <summary>End (exclusive) of the statement or block starting at i, an IF with its ELSE included.</summary>
    Private Function Statement_Extent(toks As List(Of Tok), i As Integer, endIdx As Integer) As Integer
        While i < endIdx AndAlso toks(i).IsOp(";")
            i += 1
        End While
        If i >= endIdx Then Return endIdx
        Dim t As Tok = toks(i)
        If t.Kw("BEGIN") AndAlso Not (i + 1 < endIdx AndAlso toks(i + 1).Kw("TRAN", "TRANSACTION", "DISTRIBUTED")) Then
            Dim e As Integer = Matching_End(toks, i) + 1
            If t.Kw("BEGIN") AndAlso i + 1 < endIdx AndAlso toks(i + 1).Kw("TRY") Then
                e += 1
                If e + 1 < endIdx AndAlso toks(e).Kw("BEGIN") AndAlso toks(e + 1).Kw("CATCH") Then e = Matching_End(toks, e) + 2
            End If
            Return e
        End If
        If t.Kw("IF") OrElse t.Kw("WHILE") Then
            Dim c As Integer = Condition_End(toks, i + 1, endIdx)
            Dim e As Integer = Statement_Extent(toks, c, endIdx)
            If t.Kw("IF") Then
                Dim j As Integer = e
                While j < endIdx AndAlso toks(j).IsOp(";")
                    j += 1
                End While
                If j < endIdx AndAlso toks(j).Kw("ELSE") Then e = Statement_Extent(toks, j + 1, endIdx)
            End If
            Return e
        End If
        Return Statement_End(toks, i, endIdx)
    End Function

    ''' <summary>End (exclusive) of the single statement starting at i.</summary>
    Private Function Statement_End(toks As List(Of Tok), i As Integer, endIdx As Integer) As Integer
        Dim first As String = toks(i).Up
        If first = "CREATE" OrElse first = "ALTER" Then
            Dim k As Integer = i + 1
            If k + 1 < endIdx AndAlso toks(k).Kw("OR") Then k += 2
            If k < endIdx AndAlso toks(k).Kw("PROC", "PROCEDURE", "FUNCTION", "TRIGGER", "VIEW") Then Return endIdx
        End If
        Dim depth As Integer = 0, caseDepth As Integer = 0
        Dim seenValues As Boolean = False, seenSet As Boolean = False, seenMain As Boolean = False, seenVerb As Boolean = False, withInsert As Boolean = False
        For j As Integer = i + 1 To endIdx - 1
            Dim t As Tok = toks(j)
            If t.IsOp("(") Then depth += 1 : Continue For
            If t.IsOp(")") Then depth -= 1 : Continue For
            If depth > 0 Then Continue For
            If t.IsOp(";") Then Return j
            If t.Kind <> TK.Word Then Continue For
            Dim prev As String = If(toks(j - 1).Kind = TK.Word, toks(j - 1).Up, toks(j - 1).Text)
            Select Case t.Up
                Case "CASE" : caseDepth += 1 : Continue For
                Case "END"
                    If caseDepth > 0 Then caseDepth -= 1 : Continue For
                    Return j
                Case "ELSE"
                    If caseDepth > 0 Then Continue For
                    Return j
                Case "VALUES" : seenValues = True : Continue For
            End Select
            If Not StartWords.Contains(t.Up) Then Continue For
            Dim cont As Boolean = False
            Select Case t.Up
                Case "SELECT"
                    cont = prev = "UNION" OrElse prev = "ALL" OrElse prev = "EXCEPT" OrElse prev = "INTERSECT" OrElse
                        (first = "INSERT" AndAlso Not seenValues AndAlso Not seenMain) OrElse (first = "WITH" AndAlso Not seenMain) OrElse
                        (first = "DECLARE" AndAlso prev = "FOR") OrElse (withInsert AndAlso Not seenValues)
                    ' INSERT ... SELECT ...: a later SELECT (not of a UNION) is the next statement
                    If first = "WITH" OrElse first = "INSERT" Then seenMain = True
                    withInsert = False
                Case "INSERT", "UPDATE", "DELETE"
                    cont = prev = "ON" OrElse prev = "FOR" OrElse prev = "AFTER" OrElse prev = "," OrElse prev = "THEN" OrElse prev = "OF" OrElse
                        (first = "WITH" AndAlso Not seenMain) OrElse prev = "GRANT"
                    ' WITH ... INSERT INTO t SELECT ...: the SELECT belongs to it
                    withInsert = first = "WITH" AndAlso Not seenMain AndAlso t.Up = "INSERT"
                    If first = "WITH" Then seenMain = True
                Case "SET"
                    cont = (first = "UPDATE" AndAlso Not seenSet) OrElse prev = "DELETE" OrElse prev = "UPDATE" OrElse first = "MERGE" OrElse first = "ALTER" OrElse
                        (first = "WITH" AndAlso seenMain AndAlso Not seenSet)
                    seenSet = True
                Case "DROP", "ALTER"
                    ' ALTER TABLE t DROP COLUMN / ALTER COLUMN: one verb per ALTER TABLE
                    cont = first = "ALTER" AndAlso toks(i + 1).Kw("TABLE") AndAlso Not seenVerb
                    seenVerb = True
                Case "EXEC", "EXECUTE"
                    cont = first = "INSERT" OrElse prev = "GRANT" OrElse prev = "DENY" OrElse prev = "REVOKE" OrElse prev = ","
                Case "WITH"
                    cont = Not (j + 2 < endIdx AndAlso toks(j + 1).IsName AndAlso (toks(j + 2).Kw("AS") OrElse toks(j + 2).IsOp("(")) AndAlso Not toks(j + 1).Kw("CHECK", "NOCHECK"))
                Case "IF"
                    cont = prev = "TABLE" OrElse prev = "VIEW" OrElse prev = "PROCEDURE" OrElse prev = "PROC" OrElse prev = "FUNCTION" OrElse prev = "INDEX" OrElse prev = "TRIGGER" OrElse prev = "DATABASE"
                Case "CLOSE", "OPEN", "ENABLE", "DISABLE"
                    cont = first = "ALTER" OrElse prev = "SET"
                Case "BEGIN", "COMMIT", "ROLLBACK", "SAVE"
                    cont = prev = "WITH"
            End Select
            If Not cont Then Return j
        Next
        Return endIdx
    End Function

    Private Function Eval_Condition(cond As List(Of Tok)) As Boolean
        cond = Table_Vars(cond)
        Dim rw As New Rewriter(Me)
        Dim sql As String = "SELECT CASE WHEN (" & rw.Rewrite(cond) & ") THEN 1 ELSE 0 END"
        Dim o As Outcome = Run_Sqlite(sql, rw, True)
        Dim v As Object = o.Result.Rows(0)(0)
        Dim result As Boolean = Not SqlFunctions.IsNull(v) AndAlso Values.To_Long(v) = 1
        Program.Log(m_Spid, "  condition", Lexer.Emit(cond) & " -> " & result)
        Return result
    End Function

    ' ---------------------------------------------------------------- variables

    Public Function Has_Var(name As String) As Boolean
        Return m_Vars.ContainsKey(name)
    End Function

    Public Function Get_Var(name As String) As Object
        Dim v As Object = Nothing
        If Not m_Vars.TryGetValue(name, v) Then Throw New SqlFailure("Must declare the scalar variable """ & name & """.", 137)
        Return v
    End Function

    Public ReadOnly Property LastRowCount As Long
        Get
            Return m_LastRowCount
        End Get
    End Property

    Public ReadOnly Property TranCount As Integer
        Get
            Return m_TranDepth
        End Get
    End Property

    ''' <summary>Value of an expression, evaluated by SQLite.</summary>
    Private Function Eval(expr As List(Of Tok)) As Object
        If expr.Count = 0 Then Return DBNull.Value
        expr = Table_Vars(expr)
        If expr.Count = 1 AndAlso expr(0).Kind = TK.Str Then Return expr(0).Text
        If expr.Count = 1 AndAlso expr(0).Kind = TK.Var AndAlso Not expr(0).Text.StartsWith("@@") Then Return Get_Var(expr(0).Text)
        Dim rw As New Rewriter(Me)
        Dim o As Outcome = Run_Sqlite("SELECT " & rw.Rewrite(expr), rw, True)
        If o.Result.Rows.Count = 0 Then Return DBNull.Value
        Return o.Result.Rows(0)(0)
    End Function

    ' ---------------------------------------------------------------- statements

    ''' <summary>The tokens with each table variable of this scope (DECLARE @t TABLE) as its temporary table.</summary>
    Private Function Table_Vars(toks As List(Of Tok)) As List(Of Tok)
        Return toks.Select(Function(x) If(x.Kind = TK.Var AndAlso m_Vars.ContainsKey(x.Text) AndAlso TypeOf m_Vars(x.Text) Is Tok, CType(m_Vars(x.Text), Tok), x)).ToList()
    End Function

    Private Sub Exec_Statement(st As List(Of Tok), outs As List(Of Outcome))
        If st.Count = 0 Then Return
        st = Table_Vars(st)
        Dim text As String = Lexer.Emit(st)
        Try
            Dispatch(st, outs)
        Catch ex As SqlFailure
            Program.Log(m_Spid, "  error", ex.Message & " <- " & text)
            Throw
        Catch ex As SqliteException
            Dim m As String = ex.Message.Replace(vbCr, " ").Replace(vbLf, " ")
            If Beyond_Sqlite(m) Then
                ' a statement the stand-in cannot run after rewriting is answered as done, with no rows
                Not_Run("SQLite cannot run it (" & m & "); answered as done <- " & text)
                outs.Add(New Outcome)
                Return
            End If
            Program.Log(m_Spid, "  error", m & " <- " & text)
            Throw New SqlFailure(Sqlite_Message(ex), Sqlite_Number(m))
        Catch ex As ReturnSignal
            Throw
        Catch ex As Exception
            Program.Log(m_Spid, "  error", ex.ToString() & " <- " & text)
            Throw New SqlFailure(ex.Message, 50000)
        End Try
    End Sub

    ''' <summary>True for T-SQL that SQLite cannot follow (syntax, functions, objects kept without running).</summary>
    Private Function Beyond_Sqlite(m As String) As Boolean
        If m.Contains("syntax error") OrElse m.Contains("no such function") OrElse m.Contains("unrecognized token") OrElse
           m.Contains("wrong number of arguments") OrElse m.Contains("not supported") OrElse m.Contains("misuse") Then Return True
        Dim p As Integer = m.IndexOf("no such table: ", StringComparison.Ordinal)
        If p >= 0 Then
            Dim name As String = m.Substring(p + 15).Trim()
            If name.Contains(".") Then name = name.Substring(name.LastIndexOf("."c) + 1)
            Dim t As String = Object_Type(name)
            Return t <> "" AndAlso t <> "U"
        End If
        Return False
    End Function

    Private Shared Function Sqlite_Number(m As String) As Integer
        ' Every UNIQUE failure becomes 2627. SQL Server gives 2627 for PRIMARY KEY and UNIQUE
        ' constraints but 2601 for a unique index, so code that tests for 2601 never sees it here.
        If m.Contains("UNIQUE constraint failed") Then Return 2627
        If m.Contains("NOT NULL constraint failed") Then Return 515
        If m.Contains("no such table") Then Return 208
        If m.Contains("no such column") Then Return 207
        If m.Contains("already exists") Then Return 2714
        Return 50000
    End Function

    Private Shared Function Sqlite_Message(ex As SqliteException) As String
        Dim m As String = ex.Message.Replace(vbCr, " ").Replace(vbLf, " ").Replace("SQLite error", "").Trim()
        Dim After = Function(key As String) m.Substring(m.IndexOf(key, StringComparison.Ordinal) + key.Length).Trim()
        If m.Contains("no such table: ") Then Return "Invalid object name '" & After("no such table: ").Replace("main.", "") & "'."
        If m.Contains("no such column: ") Then Return "Invalid column name '" & After("no such column: ") & "'."
        If m.Contains("UNIQUE constraint failed: ") Then Return "Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key (" & After("UNIQUE constraint failed: ") & ")."
        If m.Contains("NOT NULL constraint failed: ") Then
            Dim tc As String() = After("NOT NULL constraint failed: ").Split("."c)
            Return "Cannot insert the value NULL into column '" & tc(tc.Length - 1) & "', table '" & tc(0) & "'; column does not allow nulls. INSERT fails."
        End If
        If m.Contains("already exists") Then Return "There is already an object with that name in the database. (" & m & ")"
        Return m
    End Function

    Private Sub Dispatch(st As List(Of Tok), outs As List(Of Outcome))
        Dim first As String = st(0).Up
        Dim second As String = If(st.Count > 1, st(1).Up, "")
        Select Case first
            Case "USE"
                Dim k As Integer = 1
                Dim db As String = Lexer.Object_Name(st, k)
                Use_Database(db)
                Program.Log(m_Spid, "  ran", "USE " & db)
            Case "SET"
                Exec_Set(st, outs)
            Case "DECLARE"
                Exec_Declare(st)
            Case "PRINT"
                ' PRINT goes only to the log, and no informational message reaches the client. SQL
                ' Server sends the text to the client.
                Program.Log(m_Spid, "  ran", "PRINT " & Values.To_Text(Eval(st.GetRange(1, st.Count - 1))))
            Case "BEGIN"
                Begin_Transaction("BEGIN TRANSACTION")
            Case "COMMIT"
                Commit_Transaction("COMMIT")
            Case "ROLLBACK"
                Rollback_Transaction("ROLLBACK")
            Case "SAVE"
                ' No savepoint is made. A ROLLBACK naming a savepoint, like any ROLLBACK here,
                ' ends the whole transaction, whereas SQL Server would roll back only to the
                ' savepoint and keep the transaction open.
                Program.Log(m_Spid, "  ran", "SAVE TRANSACTION (no effect)")
            Case "RAISERROR", "THROW"
                Dim msg As String = "Error raised by the batch."
                Dim k As Integer = If(st.Count > 1 AndAlso st(1).IsOp("("), 2, 1)
                If first = "THROW" Then k = 5
                If k < st.Count AndAlso st(k).Kind = TK.Str Then msg = st(k).Text
                If k < st.Count AndAlso st(k).Kind = TK.Var AndAlso Has_Var(st(k).Text) Then msg = Values.To_Text(Get_Var(st(k).Text))
                ' Severity, state and printf-style arguments are ignored: the message text is used
                ' as written, with number 50000. It is always thrown as an error, which goes to an
                ' enclosing BEGIN CATCH or out of the batch. In SQL Server, a RAISERROR of
                ' severity 10 or less is only an informational message that does not interrupt the
                ' code. SQL Server also fills %s and %d markers from the arguments.
                Throw New SqlFailure(msg, 50000)
            Case "EXEC", "EXECUTE"
                Exec_Exec(st, outs)
            Case "ENABLE", "DISABLE"
                ' ENABLE / DISABLE TRIGGER name | ALL ON table: kept with the trigger (a disabled one does not run)
                Dim k As Integer = 2
                Dim trg As String = Lexer.Object_Name(st, k)
                k += 1
                Run_Raw("UPDATE __objects SET extra = @p0 WHERE type = 'TR' AND (name = @p1 OR @p1 = 'ALL' COLLATE NOCASE AND parent = @p2)", If(first = "DISABLE", "disabled", ""), trg, Lexer.Object_Name(st, k))
                Bump_Objects()
                Program.Log(m_Spid, "  ran", Lexer.Emit(st))
                outs.Add(New Outcome)
            Case "CREATE", "ALTER", "DROP", "TRUNCATE"
                Ddl.Execute(Me, st, outs)
            ' Permissions, DBCC, cursor operations, MERGE and WAITFOR do nothing here and are
            ' counted as not run. A WAITFOR returns at once and a MERGE changes no rows, unlike on
            ' SQL Server. A kept procedure whose body reaches one of them is then answered as
            ' done, and its result sets are dropped.
            Case "GRANT", "DENY", "REVOKE", "DBCC", "CHECKPOINT", "OPEN", "FETCH", "CLOSE", "DEALLOCATE", "MERGE", "WAITFOR", "RECONFIGURE"
                Not_Run(Lexer.Emit(st) & " (answered as done)")
                outs.Add(New Outcome)
            Case "INSERT"
                If second = "BULK" Then
                    Dim k As Integer = 2
                    m_BulkTable = Lexer.Object_Name(st, k)
                    Program.Log(m_Spid, "  ran", "INSERT BULK into " & m_BulkTable & " (rows follow)")
                    outs.Add(New Outcome)
                Else
                    Exec_Dml(st, outs)
                End If
            Case "SELECT", "WITH", "UPDATE", "DELETE"
                Exec_Dml(st, outs)
            Case Else
                If st(0).IsName AndAlso st(0).Text.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) Then
                    Dim ex As New List(Of Tok) From {New Tok(TK.Word, "EXEC")}
                    ex.AddRange(st)
                    Exec_Exec(ex, outs)
                Else
                    Throw New SqlFailure("Incorrect syntax near '" & st(0).Text & "'.", 102)
                End If
        End Select
    End Sub

    Private Sub Exec_Set(st As List(Of Tok), outs As List(Of Outcome))
        If st.Count >= 3 AndAlso st(1).Kind = TK.Var Then
            ' SET @v = expr, or SET @v += expr
            Dim name As String = st(1).Text
            Get_Var(name)
            Dim expr As List(Of Tok) = st.GetRange(3, st.Count - 3)
            If st(2).Kind = TK.Op AndAlso st(2).Text.Length = 2 AndAlso st(2).Text.EndsWith("=") Then
                Dim e As New List(Of Tok) From {st(1), New Tok(TK.Op, st(2).Text.Substring(0, 1)), New Tok(TK.Op, "(")}
                e.AddRange(expr)
                e.Add(New Tok(TK.Op, ")"))
                expr = e
            End If
            m_Vars(name) = Eval(expr)
            If m_Types.ContainsKey(name) AndAlso Values.Column_From_Declared("", m_Types(name)).SqlType <> "" Then
                ' A value that does not convert to the variable's declared type is kept as
                ' evaluated, where SQL Server stops with a conversion error. No conversion is
                ' tried at all when Values.Column_From_Declared gives an empty SqlType for the
                ' declared type.
                Try
                    m_Vars(name) = SqlFunctions.Convert_To(m_Types(name), m_Vars(name), DBNull.Value)
                Catch
                End Try
            End If
            Program.Log(m_Spid, "  ran", "SET " & name & " = " & Values.To_Log(m_Vars(name)))
            Return
        End If
        Dim opt As String = If(st.Count > 1, st(1).Up, "")
        ' ON or OFF is read from the last token, and only NOCOUNT, FMTONLY and NO_BROWSETABLE
        ' change anything. Other options, such as XACT_ABORT, IDENTITY_INSERT, ROWCOUNT or
        ' TRANSACTION ISOLATION LEVEL, are logged and have no effect, unlike on SQL Server.
        Dim onOff As Boolean = st.Count > 0 AndAlso st(st.Count - 1).Kw("ON")
        Select Case opt
            Case "NOCOUNT" : m_NoCount = onOff
            Case "FMTONLY" : m_FmtOnly = onOff
            Case "NO_BROWSETABLE" : m_BrowseInfo = onOff
        End Select
        Program.Log(m_Spid, "  ran", Lexer.Emit(st) & If(opt = "NOCOUNT" OrElse opt = "FMTONLY" OrElse opt = "NO_BROWSETABLE", "", " (no effect here)"))
    End Sub

    Private Sub Exec_Declare(st As List(Of Tok))
        ' DECLARE @a type [= expr], @b type ...
        Dim i As Integer = 1
        While i < st.Count
            If st(i).Kind <> TK.Var Then
                i += 1
                Continue While
            End If
            Dim name As String = st(i).Text
            ' The variable is reset to NULL each time the DECLARE runs. In SQL Server, a DECLARE
            ' without a value inside a WHILE body does not reset the variable on later passes.
            ' Code that relies on the old value surviving works there but not here.
            m_Vars(name) = DBNull.Value
            Dim j As Integer = i + 1
            Dim depth As Integer = 0
            Dim eq As Integer = -1
            While j < st.Count
                If st(j).IsOp("(") Then depth += 1
                If st(j).IsOp(")") Then depth -= 1
                If depth = 0 AndAlso st(j).IsOp("=") AndAlso eq < 0 Then eq = j
                If depth = 0 AndAlso st(j).IsOp(",") Then Exit While
                j += 1
            End While
            If st(i + 1).Kw("CURSOR") Then Throw New SqlFailure("Cursors are not supported by the stand-in.")
            m_Types(name) = Lexer.Emit(st.GetRange(i + 1, If(eq > 0, eq, j) - i - 1).Where(Function(x) Not x.Kw("AS")))
            If st(i + 1).Kw("TABLE") Then
                ' DECLARE @t TABLE (...): a temporary table named from the variable, for this scope
                Dim tmp As New Tok(TK.Quoted, "#" & name & "_" & Threading.Interlocked.Increment(m_TvfCount))
                Dim ddl As New List(Of Tok) From {New Tok(TK.Word, "CREATE"), New Tok(TK.Word, "TABLE"), tmp}
                ddl.AddRange(st.GetRange(i + 2, j - i - 2))
                Exec_Statement(ddl, New List(Of Outcome))
                m_Vars(name) = tmp
            End If
            If eq > 0 Then m_Vars(name) = Eval(st.GetRange(eq + 1, j - eq - 1))
            Program.Log(m_Spid, "  ran", "DECLARE " & name & " = " & Values.To_Log(m_Vars(name)))
            i = j + 1
        End While
    End Sub

    Private Sub Exec_Exec(st As List(Of Tok), outs As List(Of Outcome))
        Dim k As Integer = 1
        ' EXEC @rc = proc ...
        Dim rcVar As String = Nothing
        If k + 1 < st.Count AndAlso st(k).Kind = TK.Var AndAlso st(k + 1).IsOp("=") Then
            rcVar = st(k).Text
            k += 2
        End If
        If k < st.Count AndAlso st(k).IsOp("(") Then
            ' EXEC ('dynamic sql') / EXEC (@sql)
            Dim inner As List(Of Tok) = st.GetRange(k + 1, st.Count - k - 2)
            Dim sql As String = Values.To_Text(Eval(inner))
            Dim saved = m_Vars
            Execute_Batch(sql, Nothing, outs, "dynamic sql")
            m_Vars = saved
            Return
        End If
        Dim name As String = Lexer.Object_Name(st, k)
        ' arguments: [@name =] value [OUTPUT], ...
        Dim args As New List(Of Object)
        Dim names As New List(Of String)
        Dim outVars As New Dictionary(Of Integer, String)
        While k < st.Count
            Dim e As Integer = k
            Dim depth As Integer = 0
            While e < st.Count AndAlso Not (depth = 0 AndAlso st(e).IsOp(","))
                If st(e).IsOp("(") Then depth += 1
                If st(e).IsOp(")") Then depth -= 1
                e += 1
            End While
            Dim a As List(Of Tok) = st.GetRange(k, e - k)
            Dim isOut As Boolean = a.Count > 0 AndAlso a(a.Count - 1).Kw("OUTPUT", "OUT")
            If isOut Then a.RemoveAt(a.Count - 1)
            Dim pname As String = Nothing
            If a.Count >= 2 AndAlso a(0).Kind = TK.Var AndAlso a(1).IsOp("=") Then
                pname = a(0).Text
                a = a.GetRange(2, a.Count - 2)
            End If
            If isOut AndAlso a.Count = 1 AndAlso a(0).Kind = TK.Var Then outVars(names.Count) = a(0).Text
            names.Add(pname)
            If a.Count = 1 AndAlso a(0).Kind = TK.Word AndAlso Not a(0).Kw("NULL", "DEFAULT") Then
                args.Add(a(0).Text)
            Else
                args.Add(If(a.Count = 0, DBNull.Value, Eval(a)))
            End If
            k = e + 1
        End While
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Dim d As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For p As Integer = 2 To args.Count - 1
                If names(p) IsNot Nothing Then d(names(p)) = args(p)
            Next
            Dim saved = m_Vars
            Execute_Batch(Values.To_Text(args(0)), d, outs, "sp_executesql")
            m_Vars = saved
            Return
        End If
        Program.Log(m_Spid, "  exec", name & " " & String.Join(", ", args.Select(Function(a) Values.To_Log(a))))
        Dim r As ProcResult = Call_Procedure(name, args, outs, names)
        If r IsNot Nothing Then
            For Each kv In outVars
                Dim target As String = If(names(kv.Key), If(kv.Key < r.Names.Count, r.Names(kv.Key), ""))
                If r.Finals.ContainsKey(target) Then m_Vars(kv.Value) = r.Finals(target)
            Next
        End If
        ' When the call was answered as done, the return code is 0 and OUTPUT variables keep their
        ' values, whatever the procedure would have returned on SQL Server.
        If rcVar IsNot Nothing Then m_Vars(rcVar) = If(r Is Nothing, 0L, CLng(r.ReturnValue))
        outs.Add(New Outcome)
    End Sub

    ''' <summary>SELECT, INSERT, UPDATE, DELETE (and WITH), with the kept table-valued functions it names in
    ''' FROM run first: each call becomes a temporary table of the function's rows for this statement.</summary>
    Private Sub Exec_Dml(st As List(Of Tok), outs As List(Of Outcome))
        Dim made As New List(Of String)
        Try
            Exec_Dml_Core(Table_Functions(st, made), outs)
        Finally
            For Each t As String In made
                Raw(Conn(), "DROP TABLE IF EXISTS temp." & Q(t))
            Next
        End Try
    End Sub

    Private m_TvfCount As Integer

    ''' <summary>The statement with each [dbo.]fn(args) after FROM, JOIN or a comma, where fn is a kept
    ''' table-valued function, replaced by a temporary table filled by the function's body.</summary>
    Private Function Table_Functions(st As List(Of Tok), made As List(Of String)) As List(Of Tok)
        Dim res As New List(Of Tok)(st)
        For i As Integer = res.Count - 2 To 1 Step -1
            If Not (res(i).IsName AndAlso res(i + 1).IsOp("(")) Then Continue For
            Dim s As Integer = i
            If s >= 2 AndAlso res(s - 1).IsOp(".") Then s -= 2
            If s < 1 OrElse Not (res(s - 1).Kw("FROM", "JOIN", "APPLY") OrElse res(s - 1).IsOp(",")) Then Continue For
            Dim t As String = Object_Type(res(i).Text)
            If t <> "TF" AndAlso t <> "IF" Then Continue For
            Dim close As Integer = Rewriter.Close_Paren(res, i + 1)
            Dim args As New List(Of Object)
            For Each a In Rewriter.Split_Args(res, i + 2, close)
                If a.Count > 0 Then args.Add(Eval(a))
            Next
            Dim tmp As String = "#tvf" & Threading.Interlocked.Increment(m_TvfCount)
            made.Add(tmp)
            Dim notRunBefore As Integer = m_NotRun
            Try
                Run_Table_Function(res(i).Text, args, tmp)
            Catch ex As SqlFailure When ex.Message.Contains("stand-in")
                Not_Run("function " & res(i).Text & ": " & ex.Message)
            End Try
            ' a body that does not run here leaves the call as it was (SQLite then cannot run the statement)
            If m_NotRun > notRunBefore Then Continue For
            res.RemoveRange(s, close - s + 1)
            res.Insert(s, New Tok(TK.Quoted, tmp))
            ' the search goes on before the call, which is now one token
            i = s
        Next
        Return res
    End Function

    ''' <summary>Runs a kept table-valued function into the temporary table tmp: RETURNS @t TABLE (...)
    ''' with a body that fills @t, or RETURNS TABLE AS RETURN (SELECT ...).</summary>
    ''' <summary>A kept function's definition, the index of its RETURNS, and its parameters in order (name and
    ''' declared type).</summary>
    Friend Function Function_Definition(name As String, ByRef returnsAt As Integer, params As List(Of KeyValuePair(Of String, String))) As List(Of Tok)
        Dim def As List(Of Tok) = Lexer.Tokenize(CStr(Query(Conn(), "SELECT definition FROM __objects WHERE name = @p0", name)(0)(0)))
        Dim j As Integer = def.FindIndex(Function(x) x.Kw("FUNCTION")) + 1
        Lexer.Object_Name(def, j)
        returnsAt = Top_Level_Index(def, "RETURNS", j)
        For Each item In Rewriter.Split_Args(def, j + 1, returnsAt - 1)
            If item.Count = 0 OrElse item(0).Kind <> TK.Var Then Continue For
            Dim e As Integer = item.FindIndex(Function(x) x.IsOp("="))
            params.Add(New KeyValuePair(Of String, String)(item(0).Text, Lexer.Emit(item.GetRange(1, If(e < 0, item.Count, e) - 1).Where(Function(x) Not x.Kw("AS", "READONLY")))))
        Next
        Return def
    End Function

    Private Sub Run_Table_Function(name As String, args As List(Of Object), tmp As String)
        Dim r As Integer
        Dim params As New List(Of KeyValuePair(Of String, String))
        Dim def As List(Of Tok) = Function_Definition(name, r, params)
        Dim vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For k As Integer = 0 To params.Count - 1
            vars(params(k).Key) = If(k < args.Count, args(k), DBNull.Value)
        Next
        Dim retVar As String = If(def(r + 1).Kind = TK.Var, def(r + 1).Text, Nothing)
        Dim asIdx As Integer = Top_Level_Index(def, "AS", r)
        Dim body As List(Of Tok)
        If retVar Is Nothing Then
            ' inline: RETURN (SELECT ...) becomes SELECT ... INTO tmp
            body = def.GetRange(asIdx + 1, def.Count - asIdx - 1).Where(Function(x) Not x.Kw("RETURN")).ToList()
            If body.Count > 1 AndAlso body(0).IsOp("(") Then body = body.GetRange(1, Rewriter.Close_Paren(body, 0) - 1)
            body.InsertRange(Top_Level_Index(body, "FROM", Math.Max(0, Top_Level_Index(body, "SELECT"))), {New Tok(TK.Word, "INTO"), New Tok(TK.Quoted, tmp)})
        Else
            Dim ddl As New List(Of Tok) From {New Tok(TK.Word, "CREATE"), New Tok(TK.Word, "TABLE"), New Tok(TK.Quoted, tmp)}
            ddl.AddRange(def.GetRange(r + 3, asIdx - r - 3))
            Exec_Statement(ddl, New List(Of Outcome))
            body = def.GetRange(asIdx + 1, def.Count - asIdx - 1).Select(Function(x) If(x.Kind = TK.Var AndAlso x.Up = retVar.ToUpperInvariant(), New Tok(TK.Quoted, tmp), x)).ToList()
        End If
        Program.Log(m_Spid, "  run", "function " & name & " into " & tmp)
        Dim saved = m_Vars, savedNoCount As Boolean = m_NoCount
        Try
            m_Vars = vars
            Dim i As Integer = 0
            Exec_Range(body, i, body.Count, New List(Of Outcome))
        Catch ex As ReturnSignal
        Finally
            m_Vars = saved
            m_NoCount = savedNoCount
        End Try
    End Sub

    Private Sub Exec_Dml_Core(st As List(Of Tok), outs As List(Of Outcome))
        Dim first As String = st(0).Up
        ' [WITH ...] SELECT [TOP n] @a = expr, @b = expr FROM ...: variable assignment
        Dim a As Integer = If(first = "WITH", Top_Level_Index(st, "SELECT"), If(first = "SELECT", 0, -1))
        If a >= 0 Then
            a += 1
            If a < st.Count AndAlso st(a).Kw("TOP") Then a = If(a + 1 < st.Count AndAlso st(a + 1).IsOp("("), Rewriter.Close_Paren(st, a + 1) + 1, a + 2)
            If a + 1 < st.Count AndAlso st(a).Kind = TK.Var AndAlso st(a + 1).IsOp("=") Then
                Exec_Select_Assign(st, a)
                Return
            End If
        End If
        ' With FMTONLY on, SQL Server runs nothing and only describes result sets. Here an INSERT,
        ' UPDATE, DELETE or WITH statement is skipped, but a plain SELECT is run for real. Its
        ' rows are dropped afterwards, a SELECT ... INTO still creates and fills its table, and a
        ' SELECT that assigns variables (handled above) still assigns them.
        If m_FmtOnly AndAlso first <> "SELECT" Then
            Program.Log(m_Spid, "  not run", Lexer.Emit(st) & " (FMTONLY)")
            Return
        End If
        ' [WITH ...] SELECT ... INTO newtable FROM ...
        If first = "SELECT" OrElse first = "WITH" Then
            Dim into As Integer = Top_Level_Index(st, "INTO", Math.Max(0, Top_Level_Index(st, "SELECT")))
            If into > 0 AndAlso Not st(into - 1).Kw("INSERT") Then
                Dim k As Integer = into + 1
                Dim target As String = Lexer.Object_Name(st, k)
                Dim sel As New List(Of Tok)(st.GetRange(0, into))
                sel.AddRange(st.GetRange(k, st.Count - k))
                Dim rw0 As New Rewriter(Me)
                ' SQLite's CREATE TABLE AS makes the columns from the query without constraints,
                ' so the new table has no NOT NULL, key or identity property. SQL Server's SELECT
                ' INTO copies the identity property and nullability of its source columns.
                Dim sql0 As String = "CREATE " & If(target.StartsWith("#"), "TEMP ", "") & "TABLE " & Q(target) & " AS " & rw0.Rewrite(sel)
                Dim o0 As Outcome = Run_Sqlite(sql0, rw0, False)
                o0.RowCount = Convert.ToInt64(Query(Conn(), "SELECT count(*) FROM " & Q(target))(0)(0))
                Add_Outcome(outs, o0)
                Return
            End If
        End If
        Dim rw As New Rewriter(Me)
        Dim sql As String = rw.Rewrite_Dml(st)
        If first = "DELETE" AndAlso Instead_Of_Delete(st, sql, rw, outs) Then Return
        Dim o As Outcome = Run_Sqlite(sql, rw, first = "SELECT" OrElse first = "WITH")
        If m_FmtOnly AndAlso o.Result IsNot Nothing Then o.Result.Rows.Clear()
        Add_Outcome(outs, o)
    End Sub

    Private ReadOnly m_InTrigger As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>A DELETE on a table with a kept INSTEAD OF DELETE trigger: the rows it would delete
    ''' become the table "deleted" and the trigger's body runs in its place (not again for its own deletes).</summary>
    Private Function Instead_Of_Delete(st As List(Of Tok), sql As String, rw As Rewriter, outs As List(Of Outcome)) As Boolean
        Dim k As Integer = If(st.Count > 1 AndAlso st(1).Kw("FROM"), 2, 1)
        Dim table As String = Lexer.Object_Name(st, k)
        If m_InTrigger.Contains(table) OrElse Not sql.StartsWith("DELETE FROM ", StringComparison.OrdinalIgnoreCase) Then Return False
        Dim body As List(Of Tok) = Nothing
        For Each r In Query(Conn(), "SELECT definition FROM __objects WHERE type = 'TR' AND parent = @p0 AND coalesce(extra, '') <> 'disabled'", table)
            Dim t As List(Of Tok) = Lexer.Tokenize(CStr(r(0)))
            Dim a As Integer = Top_Level_Index(t, "AS")
            Dim i As Integer = Top_Level_Index(t, "INSTEAD")
            If i > 0 AndAlso a > i AndAlso t.GetRange(i, a - i).Any(Function(x) x.Kw("DELETE")) Then body = t.GetRange(a + 1, t.Count - a - 1)
        Next
        If body Is Nothing Then Return False
        Run_Logged("DROP TABLE IF EXISTS temp.""deleted""")
        Run_Sqlite("CREATE TEMP TABLE ""deleted"" AS SELECT * FROM " & sql.Substring(12), rw, False)
        Dim n As Long = Convert.ToInt64(Query(Conn(), "SELECT count(*) FROM temp.""deleted""")(0)(0))
        Dim saved = m_Vars, savedNoCount As Boolean = m_NoCount
        m_InTrigger.Add(table)
        Program.Log(m_Spid, "  run", "INSTEAD OF DELETE trigger on " & table & " for " & n & " rows")
        Try
            m_Vars = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim i As Integer = 0
            Exec_Range(body, i, body.Count, New List(Of Outcome))
        Catch ex As ReturnSignal
        Finally
            m_InTrigger.Remove(table)
            m_Vars = saved
            m_NoCount = savedNoCount
            Run_Logged("DROP TABLE IF EXISTS temp.""deleted""")
        End Try
        Add_Outcome(outs, New Outcome With {.RowCount = n})
        Return True
    End Function

    Private Sub Add_Outcome(outs As List(Of Outcome), o As Outcome)
        m_LastRowCount = Math.Max(0, o.RowCount)
        If m_NoCount Then o.RowCount = -1
        outs.Add(o)
    End Sub

    Private Sub Exec_Select_Assign(st As List(Of Tok), itemStart As Integer)
        ' turn "@a = expr" items into "expr AS x" and assign from the last row
        Dim items As New List(Of Tok)
        Dim targets As New List(Of String)
        Dim i As Integer = itemStart
        Dim depth As Integer = 0
        Dim fromIdx As Integer = st.Count
        Dim cur As New List(Of Tok)
        Dim Flush = Sub()
                        If cur.Count >= 2 AndAlso cur(0).Kind = TK.Var AndAlso cur(1).IsOp("=") Then
                            targets.Add(cur(0).Text)
                            If items.Count > 0 Then items.Add(New Tok(TK.Op, ","))
                            items.AddRange(cur.GetRange(2, cur.Count - 2))
                        End If
                        cur = New List(Of Tok)
                    End Sub
        While i < st.Count
            Dim t As Tok = st(i)
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If depth = 0 AndAlso t.Kw("FROM", "WHERE", "ORDER", "GROUP", "UNION") Then
                fromIdx = i
                Exit While
            End If
            If depth = 0 AndAlso t.IsOp(",") Then
                Flush()
            Else
                cur.Add(t)
            End If
            i += 1
        End While
        Flush()
        Dim sel As New List(Of Tok)(st.GetRange(0, itemStart))
        sel.AddRange(items)
        sel.AddRange(st.GetRange(fromIdx, st.Count - fromIdx))
        Dim rw As New Rewriter(Me)
        Dim o As Outcome = Run_Sqlite(rw.Rewrite_Dml(sel), rw, True)
        If o.Result.Rows.Count > 0 Then
            Dim last As Object() = o.Result.Rows(o.Result.Rows.Count - 1)
            For k As Integer = 0 To targets.Count - 1
                m_Vars(targets(k)) = last(k)
            Next
        End If
        m_LastRowCount = o.Result.Rows.Count
        Program.Log(m_Spid, "  ran", "assigned " & String.Join(", ", targets.Select(Function(t) t & "=" & If(m_Vars.ContainsKey(t), Values.To_Log(m_Vars(t)), "?"))))
    End Sub

    Public Shared Function Top_Level_Index(st As List(Of Tok), word As String, Optional start As Integer = 0) As Integer
        Dim depth As Integer = 0
        For j As Integer = start To st.Count - 1
            If st(j).IsOp("(") Then depth += 1
            If st(j).IsOp(")") Then depth -= 1
            If depth = 0 AndAlso st(j).Kw(word) Then Return j
        Next
        Return -1
    End Function

    ''' <summary>Runs one SQLite statement with the batch variables it names bound as parameters.</summary>
    Public Function Run_Sqlite(sql As String, rw As Rewriter, isQuery As Boolean) As Outcome
        If rw IsNot Nothing AndAlso rw.Catalog.Count > 0 Then Catalog.Refresh(Me, Conn(), rw.Catalog, m_CatalogCache)
        Dim o As New Outcome
        Using cmd As New SqliteCommand(sql, Conn())
            If rw IsNot Nothing Then
                For Each v As String In rw.VarNames
                    cmd.Parameters.Add(New SqliteParameter(v, Values.To_Storage(Get_Var(v))))
                Next
            End If
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                If rd.FieldCount > 0 Then
                    Dim rs As New ResultSet
                    Dim decls As New List(Of String)
                    For i As Integer = 0 To rd.FieldCount - 1
                        Dim decl As String = ""
                        Try
                            decl = rd.GetDataTypeName(i)
                        Catch
                        End Try
                        decls.Add(decl)
                    Next
                    Dim browse As DataTable = Nothing
                    If m_BrowseInfo Then
                        Try
                            browse = rd.GetSchemaTable()
                        Catch ex As Exception
                            Program.Log(m_Spid, "  note", "no browse information: " & ex.Message)
                        End Try
                    End If
                    While rd.Read()
                        Dim r(rd.FieldCount - 1) As Object
                        For i As Integer = 0 To rd.FieldCount - 1
                            r(i) = Safe_Value(rd, i)
                        Next
                        rs.Rows.Add(r)
                    End While
                    For i As Integer = 0 To rd.FieldCount - 1
                        Dim c As ColumnInfo = Values.Column_From_Declared(rd.GetName(i), decls(i))
                        ' Any column whose declared type is exactly INTEGER is reported as an
                        ' identity column, whether or not it is filled automatically. SQL Server
                        ' marks only IDENTITY columns this way.
                        c.IsIdentity = String.Equals(decls(i), "INTEGER", StringComparison.OrdinalIgnoreCase)
                        Values.Fit_Column(c, rs.Rows, i)
                        If browse IsNot Nothing AndAlso i < browse.Rows.Count Then
                            Dim br As DataRow = browse.Rows(i)
                            If Not IsDBNull(br("BaseTableName")) AndAlso CStr(br("BaseTableName")).Length > 0 Then c.BaseTable = CStr(br("BaseTableName"))
                            If Not IsDBNull(br("BaseColumnName")) Then c.BaseColumn = CStr(br("BaseColumnName"))
                            c.IsKey = Not IsDBNull(br("IsKey")) AndAlso CBool(br("IsKey"))
                            c.NotNull = Not IsDBNull(br("AllowDBNull")) AndAlso Not CBool(br("AllowDBNull"))
                        End If
                        rs.Columns.Add(c)
                    Next
                    rs.BrowseInfo = browse IsNot Nothing
                    o.Result = rs
                    o.RowCount = rs.Rows.Count
                End If
                rd.Close()
                If o.Result Is Nothing Then o.RowCount = If(isQuery, -1, Math.Max(0, rd.RecordsAffected))
            End Using
        End Using
        Program.Log(m_Spid, "  ran", sql & If(o.Result IsNot Nothing, " -> " & o.Result.Rows.Count & " rows", If(o.RowCount >= 0, " -> " & o.RowCount & " affected", "")))
        Return o
    End Function

    ''' <summary>Runs SQLite text made here (DDL), logged.</summary>
    Public Sub Run_Logged(sql As String)
        Raw(Conn(), sql)
        Program.Log(m_Spid, "  ran", sql)
    End Sub

    Public Sub Run_Raw(sql As String, ParamArray args As Object())
        Raw(Conn(), sql, args)
    End Sub

    Public Function Query_Rows(sql As String, ParamArray args As Object()) As List(Of Object())
        Return Query(Conn(), sql, args)
    End Function

    Public Function Object_Type(name As String) As String
        Dim rows = Query(Conn(), "SELECT type FROM __objects WHERE name = @p0", name)
        If rows.Count > 0 Then Return CStr(rows(0)(0))
        rows = Query(Conn(), "SELECT type FROM sqlite_master WHERE name = @p0 COLLATE NOCASE AND type IN ('table','view')", name)
        If rows.Count > 0 Then Return If(CStr(rows(0)(0)) = "table", "U", "V")
        Return ""
    End Function

    Public Sub Create_Database(name As String)
        If Database_Exists(name) Then Throw New SqlFailure("Database '" & name & "' already exists. Choose a different database name.", 1801)
        Conn_For(name, True)
        Canonical_Name(name)
        Raw(Conn_For("master"), "INSERT OR REPLACE INTO __databases (name) VALUES (@p0)", name)
        Program.Log(m_Spid, "  ran", "CREATE DATABASE " & name & " -> " & Database_File(name))
    End Sub

    Public Sub Drop_Database(name As String)
        If Not Database_Exists(name) OrElse name.Equals("master", StringComparison.OrdinalIgnoreCase) Then Throw New SqlFailure("Cannot drop the database '" & name & "', because it does not exist or you do not have permission.", 3701)
        If Database.Equals(name, StringComparison.OrdinalIgnoreCase) Then Throw New SqlFailure("Cannot drop database """ & name & """ because it is currently in use.", 3702)
        Forget(name)
        m_Generation.AddOrUpdate(name, 1, Function(k, v) v + 1)
        Canonical_Name(name)
        Raw(Conn_For("master"), "DELETE FROM __databases WHERE name = @p0", name)
        SqliteConnection.ClearAllPools()
        For Each suffix In {"", "-wal", "-shm", "-journal"}
            If File.Exists(Database_File(name) & suffix) Then File.Delete(Database_File(name) & suffix)
        Next
        Program.Log(m_Spid, "  ran", "DROP DATABASE " & name)
    End Sub

    Public Shared Function Q(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    ''' <summary>The last part of a dotted name, without brackets or quotes.</summary>
    Public Shared Function Last_Part(name As String) As String
        Dim t As String = name.Replace("[", "").Replace("]", "").Replace("""", "")
        Return t.Substring(t.LastIndexOf("."c) + 1).Trim()
    End Function

    Public Shared Function Plain_Name(name As String) As String
        Dim toks = Lexer.Tokenize(name)
        If toks.Count = 0 Then Return name
        Dim k As Integer = 0
        Return Lexer.Object_Name(toks, k)
    End Function

End Class
