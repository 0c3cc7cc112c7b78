' Provides schema checks, database creation, version upgrade and cleanup utilities for a SQL
' Server or Access database, and exposes them to COM clients through IDatabase. Connection
' settings come from a constructor, the four property setters, or an ODBC string parsed by
' split_ODBC. Each of these rewrites the shared connection string and the IsSqlServer flag that
' the Execute_ helpers branch on. Every query opens and disposes its own connection through the
' data-access wrapper, so no transaction or session state carries from one call to the next. The
' *_Exists checks always connect as SQL Server, whatever IsSqlServer says.
Imports System.Windows.Forms
Imports MiroRia.Data.DataObject
Imports ObraVan.ObraVan

''' <summary>
''' The fixed GUID and ProgId let COM clients create this class by name. With
''' ClassInterfaceType.None, COM callers reach its members only through IDatabase, so public members
''' that are not on that interface are visible only to .NET callers.
''' </summary>
<Runtime.InteropServices.Guid("AAB319D6-A3DA-481c-8DBE-53BB2984BE1C")> _
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)> _
<Runtime.InteropServices.ProgId("CylaRen.Database")> _
Public Class Database
    Implements IDatabase, System.IDisposable

    ''' <summary>
    ''' Built by the constructors, the property setters and split_ODBC. For Access it is the file
    ''' name passed to the constructor, and it stays Nothing after the parameterless constructor
    ''' until one of those sets it.
    ''' </summary>
    Private m_ConnectionString As String
    ''' <summary>
    ''' Used only in the IsSqlServer branches. The Access branches hard-code the Access type
    ''' instead.
    ''' </summary>
    Private m_DbType As DATABASE_TYPE = DATABASE_TYPE.SQL_SERVER
    Private m_ServerName As String = String.Empty
    Private m_DatabaseName As String = String.Empty
    Private m_UserName As String = String.Empty
    Private m_Password As String = String.Empty
    ''' <summary>
    ''' Applied only to SQL Server commands. The Access branches never set a timeout on their
    ''' connection.
    ''' </summary>
    Private m_CommandTimeoutSeconds As Integer = 600

    ''' <summary>
    ''' Chooses between the SQL Server and Access branches in SSDb and the Execute_ helpers. It is
    ''' False after the parameterless constructor and becomes True when any credential property is
    ''' set or split_ODBC runs.
    ''' </summary>
    Public IsSqlServer As Boolean

    ''' <summary>
    ''' The names are wrapped in leading and trailing commas so that a lookup of ",name," matches
    ''' whole names only. For example, "master" is excluded but "mastercopy" is not.
    ''' </summary>
    Public Shared InvalidDbNames As String = ",master,tempdb,model,msdb,"

    ''' <summary>
    ''' Connection settings are replaced from the ODBC string before the name is checked. Only
    ''' "CleanRaldaVia74" does any work.
    ''' </summary>
    Public Sub RunUtility(utilityName As String, pOdbcConnectionString As String, pAccessHWnd As Integer) Implements IDatabase.RunUtility
        ' Must run before the Select, because the cleanup queries use the connection string
        ' rebuilt from the ODBC string. An unknown utility name still replaces the connection
        ' settings but runs no queries.
        split_ODBC(pOdbcConnectionString)
        Select Case utilityName
            Case "CleanRaldaVia74"
                CleanupiFleetData74(pAccessHWnd)
        End Select
    End Sub

    ''' <summary>
    ''' Removes posted queue rows and nulls out activity blobs in batches of 10000. Working in
    ''' batches keeps each statement short enough for the command timeout. A progress form is shown
    ''' only when a non-zero parent window handle is supplied.
    ''' </summary>
    Private Sub CleanupiFleetData74(pAccessHWnd As Integer)
        Dim frm As QuickBooks.frmQBSync = Nothing
        Try
            ' A zero handle means no UI. frm stays Nothing, and UpdateFormStatus then skips every
            ' status call.
            If pAccessHWnd <> 0 Then
                frm = New QuickBooks.frmQBSync
                frm.Text = "Cleaning up obsolete raldaVia data.  This may take 30 - 60 minutes or longer.  Start time: " & Date.Now.ToLongTimeString
                frm.StartPosition = FormStartPosition.CenterScreen
                Dim accessHwnd = New Utilities.HWndToIWin32Window(pAccessHWnd)
                ' Tries to parent the form to the caller's window first. If that throws, it falls
                ' back to an unparented Show, and if that also fails the work continues without a
                ' visible form.
                Try
                    frm.Show(accessHwnd)
                    frm.TopMost = True
                Catch
                    Try
                        frm.Show
                        frm.TopMost = True
                    Catch
                    End Try
                End Try
            End If

            Dim rowCount = 0
            Dim loopRows As Integer
            UpdateFormStatus(frm, "Getting Queue count.  This may take a few minutes.")
            ' The count is taken once up front and drives how many batches run. Rows posted while
            ' the loop runs are not counted in that total.
            Dim queueCount = Execute_Scalar_Integer("select count(1) from raldaVia_Queue where PostedDate is not null")
            ' rowCount grows by the batch size rather than by rows actually deleted. For example,
            ' with 25000 posted rows the batches run at 10000, 20000 and 30000, so there are three
            ' deletes and the loop stops. With a count of zero the loop never starts.
            Do While rowCount < queueCount
                ' The inner For only cycles the status text through one to ten dots. The Exit For
                ' makes the outer Do re-test the same rowCount condition and end.
                For loopRows = 1 To 10
                    UpdateFormStatus(frm, "Deleting posted Queue records" & New String(".", loopRows))
                    rowCount += 10000
                    ' Deleting through a TOP derived table limits each statement to 10000 rows.
                    Execute_Sql("delete t from (select top 10000 * from raldaVia_Queue where PostedDate is not null) t")
                    If rowCount >= queueCount Then Exit For
                Next
            Loop

            rowCount = 0
            UpdateFormStatus(frm, "Getting Activity count.  This may take up to 10 minutes.  Start time: " & Date.Now.ToLongTimeString)
            ' Same batching scheme as the queue pass, but the rows are kept and only the blob
            ' column is set to null. The filter on non-null data makes each batch move on to rows
            ' not yet cleared.
            Dim activityCount = Execute_Scalar_Integer("select count(1) from raldaVia_Activity where ActivityData is not null")
            Do While rowCount < activityCount
                For loopRows = 1 To 10
                    UpdateFormStatus(frm, "Removing unused Activity blobs" & New String(".", loopRows))
                    rowCount += 10000
                    Execute_Sql("update t set ad = null from (select top 10000 ActivityData ad from raldaVia_Activity where ActivityData is not null) t")
                    If rowCount >= activityCount Then Exit For
                Next
            Loop

            If frm IsNot Nothing Then frm.Dispose()
        Catch ex As Exception
            ' The form is disposed before the exception is rethrown. The inner Try swallows any
            ' failure from Dispose, including when no form was created, so the original error
            ' still reaches the caller.
            Try
                frm.Dispose()
            Catch
            End Try
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Called with Nothing when the caller passed no window handle; in that case status updates are
    ''' silently dropped.
    ''' </summary>
    Private Sub UpdateFormStatus(ByRef frm As QuickBooks.frmQBSync, status As String)
        If frm IsNot Nothing Then
            frm.Set_Status(status)
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a '...' T-SQL literal. A Nothing input
    ''' becomes an empty string. Example: O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function Sql_Literal(ByVal pValue As String) As String
        Return If(pValue, String.Empty).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Doubles closing brackets so a name can sit inside [...] quoting. Where the bracketed name is
    ''' itself inside an N'...' literal, callers apply Sql_Literal on top. Example: a]b'c becomes
    ''' a]]b'c, and then a]]b''c.
    ''' </summary>
    Private Shared Function Sql_Name(ByVal pValue As String) As String
        Return If(pValue, String.Empty).Replace("]", "]]")
    End Function

    Public Property CommandTimeoutSeconds As Integer
        Get
            Return m_CommandTimeoutSeconds
        End Get
        Set(value As Integer)
            m_CommandTimeoutSeconds = value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The Database class manages all the regular differences between Access and Sql Server so that the programmer doesn't have to continually consider the cases and
    ''' write custom code for every type to handle the special cases and the regular numbers of the sql statements.  All Access cases that are handled automatically
    ''' have an IsSqlServer condition.  Always use a conditionaly when adding a method the same as is done below.
    ''' </summary>
    Public Sub New(ByVal pAccessFileName As String)
        ' Only the file name is stored. No server settings are filled in, so the Execute_ helpers
        ' take their Access branches.
        IsSqlServer = False
        m_ConnectionString = pAccessFileName
    End Sub

    Public Sub New(ByVal pServerName As String, ByVal pDatabaseName As String)
        IsSqlServer = True
        m_ServerName = pServerName
        m_DatabaseName = pDatabaseName
        ' Empty user name and password are passed to the wrapper's connection-string builder.
        m_ConnectionString = MiroRia.Data.Database.Get_Sql_ConnectionString(pServerName, pDatabaseName, String.Empty, String.Empty)
    End Sub


    Public Sub New(ByVal pServerName As String, ByVal pDatabaseName As String, ByVal pUserName As String, ByVal pPassword As String)
        IsSqlServer = True
        m_ServerName = pServerName
        m_DatabaseName = pDatabaseName
        m_UserName = pUserName
        m_Password = pPassword
        m_ConnectionString = MiroRia.Data.Database.Get_Sql_ConnectionString(pServerName, pDatabaseName, pUserName, pPassword)
    End Sub

    Public Function Database_Exists(ByVal pDatabaseName As String) As Boolean
        ' Queries sysdatabases from master and compares names case-insensitively in .NET, so the
        ' result does not depend on server collation.
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            Dim sql As String = "use [master];" & vbCrLf & _
                                "select [name] as database_name from sysdatabases;"
            Using dt As DataTable = cn.Execute_DataTable(sql)
                For Each dbRow As DataRow In dt.Rows
                    If dbRow("database_name").ToString.ToLower.CompareTo(pDatabaseName.ToLower) = 0 Then Return True
                Next
            End Using
        End Using
        Return False
    End Function

    Public Function Index_Exists(ByVal pTableName As String, ByVal pIndexName As String) As Boolean
        ' The table check comes first, so a missing table returns False instead of running the
        ' index query against a null object id.
        If Not Table_Exists(pTableName) Then Return False
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            ' The index name is matched with LIKE, so % or _ in pIndexName can return extra rows.
            ' The loop below still requires an exact case-insensitive name match before returning
            ' True.
            Dim sql As String = String.Format("SELECT si.name FROM sys.objects so JOIN sys.indexes si ON so.object_id = si.object_id WHERE so.object_id = OBJECT_ID(N'[dbo].[{0}]') AND so.type in (N'U') AND si.name like '{1}';", Sql_Literal(Sql_Name(pTableName)), Sql_Literal(pIndexName))
            Using dt As DataTable = cn.Execute_DataTable(sql)
                For Each ixRow As DataRow In dt.Rows
                    If ixRow("name").ToString.ToLower.CompareTo(pIndexName.ToLower) = 0 Then Return True
                Next
            End Using
        End Using
        Return False
    End Function

    Public Function Table_Exists(ByVal pTableName As String) As Boolean
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            ' OBJECT_ID returns null for a missing object, so no row comes back. Type U restricts
            ' the match to user tables in the dbo schema.
            Dim sql As String = "SELECT [name] FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & Sql_Literal(Sql_Name(pTableName)) & "]') AND type in (N'U');"
            Using dt As DataTable = cn.Execute_DataTable(sql)
                For Each tbRow As DataRow In dt.Rows
                    If tbRow("name").ToString.ToLower.CompareTo(pTableName.ToLower) = 0 Then Return True
                Next
            End Using
        End Using
        Return False
    End Function

    Public Function Field_Exists(ByVal pTableName As String, ByVal pFieldName As String) As Boolean
        ' The always-false WHERE returns no rows but still fills the column schema, so only the
        ' column names are read. The query goes through Execute_DataTable, so it follows
        ' IsSqlServer and can also run against Access.
        Dim sql As String = "select top 1 * from [" & Sql_Name(pTableName) & "] where 1 = 2"
        Using dt As DataTable = Execute_DataTable(sql)
            For Each col As DataColumn In dt.Columns
                If col.ColumnName.ToLower = pFieldName.ToLower Then Return True
            Next
        End Using
        Return False
    End Function

    Public Function AlterNTextFieldToNVarChar(tableName As String, fieldName As String) As Boolean
        ' Brackets are stripped only for the catalog lookup. The bracketed or bare form is kept in
        ' the ALTER so reserved-word column names still work there. Returns True only when a
        ' conversion was issued.
        Dim pureFieldName = fieldName.Replace("[", String.Empty).Replace("]", String.Empty)
        If FieldTypeName(tableName, pureFieldName) = "ntext" Then
            Execute_Sql(String.Format("alter table dbo.{0} alter column {1} nvarchar(max) null", tableName, fieldName))
            Return True
        End If
        Return False
    End Function

    Public Function AlterImageFieldToVarBinary(tableName As String, fieldName As String) As Boolean
        ' Here the field name is used unchanged both in the lookup and in the ALTER, so it must be
        ' passed without brackets for the ntext-style lookup to find it.
        If FieldTypeName(tableName, fieldName) = "image" Then
            Execute_Sql(String.Format("alter table dbo.{0} alter column {1} varbinary(max) null", tableName, fieldName))
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the column's system type name, such as ntext, image or nvarchar. It returns an empty
    ''' string when the column is not found, or when more than one row matches, which happens if
    ''' tables with the same name exist in different schemas.
    ''' </summary>
    Public Function FieldTypeName(tableName As String, fieldName As String) As String
        Dim sql = String.Format("select type_name(c.system_type_id) from sys.tables t join sys.columns c on t.object_id = c.object_id where t.name = '{0}' and c.name = '{1}'", Sql_Literal(tableName), Sql_Literal(fieldName))
        Using dt = Execute_DataTable(sql)
            If dt.Rows.Count = 1 Then
                If IsDBNull(dt.Rows(0)(0)) Then
                    Return String.Empty
                Else
                    Return CStr(dt.Rows(0)(0))
                End If
            End If
            Return String.Empty
        End Using
    End Function

    Public Sub AlterNVarCharSize(ByVal pTableName As String, ByVal pFieldName As String, ByVal pDesiredCharacterSize As Integer, isNullable As Boolean)
        ' max_length in sys.columns is in bytes, and nvarchar uses two bytes per character. So a
        ' desired size of 50 is compared with 100. An nvarchar(max) column reports -1 and a
        ' missing column reports 0, and in both cases the ALTER is issued.
        If Field_Size(pTableName, pFieldName) <> pDesiredCharacterSize * 2 Then
            ' IIf returns Nothing for nullable columns, which String.Format renders as empty text.
            ' The result is "nvarchar(50) null" or "nvarchar(50) not null".
            Dim sql As String = String.Format("alter table dbo.{0} alter column {1} nvarchar({2}) {3}null", pTableName, pFieldName, pDesiredCharacterSize.ToString, IIf(isNullable, Nothing, "not "))
            Execute_Sql(sql)
        End If
    End Sub

    ''' <summary>
    ''' Returns the column's length in bytes, or 0 when the column is not found or the name matches
    ''' more than one table.
    ''' </summary>
    Public Function Field_Size(ByVal pTableName As String, ByVal pFieldName As String) As Integer
        Dim sql As New System.Text.StringBuilder
        sql.AppendLine("select c.max_length")
        sql.AppendLine("from sys.tables as t inner join sys.columns as c on t.object_id = c.object_id")
        sql.AppendLine("where t.name = '" & Sql_Literal(pTableName) & "' and c.name = '" & Sql_Literal(pFieldName) & "';")
        Using dt As DataTable = Execute_DataTable(sql.ToString)
            If dt.Rows.Count = 1 Then
                If IsDBNull(dt.Rows(0)(0)) Then
                    Return 0
                Else
                    Return CInt(dt.Rows(0)(0))
                End If
            Else
                Return 0
            End If
        End Using
    End Function

    Public Function Stored_Procedure_Exists(ByVal pSProcName As String) As Boolean
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            ' Types P and PC cover T-SQL and CLR stored procedures.
            Dim sql As String = "SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & Sql_Literal(Sql_Name(pSProcName)) & "]') AND type in (N'P', N'PC');"
            Using dt As DataTable = cn.Execute_DataTable(sql)
                For Each spRow As DataRow In dt.Rows
                    If spRow("name").ToString.ToLower.CompareTo(pSProcName.ToLower) = 0 Then Return True
                Next
            End Using
        End Using
        Return False
    End Function

    Public Function Function_Exists(ByVal pFunctionName As String) As Boolean
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            ' The type list covers scalar, inline and table-valued T-SQL functions and CLR scalar
            ' and table functions.
            Dim sql As String = "SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & Sql_Literal(Sql_Name(pFunctionName)) & "]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT');"
            Using dt As DataTable = cn.Execute_DataTable(sql)
                For Each func As DataRow In dt.Rows
                    If func("name").ToString.ToLower.CompareTo(pFunctionName.ToLower) = 0 Then Return True
                Next
            End Using
        End Using
        Return False
    End Function

    Public Function View_Exists(ByVal pViewName As String) As Boolean
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            Dim sql As String = "SELECT * FROM sys.views WHERE object_id = OBJECT_ID(N'[dbo].[" & Sql_Literal(Sql_Name(pViewName)) & "]')"
            Using dt As DataTable = cn.Execute_DataTable(sql)
                For Each view As DataRow In dt.Rows
                    If view("name").ToString.ToLower.CompareTo(pViewName.ToLower) = 0 Then Return True
                Next
            End Using
        End Using
        Return False
    End Function

    Public Function ForeignKeyWithCascadeDelete_Exists(pForeignKeyName As String) As Boolean
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            ' In sys.foreign_keys, delete_referential_action 1 means ON DELETE CASCADE. A key with
            ' any other delete action returns False.
            Dim sql As String = "select [name] from sys.foreign_keys where object_id = OBJECT_ID(N'[dbo].[" & Sql_Literal(Sql_Name(pForeignKeyName)) & "]') and delete_referential_action = 1"
            ' OBJECT_ID yields at most one object, so only the first row is read.
            Using dr = cn.Execute_DataReader(sql, CommandBehavior.Default)
                If dr.Read Then
                    Dim fkName = dr.GetString(0)
                    If Not String.IsNullOrWhiteSpace(fkName) Then
                        If fkName.ToLower.CompareTo(pForeignKeyName.ToLower) = 0 Then Return True
                    End If
                End If
            End Using
        End Using
        Return False
    End Function

    Public Function DefaultConstraint_Exists(pDefaultConstraintName As String) As Boolean
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            ' Default constraints are schema-scoped objects, so they are looked up by name alone,
            ' without their table.
            Dim sql As String = "select [name] from sys.default_constraints where object_id = OBJECT_ID(N'[dbo].[" & Sql_Literal(Sql_Name(pDefaultConstraintName)) & "]')"
            Using dr = cn.Execute_DataReader(sql, CommandBehavior.Default)
                If dr.Read Then
                    Dim fkName = dr.GetString(0)
                    If Not String.IsNullOrWhiteSpace(fkName) Then
                        If fkName.ToLower.CompareTo(pDefaultConstraintName.ToLower) = 0 Then Return True
                    End If
                End If
            End Using
        End Using
        Return False
    End Function

    Public Function ForeignKey_Exists(ByVal pForeignKeyName As String) As Boolean
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            Dim sql As String = "select [name] from sys.foreign_keys where object_id = OBJECT_ID(N'[dbo].[" & Sql_Literal(Sql_Name(pForeignKeyName)) & "]')"

            Using dr = cn.Execute_DataReader(sql, CommandBehavior.Default)
                If dr.Read Then
                    Dim fkName = dr.GetString(0)
                    If Not String.IsNullOrWhiteSpace(fkName) Then
                        If fkName.ToLower.CompareTo(pForeignKeyName.ToLower) = 0 Then Return True
                    End If
                End If
            End Using
        End Using
        Return False
    End Function

    Public Function Trigger_Exists(ByVal pTriggerName As String) As Boolean
        Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            ' Only triggers in the dbo schema are found, because the object id is resolved as
            ' [dbo].[name].
            Dim sql As String = "SELECT * FROM sys.triggers WHERE object_id = OBJECT_ID(N'[dbo].[" & Sql_Literal(Sql_Name(pTriggerName)) & "]')"
            Using dt As DataTable = cn.Execute_DataTable(sql)
                For Each trig As DataRow In dt.Rows
                    If trig("name").ToString.ToLower.CompareTo(pTriggerName.ToLower) = 0 Then Return True
                Next
            End Using
        End Using
        Return False
    End Function

    ''' <summary>
    ''' Adds every database name except the system databases to the combo box. Existing items are
    ''' kept, so callers must clear the box first to avoid duplicates.
    ''' </summary>
    Public Sub Get_Database_List(ByRef pComboBox As ComboBox)
        Using cn As MiroRia.Data.Database = New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
            Dim sql As String = "use [master];" & vbCrLf & _
                                "select [name] as database_name from sysdatabases;"
            Using dt As DataTable = cn.Execute_DataTable(sql)
                For Each dbRow As DataRow In dt.Rows
                    Dim dbName As String = dbRow("database_name").ToString
                    If Not InvalidDbNames.Contains("," & dbName.ToLower & ",") Then
                        pComboBox.Items.Add(dbName)
                    End If
                Next
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Any existing database of this name is dropped and recreated empty, so all its data is lost.
    ''' </summary>
    Public Sub New_Sql_Server_Database(ByVal pDatabaseName As String) Implements IDatabase.New_Sql_Server_Database
        Try
            Using cn As New MiroRia.Data.Database(DATABASE_TYPE.SQL_SERVER, m_ConnectionString)
                Dim sql As New System.Text.StringBuilder
                'First try and kill any other connections.
                sql.AppendLine("USE master;")
                sql.AppendLine("IF DB_ID (N'" & Sql_Literal(pDatabaseName) & "') IS NOT NULL BEGIN")
                ' SINGLE_USER WITH ROLLBACK IMMEDIATE disconnects other sessions and rolls back
                ' their work. Without it, DROP DATABASE fails while anyone is connected.
                sql.AppendLine("    ALTER DATABASE [" & Sql_Name(pDatabaseName) & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE")
                sql.AppendLine("    DROP DATABASE [" & Sql_Name(pDatabaseName) & "];")
                sql.AppendLine("END")
                cn.Execute_NonQuery(sql.ToString)
                sql = New System.Text.StringBuilder
                sql.AppendLine("USE master;")
                sql.AppendLine("CREATE DATABASE [" & Sql_Name(pDatabaseName) & "];")
                cn.Execute_NonQuery(sql.ToString)
                sql = New System.Text.StringBuilder
                sql.AppendLine("USE master;")
                ' A database created without file options gets a data file whose logical name
                ' equals the database name, and that row is what this query looks up.
                sql.AppendLine("SELECT name, size, size*1.0/128 AS [Size in MBs]")
                sql.AppendLine("FROM sys.master_files")
                sql.AppendLine("WHERE name = N'" & Sql_Literal(pDatabaseName) & "';")
                Using dt As DataTable = cn.Execute_DataTable(sql.ToString)
                    ' Throws only when a row comes back whose name differs from the requested
                    ' name, with the comparison case-sensitive. No row at all does not throw.
                    If dt.Rows.Count > 0 AndAlso dt.Rows(0)("name").ToString.CompareTo(pDatabaseName) <> 0 Then
                        Throw New Exception("The Sql Server database '" & pDatabaseName & "' was not created.")
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' The new exception's message carries the full text of the original, including its
            ' stack trace, but the original is not attached as InnerException.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Each read returns a new wrapper instance. The caller owns it and must dispose it.
    ''' </summary>
    Public ReadOnly Property SSDb() As MiroRia.Data.Database
        Get
            If IsSqlServer Then
                Return New MiroRia.Data.Database(m_DbType, m_ConnectionString)
            Else
                Return New MiroRia.Data.Database(DATABASE_TYPE.ACCESS, m_ConnectionString)
            End If
        End Get
    End Property

    Public Sub Execute_Sql(ByVal pSql As String)
        If IsSqlServer Then
            ' A fresh connection is opened and disposed for every statement. Consecutive calls
            ' therefore do not share a transaction or session settings such as temp tables.
            Using cn As New MiroRia.Data.Database(m_DbType, m_ConnectionString)
                cn.CommandTimeoutSeconds = m_CommandTimeoutSeconds
                cn.Execute_NonQuery(pSql)
            End Using
        Else
            Using cn As New MiroRia.Data.Database(DATABASE_TYPE.ACCESS, m_ConnectionString)
                cn.Execute_NonQuery(pSql)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The name/value pairs are handed to the wrapper as command parameters alongside the SQL text.
    ''' </summary>
    Public Sub Execute_Sql(ByVal pSql As String, ByVal pParms As List(Of KeyValuePair(Of String, Object)))
        If IsSqlServer Then
            Using cn As New MiroRia.Data.Database(m_DbType, m_ConnectionString)
                cn.CommandTimeoutSeconds = m_CommandTimeoutSeconds
                cn.Execute_NonQuery(pSql, pParms)
            End Using
        Else
            Using cn As New MiroRia.Data.Database(DATABASE_TYPE.ACCESS, m_ConnectionString)
                cn.Execute_NonQuery(pSql, pParms)
            End Using
        End If
    End Sub

    Public Function Execute_DataTable(ByVal pSql As String) As DataTable
        If IsSqlServer Then
            Using cn As New MiroRia.Data.Database(m_DbType, m_ConnectionString)
                cn.CommandTimeoutSeconds = m_CommandTimeoutSeconds
                ' Returning inside Using disposes the connection after the table is filled. A
                ' DataTable is disconnected, so the caller can still read it.
                Return cn.Execute_DataTable(pSql)
            End Using
        Else
            Using cn As New MiroRia.Data.Database(DATABASE_TYPE.ACCESS, m_ConnectionString)
                Return cn.Execute_DataTable(pSql)
            End Using
        End If
    End Function

    ''' <summary>
    ''' The supplied timeout replaces the class-wide setting for this one SQL Server call only. It
    ''' is ignored for Access.
    ''' </summary>
    Public Function Execute_DataTable(ByVal pSql As String, pCommandTimeoutSeconds As Integer) As DataTable
        If IsSqlServer Then
            Using cn As New MiroRia.Data.Database(m_DbType, m_ConnectionString)
                cn.CommandTimeoutSeconds = pCommandTimeoutSeconds
                Return cn.Execute_DataTable(pSql)
            End Using
        Else
            Using cn As New MiroRia.Data.Database(DATABASE_TYPE.ACCESS, m_ConnectionString)
                Return cn.Execute_DataTable(pSql)
            End Using
        End If
    End Function

    Public Function Execute_Scalar_Integer(ByVal pSql As String) As Integer
        If IsSqlServer Then
            Using cn As New MiroRia.Data.Database(m_DbType, m_ConnectionString)
                cn.CommandTimeoutSeconds = m_CommandTimeoutSeconds
                Return cn.Execute_Scalar_Integer(pSql)
            End Using
        Else
            Using cn As New MiroRia.Data.Database(DATABASE_TYPE.ACCESS, m_ConnectionString)
                Return cn.Execute_Scalar_Integer(pSql)
            End Using
        End If
    End Function

    ''' <summary>
    ''' Each of the four credential setters forces SQL Server mode and rebuilds the connection
    ''' string from all four stored values. The order in which they are set therefore does not
    ''' change the final string.
    ''' </summary>
    Public Property ServerName() As String Implements IDatabase.ServerName
        Get
            Return m_ServerName
        End Get
        Set(ByVal value As String)
            m_ServerName = value
            IsSqlServer = True
            m_ConnectionString = MiroRia.Data.Database.Get_Sql_ConnectionString(m_ServerName, m_DatabaseName, m_UserName, m_Password)
        End Set
    End Property

    Public Property DatabaseName() As String Implements IDatabase.DatabaseName
        Get
            Return m_DatabaseName
        End Get
        Set(ByVal value As String)
            m_DatabaseName = value
            IsSqlServer = True
            m_ConnectionString = MiroRia.Data.Database.Get_Sql_ConnectionString(m_ServerName, m_DatabaseName, m_UserName, m_Password)
        End Set
    End Property

    Public Property UserName() As String Implements IDatabase.UserName
        Get
            Return m_UserName
        End Get
        Set(ByVal value As String)
            m_UserName = value
            IsSqlServer = True
            m_ConnectionString = MiroRia.Data.Database.Get_Sql_ConnectionString(m_ServerName, m_DatabaseName, m_UserName, m_Password)
        End Set
    End Property

    Public Property Password() As String Implements IDatabase.Password
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
            IsSqlServer = True
            m_ConnectionString = MiroRia.Data.Database.Get_Sql_ConnectionString(m_ServerName, m_DatabaseName, m_UserName, m_Password)
        End Set
    End Property

    ''' <summary>
    ''' Compares the version stored in the database with the version this assembly expects. When
    ''' they are equal it returns OK. A newer database warns the user and returns Override. An older
    ''' database asks for consent and then runs the upgrade against this instance.
    ''' </summary>
    Public Function Check_If_Up_To_Date(pOdbcConnectionString As String, pAccessHWnd As Integer) As IDatabase.VERSION_CHECK_RESULT Implements IDatabase.Check_If_Up_To_Date
        split_ODBC(pOdbcConnectionString)

        Dim sql As String = "select db_version from USysInfo;"
        ' Reads the first cell of the version table, so the table must hold at least one row.
        Dim tmpVersion As New DbVersion(Execute_DataTable(sql).Rows(0)(0).ToString)
        Dim curVersion As New DbVersion(Conversion.CurrentDbVersion)
        Dim compareResult As Integer = tmpVersion.CompareTo(curVersion)
        If compareResult = 0 Then
            Return IDatabase.VERSION_CHECK_RESULT.OK
        ElseIf compareResult > 0 Then
            'DB Version is newer than assembly!!!!!  PROMPT
            Dim msg As New System.Text.StringBuilder
            msg.AppendLine("Another user in your office has updated to database version " & tmpVersion.ToString & " of CylaRen. To prevent incompatibilities between program versions, and receive the latest")
            msg.AppendLine("features and fixes, it is advised that this computer is also updated. Please contact your administrator for assistance with the update process.")
            msg.AppendLine(vbCrLf & "It is advised that all workstations are updated at the same time to prevent incompatibilities between program versions")
            ' Any button other than OK leaves the versions mismatched. OK lets the caller continue
            ' against the newer database.
            If MsgBox(msg.ToString, MsgBoxStyle.Exclamation, "CylaRen") <> MsgBoxResult.Ok Then Return IDatabase.VERSION_CHECK_RESULT.Mismatched
            Return IDatabase.VERSION_CHECK_RESULT.Override
        Else
            ' DB Version is older than assembly.  PROMPT
            Dim msg As New System.Text.StringBuilder
            msg.AppendLine("In order to complete the update process, your SQL database will also receive an update.")
            msg.AppendLine("This process may take a few minutes and will require the use of this computer. Please press OK to complete the update process.")
            If MsgBox(msg.ToString, MsgBoxStyle.Exclamation, "CylaRen") <> MsgBoxResult.Ok Then Return IDatabase.VERSION_CHECK_RESULT.Mismatched
            Dim conv As Conversion = New Conversion
            ' The conversion runs through this object, so it uses the connection settings that
            ' split_ODBC just parsed.
            conv.TargetDb = Me
            conv.AccessHWnd = pAccessHWnd
            If conv.Upgrade_Database() Then
                MsgBox("The upgrade was successful.", MsgBoxStyle.Information, "CylaRen")
                Return IDatabase.VERSION_CHECK_RESULT.Updated
            Else
                MsgBox("The upgrade was NOT successful.", MsgBoxStyle.Critical, "CylaRen")
                Return IDatabase.VERSION_CHECK_RESULT.Mismatched
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the first name of the form source.NNNNNew that does not exist on disk, trying 0000
    ''' up to 1000. For example, data.mdb gives data.mdb.0000New. If all of them exist, the last
    ''' candidate, .1000New, is returned.
    ''' </summary>
    Private Function get_Target_Database_Name(ByVal pSourceAccessFileName As String) As String
        Dim retString As String = String.Empty
        For i As Integer = 0 To 1000
            retString = pSourceAccessFileName & "." & CStr(i).PadLeft(4, "0"c) & "New"
            If Not IO.File.Exists(retString) Then
                Exit For
            End If
        Next
        Return retString
    End Function

    Private Sub split_ODBC(sODBC As String)
        ' The ODBC string is converted first so that SqlConnectionStringBuilder can parse it into
        ' its parts.
        m_ConnectionString = MiroRia.Data.Database.SQLServer_ODBC_to_OLEDB(sODBC)
        Dim cs As New System.Data.SqlClient.SqlConnectionStringBuilder(m_ConnectionString)
        m_ServerName = cs.DataSource
        m_DatabaseName = cs.InitialCatalog
        ' With integrated security the stored credentials are cleared so that they do not carry
        ' over from an earlier connection.
        If cs.IntegratedSecurity = True Then
            m_UserName = String.Empty
            m_Password = String.Empty
        Else
            m_UserName = cs.UserID
            m_Password = cs.Password
        End If
        ' The fields are assigned directly rather than through the property setters, so the
        ' converted connection string is kept instead of being rebuilt from its parts.
        m_DbType = DATABASE_TYPE.SQL_SERVER
        IsSqlServer = True
    End Sub

    Public Sub New_Fleet_Db(pIsOfflineFleet As Boolean) Implements IDatabase.New_Fleet_Db
        ' Points at the named instance on the local machine. Each setter rebuilds the connection
        ' string, still with the previous database name.
        ServerName = My.Computer.Name & "\cylaren"
        UserName = "sa"
        Password = "<sa-password>"

        Dim dbName As String
        If pIsOfflineFleet Then dbName = "SSOfflineFleet" Else dbName = "SSOffline"

        ' The database is created before DatabaseName is switched. Creation therefore runs on the
        ' earlier connection settings, and only the blank-schema build that follows targets the
        ' new database.
        New_Sql_Server_Database(dbName)
        DatabaseName = dbName
        Dim conv As New Conversion
        conv.TargetDb = Me
        conv.Create_Blank_Database(False)
    End Sub

    ' To detect redundant calls
    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        ' The class holds no unmanaged resources, so disposal only records that it has run.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Calls the overridable overload and suppresses finalization, following the standard
        ' IDisposable pattern.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
