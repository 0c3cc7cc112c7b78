' Part of the SQL Server stand-in (see Program.vb): the catalog views the code looks at (sys.objects,
' sys.columns, sys.indexes, sys.foreign_keys, sys.triggers, sys.views, sysobjects,
' INFORMATION_SCHEMA.*, sys.databases, ...) built as temporary tables from SQLite's schema and the
' __objects table, before a statement that names them runs. Object ids are lower-case names.
Imports Mono.Data.Sqlite

Public Module SchemaInfo

    Private ReadOnly m_TextCols As New Dictionary(Of String, KeyValuePair(Of String, Dictionary(Of String, Boolean)))
    Private ReadOnly m_Lock As New Object

    Public Function Signature(s As SqlSession) As String
        Dim a = s.Query_Rows("PRAGMA schema_version")
        Dim b = s.Query_Rows("PRAGMA user_version")
        Return a(0)(0).ToString() & "/" & b(0)(0).ToString()
    End Function

    ''' <summary>True when every table column of that name is declared as a character type.</summary>
    ''' <summary>
    ''' Name, cid, column, type, notnull, default and pk of every table and view, by name and cid. A view
    ''' that names a table no longer there is left out, as SQL Server keeps such a view without columns.
    ''' </summary>
    Friend Function All_Columns(s As SqlSession) As List(Of Object())
        Dim rows As New List(Of Object())
        For Each m In s.Query_Rows("SELECT name FROM sqlite_master WHERE type IN ('table','view') ORDER BY name")
            Try
                For Each p In s.Query_Rows("SELECT cid, name, type, ""notnull"", dflt_value, pk FROM pragma_table_info(@p0) ORDER BY cid", CStr(m(0)))
                    rows.Add({m(0), p(0), p(1), p(2), p(3), p(4), p(5)})
                Next
            Catch ex As Exception
            End Try
        Next
        Return rows
    End Function

    Public Function Is_Text_Column(s As SqlSession, name As String) As Boolean
        Dim sig As String = Signature(s)
        Dim key As String = s.Database.ToLowerInvariant()
        Dim map As Dictionary(Of String, Boolean) = Nothing
        SyncLock m_Lock
            Dim e As KeyValuePair(Of String, Dictionary(Of String, Boolean)) = Nothing
            If m_TextCols.TryGetValue(key, e) AndAlso e.Key = sig Then map = e.Value
        End SyncLock
        If map Is Nothing Then
            map = New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
            For Each r In All_Columns(s)
                Dim isText As Boolean = Values.Column_From_Declared("", If(TypeOf r(3) Is DBNull, "", CStr(r(3)))).SqlType = "nvarchar"
                Dim cn As String = CStr(r(2))
                If map.ContainsKey(cn) Then map(cn) = map(cn) AndAlso isText Else map(cn) = isText
            Next
            SyncLock m_Lock
                m_TextCols(key) = New KeyValuePair(Of String, Dictionary(Of String, Boolean))(sig, map)
            End SyncLock
        End If
        Dim v As Boolean = False
        Return map.TryGetValue(name, v) AndAlso v
    End Function

    ''' <summary>max_length as sys.columns gives it for a declared type.</summary>
    Public Function Max_Length(decl As String) As Integer
        Dim d As String = decl.ToLowerInvariant().Replace(" ", "")
        Dim n As Integer = -1
        Dim p As Integer = d.IndexOf("("c)
        Dim base As String = If(p >= 0, d.Substring(0, p).Trim(), d)
        If p >= 0 Then Integer.TryParse(d.Substring(p + 1).Split(","c)(0).TrimEnd(")"c, " "c), n)
        Select Case base
            Case "nvarchar", "nchar" : Return If(n < 0, -1, n * 2)
            Case "varchar", "char", "varbinary", "binary" : Return If(n < 0, If(p >= 0, -1, 1), n)
            Case "sysname" : Return 256
            Case "int", "integer", "real", "smallmoney", "smalldatetime" : Return 4
            Case "bigint", "float", "money", "datetime", "timestamp", "rowversion", "datetime2" : Return 8
            Case "smallint" : Return 2
            Case "tinyint", "bit" : Return 1
            Case "date" : Return 3
            Case "time" : Return 5
            Case "uniqueidentifier" : Return 16
            Case "decimal", "numeric"
                If n < 0 Then n = 18
                Return If(n <= 9, 5, If(n <= 19, 9, If(n <= 28, 13, 17)))
            ' xml gives 16 here, where SQL Server's sys.columns gives -1 for xml as for the other
            ' max types.
            Case "text", "ntext", "image", "xml" : Return 16
            ' Types not listed and declared without a length, such as datetimeoffset or
            ' sql_variant, give 0 here; SQL Server gives them 10 and 8016.
            Case Else : Return If(n > 0, n, 0)
        End Select
    End Function

    Public Function Base_Type(decl As String) As String
        Dim d As String = decl.ToLowerInvariant().Replace(" ", "")
        Dim p As Integer = d.IndexOf("("c)
        If p >= 0 Then d = d.Substring(0, p).Trim()
        If d = "integer" Then d = "int"
        If d = "" Then d = "sql_variant"
        Return d
    End Function

End Module

Public Module Catalog

    Private Class ObjRow
        Public Name, Type, Parent, Definition, Extra As String
    End Class

    ''' <summary>
    ''' Each view gets only these columns, a subset of SQL Server's, so a query naming any other
    ''' column of the view fails here.
    ''' </summary>
    Private ReadOnly Shapes As New Dictionary(Of String, String) From {
        {"sys_objects", "object_id, name, type, type_desc, schema_id, parent_object_id, create_date, modify_date, is_ms_shipped, principal_id"},
        {"sys_tables", "object_id, name, type, type_desc, schema_id, parent_object_id, create_date, modify_date, is_ms_shipped, principal_id"},
        {"sys_views", "object_id, name, type, type_desc, schema_id, parent_object_id, create_date, modify_date, is_ms_shipped, principal_id"},
        {"sys_procedures", "object_id, name, type, type_desc, schema_id, parent_object_id, create_date, modify_date, is_ms_shipped, principal_id"},
        {"sys_triggers", "object_id, name, parent_id, parent_class, type, type_desc, is_disabled, is_instead_of_trigger, create_date, modify_date, is_ms_shipped"},
        {"sys_foreign_keys", "object_id, name, parent_object_id, referenced_object_id, type, type_desc, schema_id, delete_referential_action, delete_referential_action_desc, update_referential_action, is_disabled, is_not_trusted"},
        {"sys_default_constraints", "object_id, name, parent_object_id, parent_column_id, definition, type, type_desc, schema_id"},
        {"sys_key_constraints", "object_id, name, parent_object_id, type, type_desc, schema_id, unique_index_id"},
        {"sys_check_constraints", "object_id, name, parent_object_id, definition, type, type_desc, schema_id, is_disabled"},
        {"sys_columns", "object_id, name, column_id, system_type_id, user_type_id, max_length, precision, scale, is_nullable, is_identity, is_computed, collation_name, default_object_id"},
        {"sys_identity_columns", "object_id, name, column_id, system_type_id, user_type_id, max_length, precision, scale, is_nullable, is_identity, is_computed, collation_name, default_object_id"},
        {"sys_types", "name, system_type_id, user_type_id, schema_id, max_length, precision, scale, is_nullable, is_user_defined, is_table_type"},
        {"sys_table_types", "name, system_type_id, user_type_id, schema_id, max_length, precision, scale, is_nullable, is_user_defined, is_table_type, type_table_object_id"},
        {"sys_indexes", "object_id, name, index_id, type, type_desc, is_unique, is_primary_key, is_unique_constraint, is_disabled, data_space_id"},
        {"sys_index_columns", "object_id, index_id, index_column_id, column_id, key_ordinal, is_descending_key, is_included_column"},
        {"sys_schemas", "schema_id, name, principal_id"},
        {"sys_sql_modules", "object_id, definition"},
        {"sys_sysobjects", "id, name, xtype, type, parent_obj, uid, crdate"},
        {"sys_syscolumns", "id, name, colid, xtype, length, isnullable"},
        {"sys_databases", "name, database_id, create_date, state, state_desc, compatibility_level, user_access, user_access_desc, recovery_model_desc, service_broker_guid, is_broker_enabled, collation_name"},
        {"sys_sysdatabases", "name, dbid, filename, crdate"},
        {"sys_master_files", "database_id, file_id, name, physical_name, type, type_desc, size, max_size, growth, state_desc"},
        {"information_schema_tables", "table_catalog, table_schema, table_name, table_type"},
        {"information_schema_columns", "table_catalog, table_schema, table_name, column_name, ordinal_position, column_default, is_nullable, data_type, character_maximum_length, numeric_precision, numeric_scale"},
        {"information_schema_routines", "specific_name, routine_catalog, routine_schema, routine_name, routine_type, routine_definition"},
        {"information_schema_views", "table_catalog, table_schema, table_name, view_definition"},
        {"information_schema_table_constraints", "constraint_catalog, constraint_schema, constraint_name, table_schema, table_name, constraint_type"}}

    ''' <summary>An IDENTITY column is kept as SQLite's INTEGER PRIMARY KEY AUTOINCREMENT.</summary>
    Public Function Is_Identity(decl As String, pk As Object) As Boolean
        Return decl.Equals("INTEGER", StringComparison.OrdinalIgnoreCase) AndAlso Convert.ToInt64(pk) > 0
    End Function

    Private Function Type_Desc(t As String) As String
        Select Case t
            Case "U" : Return "USER_TABLE"
            Case "V" : Return "VIEW"
            Case "P" : Return "SQL_STORED_PROCEDURE"
            Case "FN" : Return "SQL_SCALAR_FUNCTION"
            Case "IF" : Return "SQL_INLINE_TABLE_VALUED_FUNCTION"
            Case "TF" : Return "SQL_TABLE_VALUED_FUNCTION"
            Case "TR" : Return "SQL_TRIGGER"
            Case "F" : Return "FOREIGN_KEY_CONSTRAINT"
            Case "D" : Return "DEFAULT_CONSTRAINT"
            Case "PK" : Return "PRIMARY_KEY_CONSTRAINT"
            Case "UQ" : Return "UNIQUE_CONSTRAINT"
            Case "C" : Return "CHECK_CONSTRAINT"
            ' Codes not listed, such as TT for a table type, come back as the code itself, where
            ' SQL Server shows a name such as TYPE_TABLE.
            Case Else : Return t
        End Select
    End Function

    Private Function L(s As String) As String
        Return If(s Is Nothing, Nothing, s.ToLowerInvariant())
    End Function

    ''' <summary>Index names made unique per database by the stand-in carry "__on__table"; the catalog shows the given name.</summary>
    Public Function Shown_Index_Name(n As String) As String
        Dim p As Integer = n.IndexOf("__on__", StringComparison.Ordinal)
        Return If(p > 0, n.Substring(0, p), n)
    End Function

    Public Sub Refresh(s As SqlSession, c As SqliteConnection, names As HashSet(Of String), cache As Dictionary(Of String, String))
        Dim sig As String = s.Database.ToLowerInvariant() & "/" & SchemaInfo.Signature(s)
        Dim todo As New List(Of String)
        For Each n As String In names
            Dim key As String = n.ToLowerInvariant()
            ' A view name outside Shapes fails with error 208 even where SQL Server has that view,
            ' such as sys.partitions.
            If Not Shapes.ContainsKey(key) Then Throw New SqlFailure("Invalid object name '" & If(n.StartsWith("sys_"), "sys." & n.Substring(4), n) & "' (not provided by the stand-in).", 208)
            Dim old As String = Nothing
            Dim always As Boolean = key.Contains("database") OrElse key = "sys_master_files"
            If always OrElse Not cache.TryGetValue(key, old) OrElse old <> sig Then todo.Add(key)
        Next
        If todo.Count = 0 Then Return

        ' what the database holds
        Dim objs As New List(Of ObjRow)
        Dim tables As New List(Of KeyValuePair(Of String, String)) ' name, "U" or "V"
        Dim viewSql As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each r In s.Query_Rows("SELECT name, type, sql FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' AND substr(name,1,2) <> '__'")
            tables.Add(New KeyValuePair(Of String, String)(CStr(r(0)), If(CStr(r(1)) = "table", "U", "V")))
            If CStr(r(1)) = "view" Then viewSql(CStr(r(0))) = If(TypeOf r(2) Is DBNull, "", CStr(r(2)))
        Next
        For Each r In s.Query_Rows("SELECT name, type, parent, definition, extra FROM __objects")
            objs.Add(New ObjRow With {.Name = CStr(r(0)), .Type = CStr(r(1)), .Parent = If(TypeOf r(2) Is DBNull, Nothing, CStr(r(2))),
                     .Definition = If(TypeOf r(3) Is DBNull, "", CStr(r(3))), .Extra = If(TypeOf r(4) Is DBNull, "", CStr(r(4)))})
        Next
        Dim cols = All_Columns(s).Where(Function(col) Not CStr(col(0)).StartsWith("sqlite", StringComparison.OrdinalIgnoreCase) AndAlso Not CStr(col(0)).StartsWith("__")).ToList()
        ' Every object shows this fixed date as create_date and modify_date, where SQL Server
        ' records when each was created and last altered.
        Const created As String = "2000-01-01 00:00:00.000"
        Dim defaults As New Dictionary(Of String, String)
        For Each o In objs
            If o.Type = "D" AndAlso o.Parent IsNot Nothing AndAlso o.Extra IsNot Nothing Then defaults(L(o.Parent) & "." & L(o.Extra)) = o.Name
        Next
        Dim colIds As New Dictionary(Of String, Integer)
        For Each cr In cols
            colIds(L(CStr(cr(0))) & "." & L(CStr(cr(2)))) = CInt(cr(1)) + 1
        Next

        For Each key As String In todo
            Dim rows As New List(Of Object())
            Select Case key
                Case "sys_objects", "sys_tables", "sys_views", "sys_procedures"
                    For Each t In tables
                        rows.Add(New Object() {L(t.Key), t.Key, t.Value, Type_Desc(t.Value), 1, 0, created, created, 0, DBNull.Value})
                    Next
                    For Each o In objs
                        rows.Add(New Object() {L(o.Name), o.Name, o.Type, Type_Desc(o.Type), 1, If(o.Parent Is Nothing, CObj(0), L(o.Parent)), created, created, 0, DBNull.Value})
                    Next
                    Dim want As String = If(key = "sys_tables", "U", If(key = "sys_views", "V", If(key = "sys_procedures", "P", Nothing)))
                    If want IsNot Nothing Then rows = rows.Where(Function(r) CStr(r(2)) = want).ToList()
                Case "sys_triggers"
                    For Each o In objs.Where(Function(x) x.Type = "TR")
                        rows.Add(New Object() {L(o.Name), o.Name, L(o.Parent), 1, "TR", "SQL_TRIGGER", If(o.Extra = "disabled", 1, 0), If(o.Definition.ToUpperInvariant().Contains("INSTEAD OF"), 1, 0), created, created, 0})
                    Next
                Case "sys_foreign_keys"
                    For Each o In objs.Where(Function(x) x.Type = "F")
                        Dim act As Integer = 0
                        Integer.TryParse(o.Extra, act)
                        Dim desc As String = If(act = 1, "CASCADE", If(act = 2, "SET_NULL", If(act = 3, "SET_DEFAULT", "NO_ACTION")))
                        ' update_referential_action is always 0 here, whatever ON UPDATE action
                        ' was declared, while SQL Server reports the declared action as it does
                        ' for delete.
                        rows.Add(New Object() {L(o.Name), o.Name, L(o.Parent), L(o.Definition), "F", "FOREIGN_KEY_CONSTRAINT", 1, act, desc, 0, 0, 0})
                    Next
                Case "sys_default_constraints"
                    For Each o In objs.Where(Function(x) x.Type = "D")
                        Dim colId As Integer = 0
                        If o.Parent IsNot Nothing Then colIds.TryGetValue(L(o.Parent) & "." & L(o.Extra), colId)
                        rows.Add(New Object() {L(o.Name), o.Name, L(o.Parent), colId, o.Definition, "D", "DEFAULT_CONSTRAINT", 1})
                    Next
                Case "sys_key_constraints"
                    For Each o In objs.Where(Function(x) x.Type = "PK" OrElse x.Type = "UQ")
                        ' unique_index_id is fixed: 1 for a primary key and 2 for every unique
                        ' constraint, so a second UQ on a table shows 2 while its index in
                        ' sys.indexes gets 3 or more; SQL Server gives the index's own id.
                        rows.Add(New Object() {L(o.Name), o.Name, L(o.Parent), o.Type, Type_Desc(o.Type), 1, If(o.Type = "PK", 1, 2)})
                    Next
                Case "sys_check_constraints"
                    For Each o In objs.Where(Function(x) x.Type = "C")
                        rows.Add(New Object() {L(o.Name), o.Name, L(o.Parent), o.Definition, "C", "CHECK_CONSTRAINT", 1, 0})
                    Next
                Case "sys_columns", "sys_identity_columns", "sys_syscolumns", "information_schema_columns"
                    For Each cr In cols
                        Dim tbl As String = CStr(cr(0))
                        Dim decl As String = If(TypeOf cr(3) Is DBNull, "", CStr(cr(3)))
                        Dim ci As ColumnInfo = Values.Column_From_Declared("", decl)
                        Dim isId As Integer = If(Is_Identity(decl, cr(6)), 1, 0)
                        Dim nullable As Integer = If(Convert.ToInt64(cr(4)) = 0 AndAlso isId = 0 AndAlso Convert.ToInt64(cr(6)) = 0, 1, 0)
                        Dim baseT As String = SchemaInfo.Base_Type(decl)
                        Dim ml As Integer = SchemaInfo.Max_Length(decl)
                        Dim prec As Integer = If(ci.SqlType = "decimal", ci.Precision, If(baseT = "int", 10, If(baseT = "bigint", 19, If(baseT = "smallint", 5, If(baseT = "tinyint", 3, If(baseT = "float", 53, If(ci.SqlType = "datetime", 23, 0)))))))
                        Dim scale As Integer = If(ci.SqlType = "decimal", ci.Scale, If(baseT = "datetime", 3, 0))
                        Dim collation As Object = If(ci.SqlType = "nvarchar" AndAlso baseT <> "time", CObj("SQL_Latin1_General_CP1_CI_AS"), DBNull.Value)
                        Dim colId As Integer = CInt(cr(1)) + 1
                        Select Case key
                            Case "sys_syscolumns"
                                ' xtype carries the type name, where SQL Server's syscolumns holds
                                ' a numeric type code.
                                rows.Add(New Object() {L(tbl), cr(2), colId, baseT, ml, nullable})
                            Case "information_schema_columns"
                                Dim charLen As Object = If(ci.SqlType = "nvarchar" AndAlso ml <> 0, CObj(If(ml < 0, -1, If(baseT.StartsWith("n"), ml \ 2, ml))), DBNull.Value)
                                rows.Add(New Object() {s.Database, "dbo", tbl, cr(2), colId, cr(5), If(nullable = 1, "YES", "NO"), baseT, charLen,
                                         If(prec > 0, CObj(prec), DBNull.Value), If(prec > 0, CObj(scale), DBNull.Value)})
                            Case Else
                                If key = "sys_identity_columns" AndAlso isId = 0 Then Continue For
                                Dim dflt As Object = 0
                                Dim dn As String = Nothing
                                If defaults.TryGetValue(L(tbl) & "." & L(CStr(cr(2))), dn) Then dflt = L(dn)
                                ' system_type_id and user_type_id carry the type name, such as
                                ' int, where SQL Server holds numbers, 56 for int.
                                rows.Add(New Object() {L(tbl), cr(2), colId, baseT, baseT, ml, prec, scale, nullable, isId, If(decl = "", 1, 0), collation, dflt})
                        End Select
                    Next
                Case "sys_types"
                    For Each tn In {"bigint", "binary", "bit", "char", "date", "datetime", "datetime2", "datetimeoffset", "decimal", "float", "image", "int", "money",
                                    "nchar", "ntext", "numeric", "nvarchar", "real", "smalldatetime", "smallint", "smallmoney", "sql_variant", "sysname", "text", "time",
                                    "timestamp", "tinyint", "uniqueidentifier", "varbinary", "varchar", "xml"}
                        ' precision and scale are 0 for every type, and Max_Length gives the bare
                        ' names varchar, char, binary and varbinary 1 and nvarchar and nchar -1,
                        ' where SQL Server's sys.types lists precision 10 for int and max_length
                        ' 8000 for these.
                        rows.Add(New Object() {tn, tn, tn, 4, SchemaInfo.Max_Length(tn), 0, 0, 1, 0, 0})
                    Next
                    For Each o In objs.Where(Function(x) x.Type = "TT")
                        rows.Add(New Object() {o.Name, "table", L(o.Name), 1, -1, 0, 0, 0, 1, 1})
                    Next
                Case "sys_table_types"
                    For Each o In objs.Where(Function(x) x.Type = "TT")
                        rows.Add(New Object() {o.Name, "table", L(o.Name), 1, -1, 0, 0, 0, 1, 1, L(o.Name)})
                    Next
                Case "sys_indexes", "sys_index_columns"
                    Build_Indexes(s, key, objs, cols, rows)
                Case "sys_schemas"
                    ' Only dbo is listed, where every SQL Server database also has sys, guest,
                    ' INFORMATION_SCHEMA and the fixed-role schemas.
                    rows.Add(New Object() {1, "dbo", 1})
                Case "sys_sql_modules"
                    For Each o In objs.Where(Function(x) x.Type = "P" OrElse x.Type = "V" OrElse x.Type = "TR" OrElse x.Type = "FN" OrElse x.Type = "IF" OrElse x.Type = "TF")
                        rows.Add(New Object() {L(o.Name), o.Definition})
                    Next
                    For Each v In viewSql
                        rows.Add(New Object() {L(v.Key), v.Value})
                    Next
                Case "sys_sysobjects"
                    For Each t In tables
                        rows.Add(New Object() {L(t.Key), t.Key, t.Value, t.Value, 0, 1, created})
                    Next
                    For Each o In objs
                        rows.Add(New Object() {L(o.Name), o.Name, o.Type, If(o.Type = "PK" OrElse o.Type = "UQ", "K", o.Type), If(o.Parent Is Nothing, CObj(0), L(o.Parent)), 1, created})
                    Next
                Case "sys_databases", "sys_sysdatabases", "sys_master_files"
                    ' Only master and the .sqlite files of the data folder are listed: tempdb,
                    ' model and msdb are missing, user databases take ids from 5 up as in SQL
                    ' Server, and the compatibility level is fixed at 150.
                    Dim dbs As New List(Of String) From {"master"}
                    For Each f In Directory.GetFiles(Program.DataFolder, "*.sqlite").OrderBy(Function(x) x)
                        Dim n As String = Path.GetFileNameWithoutExtension(f)
                        If n <> "master" Then dbs.Add(s.Canonical_Name(n))
                    Next
                    For k As Integer = 0 To dbs.Count - 1
                        Dim id As Integer = If(k = 0, 1, k + 4)
                        Dim file As String = SqlSession.Database_File(dbs(k))
                        If key = "sys_databases" Then
                            ' service_broker_guid is an MD5 hash of the lower-cased name, so a
                            ' database name always gets the same one, unlike SQL Server, which
                            ' gives each database created a new one.
                            rows.Add(New Object() {dbs(k), id, created, 0, "ONLINE", 150, 0, "MULTI_USER", "SIMPLE", Name_Guid(dbs(k)), 0, "SQL_Latin1_General_CP1_CI_AS"})
                        ElseIf key = "sys_sysdatabases" Then
                            rows.Add(New Object() {dbs(k), id, file, created})
                        Else
                            ' The log file is shown as SQLite's -wal file; size counts 8 KB pages
                            ' as SQL Server does, and a file that does not exist shows 0.
                            rows.Add(New Object() {id, 1, dbs(k), file, 0, "ROWS", Pages(file), -1, 128, "ONLINE"})
                            rows.Add(New Object() {id, 2, dbs(k) & "_log", file & "-wal", 1, "LOG", Pages(file & "-wal"), -1, 128, "ONLINE"})
                        End If
                    Next
                Case "information_schema_tables"
                    For Each t In tables
                        rows.Add(New Object() {s.Database, "dbo", t.Key, If(t.Value = "U", "BASE TABLE", "VIEW")})
                    Next
                    For Each o In objs.Where(Function(x) x.Type = "V")
                        rows.Add(New Object() {s.Database, "dbo", o.Name, "VIEW"})
                    Next
                Case "information_schema_routines"
                    For Each o In objs.Where(Function(x) x.Type = "P" OrElse x.Type = "FN" OrElse x.Type = "IF" OrElse x.Type = "TF")
                        rows.Add(New Object() {o.Name, s.Database, "dbo", o.Name, If(o.Type = "P", "PROCEDURE", "FUNCTION"), o.Definition})
                    Next
                Case "information_schema_views"
                    For Each v In viewSql
                        rows.Add(New Object() {s.Database, "dbo", v.Key, v.Value})
                    Next
                    For Each o In objs.Where(Function(x) x.Type = "V")
                        rows.Add(New Object() {s.Database, "dbo", o.Name, o.Definition})
                    Next
                Case "information_schema_table_constraints"
                    For Each o In objs.Where(Function(x) x.Type = "PK" OrElse x.Type = "UQ" OrElse x.Type = "F" OrElse x.Type = "C")
                        Dim ct As String = If(o.Type = "PK", "PRIMARY KEY", If(o.Type = "UQ", "UNIQUE", If(o.Type = "F", "FOREIGN KEY", "CHECK")))
                        rows.Add(New Object() {s.Database, "dbo", o.Name, "dbo", o.Parent, ct})
                    Next
            End Select
            Fill_Temp(c, key, Shapes(key), rows)
            cache(key) = sig
        Next
    End Sub

    ''' <summary>Size of a file in 8 KB pages, as sys.master_files gives it.</summary>
    Private Function Pages(fileName As String) As Long
        Return If(IO.File.Exists(fileName), Math.Max(1L, New FileInfo(fileName).Length \ 8192), 0L)
    End Function

    ''' <summary>A stable GUID for a database name.</summary>
    Private Function Name_Guid(name As String) As Guid
        Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            Return New Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(name.ToLowerInvariant())))
        End Using
    End Function

    Private Sub Build_Indexes(s As SqlSession, key As String, objs As List(Of ObjRow), cols As List(Of Object()), rows As List(Of Object()))
        Dim idx = s.Query_Rows("SELECT m.name, il.name, il.""unique"", il.origin FROM sqlite_master m JOIN pragma_index_list(m.name) il " &
                               "WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite%' AND substr(m.name,1,2) <> '__' ORDER BY m.name, il.seq DESC")
        Dim nextId As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        ' a rowid-alias (identity) primary key has no SQLite index: show it as the clustered index 1
        For Each cr In cols
            If Is_Identity(CStr(If(TypeOf cr(3) Is DBNull, "", cr(3))), cr(6)) Then
                Dim tbl As String = CStr(cr(0))
                Dim pk As ObjRow = objs.FirstOrDefault(Function(o) o.Type = "PK" AndAlso String.Equals(o.Parent, tbl, StringComparison.OrdinalIgnoreCase))
                Dim nm As String = If(pk IsNot Nothing, pk.Name, "PK_" & tbl)
                If key = "sys_indexes" Then
                    rows.Add(New Object() {L(tbl), nm, 1, 1, "CLUSTERED", 1, 1, 0, 0, 1})
                Else
                    rows.Add(New Object() {L(tbl), 1, 1, CInt(cr(1)) + 1, 1, 0, 0})
                End If
                nextId(tbl) = 2
            End If
        Next
        ' A table with no primary key gets no row here, where SQL Server lists such a heap with
        ' index_id 0 and type HEAP.
        For Each r In idx
            Dim tbl As String = CStr(r(0))
            Dim sqliteName As String = CStr(r(1))
            Dim origin As String = CStr(r(3))
            Dim nm As String = Shown_Index_Name(sqliteName)
            Dim isPk As Boolean = origin = "pk"
            Dim isUq As Boolean = origin = "u"
            Dim con As ObjRow = objs.FirstOrDefault(Function(o) String.Equals(o.Name, nm, StringComparison.OrdinalIgnoreCase))
            If con IsNot Nothing AndAlso con.Type = "PK" Then isPk = True
            If con IsNot Nothing AndAlso con.Type = "UQ" Then isUq = True
            If origin <> "c" Then
                ' SQLite's own name for a constraint's index: show the constraint's name
                Dim want As String = If(isPk, "PK", "UQ")
                Dim named As ObjRow = objs.FirstOrDefault(Function(o) o.Type = want AndAlso String.Equals(o.Parent, tbl, StringComparison.OrdinalIgnoreCase))
                nm = If(named IsNot Nothing, named.Name, If(isPk, "PK_", "UQ_") & tbl)
            End If
            Dim id As Integer = 0
            If isPk Then
                id = 1
            Else
                If Not nextId.TryGetValue(tbl, id) Then id = 2
                nextId(tbl) = id + 1
            End If
            If key = "sys_indexes" Then
                ' Every primary key index is shown CLUSTERED and every other index NONCLUSTERED,
                ' whatever the CREATE statement asked for; SQL Server keeps the declared kind.
                rows.Add(New Object() {L(tbl), nm, id, If(isPk, 1, 2), If(isPk, "CLUSTERED", "NONCLUSTERED"), Convert.ToInt64(r(2)), If(isPk, 1, 0), If(isUq AndAlso Not isPk, 1, 0), 0, 1})
            Else
                Dim k As Integer = 1
                For Each ic In s.Query_Rows("SELECT cid, ""desc"" FROM pragma_index_xinfo(@p0) WHERE key = 1 ORDER BY seqno", sqliteName)
                    rows.Add(New Object() {L(tbl), id, k, Convert.ToInt64(ic(0)) + 1, k, ic(1), 0})
                    k += 1
                Next
            End If
        Next
    End Sub

    Private Sub Fill_Temp(c As SqliteConnection, name As String, shape As String, rows As List(Of Object()))
        Dim colNames As String() = shape.Split(","c).Select(Function(x) x.Trim()).ToArray()
        Using cmd As New SqliteCommand("DROP TABLE IF EXISTS temp." & name, c)
            cmd.ExecuteNonQuery()
        End Using
        Dim defs As String = String.Join(", ", colNames.Select(Function(x) x & If(x.Contains("name") OrElse x.Contains("type") OrElse x.Contains("definition") OrElse x.EndsWith("_id") OrElse x = "id" OrElse x = "parent_obj" OrElse x = "xtype", " COLLATE NOCASE", "")))
        Using cmd As New SqliteCommand("CREATE TEMP TABLE " & name & " (" & defs & ")", c)
            cmd.ExecuteNonQuery()
        End Using
        If rows.Count = 0 Then Return
        Using sp As New SqliteCommand("SAVEPOINT catalog_fill", c)
            sp.ExecuteNonQuery()
        End Using
        ' rows go in as literals, 200 to a statement
        For start As Integer = 0 To rows.Count - 1 Step 200
            Dim sb As New StringBuilder("INSERT INTO temp." & name & " VALUES ")
            For k As Integer = start To Math.Min(rows.Count, start + 200) - 1
                If k > start Then sb.Append(","c)
                sb.Append("("c)
                For x As Integer = 0 To colNames.Length - 1
                    If x > 0 Then sb.Append(","c)
                    Dim v As Object = Values.To_Storage(rows(k)(x))
                    If TypeOf v Is DBNull Then
                        sb.Append("NULL")
                    ElseIf TypeOf v Is String Then
                        sb.Append("'"c).Append(CStr(v).Replace("'", "''")).Append("'"c)
                    Else
                        sb.Append(Values.To_Text(v))
                    End If
                Next
                sb.Append(")"c)
            Next
            Using cmd As New SqliteCommand(sb.ToString(), c)
                cmd.ExecuteNonQuery()
            End Using
        Next
        Using sp As New SqliteCommand("RELEASE catalog_fill", c)
            sp.ExecuteNonQuery()
        End Using
    End Sub

End Module
