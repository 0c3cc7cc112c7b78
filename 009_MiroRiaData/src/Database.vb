' Runs SQL against SQL Server, Access (through OleDb) or ODBC through a single class, choosing the
' connection, command, adapter and parameter classes from the stored database type. Each execute
' call opens its own connection through Get_Connection, which retries the open, and closes it when
' the call ends; the data reader is the exception and leaves the connection to the reader. The
' plain variants close and dispose the connection explicitly and force a garbage collection, while
' the _Fast variants dispose it with Using, and some of them retry failed SQL Server calls. Shared
' helpers build connection strings from configuration entries, ODBC-style strings and registry DSN
' entries.
Imports System.Configuration
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO
Imports System.Reflection

Public Class Database
    Implements IDisposable

    ''' <summary>
    ''' Decides which ADO.NET classes Get_Connection, Create_Cmd and the adapter code create, so it
    ''' must agree with the form of m_ConnectionString.
    ''' </summary>
    Private m_DatabaseType As DataObject.DATABASE_TYPE = DataObject.DATABASE_TYPE.Unknown
    Private m_ConnectionString As String = String.Empty
    ''' <summary>
    ''' Create_Cmd applies this to every command it builds; caller-built commands get it only when
    ''' OverrideCommandTimeout is True.
    ''' </summary>
    Private m_CommandTimeoutSeconds As Integer = 30
    ''' <summary>
    ''' When True, each execute method replaces the command's own CommandTimeout with
    ''' CommandTimeoutSeconds before running it.
    ''' </summary>
    Public Property OverrideCommandTimeout As Boolean = False

    ''' <summary>
    ''' For MSAccess the second argument is a database file name or path rather than a full
    ''' connection string; it is wrapped into an OleDb string here.
    ''' </summary>
    Public Sub New(pDatabaseType As DataObject.DATABASE_TYPE, pConnectionString As String)
        m_DatabaseType = pDatabaseType
        If m_DatabaseType = DataObject.DATABASE_TYPE.MSAccess Then
            m_ConnectionString = Access_Connection_String(pConnectionString)
        Else
            m_ConnectionString = pConnectionString
        End If
    End Sub

    ''' <summary>
    ''' The name must exist under connectionStrings in the configuration; otherwise the lookup
    ''' returns Nothing and the following calls throw a NullReferenceException.
    ''' </summary>
    Public Sub New(pConnectionStringName As String)
        Dim cs = ConfigurationManager.ConnectionStrings(pConnectionStringName)
        m_DatabaseType = DatabaseType_From_ConnectionStringSetting(cs)
        m_ConnectionString = ConnectionString_From_ConnectionStringSetting(m_DatabaseType, cs)
    End Sub

    ''' <summary>
    ''' Replaces the string as given, with no Access wrapping and no change to DatabaseType; later
    ''' calls open connections with the new value.
    ''' </summary>
    Public WriteOnly Property SetCurrentConnectionString As String
        Set(value As String)
            m_ConnectionString = value
        End Set
    End Property

    Public ReadOnly Property CurrentConnectionString As String
        Get
            Return m_ConnectionString

        End Get
    End Property

    ''' <summary>
    ''' Matches the provider name by suffix or substring, and anything unmatched, including an empty
    ''' provider, is treated as MSSQL. For example, System.Data.SqlClient gives MSSQL, and
    ''' Microsoft.ACE.OLEDB.12.0 matches .ACE. and gives MSAccess.
    ''' </summary>
    Public Shared Function DatabaseType_From_ConnectionStringSetting(pCss As ConnectionStringSettings) As DataObject.DATABASE_TYPE
        Dim p As String = pCss.ProviderName

        If p.EndsWith(".MySqlClient") Then Return DataObject.DATABASE_TYPE.MySQL
        If p.EndsWith(".SqlClient") Then Return DataObject.DATABASE_TYPE.MSSQL
        If p.Contains(".Jet.") Then Return DataObject.DATABASE_TYPE.MSAccess
        If p.Contains(".ACE.") Then Return DataObject.DATABASE_TYPE.MSAccess
        Return DataObject.DATABASE_TYPE.MSSQL
    End Function

    Public Shared Function ConnectionString_From_ConnectionStringSetting(ByVal pType As DataObject.DATABASE_TYPE, pCss As ConnectionStringSettings) As String
        Select Case pType
            ' For Access the configured connection string holds only the database file path, which
            ' becomes the OleDb Data Source next to the provider found in the registry.
            Case DataObject.DATABASE_TYPE.MSAccess
                Dim b As New OleDbConnectionStringBuilder()
                b("Provider") = get_Access_Data_Provider()
                b("Data Source") = pCss.ConnectionString
                Return b.ConnectionString

            Case DataObject.DATABASE_TYPE.MSSQL
                '  assume the css connection string contains all the needed info
                Return pCss.ConnectionString

            Case DataObject.DATABASE_TYPE.MySQL
                '  assume the css connection string contains all the needed info
                Return pCss.ConnectionString

            Case Else
                Return pCss.ConnectionString

        End Select

    End Function

    Public ReadOnly Property DatabaseType As DataObject.DATABASE_TYPE
        Get
            Return m_DatabaseType

        End Get
    End Property

    ''' <summary>
    ''' A name without a backslash is looked up recursively under the folder of the executing
    ''' assembly, and the first file returned is used. When the name contains a backslash, or no
    ''' file is found, the name is used unchanged as the data source.
    ''' </summary>
    Private Function Access_Connection_String(ByVal pDatabaseName As String) As String
        Dim cString As String = String.Empty

        '  just the file name - look for the file in the app directory
        If pDatabaseName.Contains("\") = False Then
            Dim f As FileInfo = New IO.FileInfo(Assembly.GetExecutingAssembly().Location)
            Dim flist() As FileInfo = f.Directory.GetFiles(pDatabaseName, System.IO.SearchOption.AllDirectories)
            If flist.Length > 0 Then
                cString = flist(LBound(flist)).FullName
            End If
        End If

        If cString.Length = 0 Then cString = pDatabaseName

        Dim b As New OleDbConnectionStringBuilder()
        b.Provider = get_Access_Data_Provider()
        b.DataSource = cString
        Return b.ConnectionString

    End Function

    Private Shared Function get_Access_Data_Provider() As String
        '  determine the data provider for the installed version of ms access
        Dim s As String = If(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\Microsoft.ACE.OLEDB.12.0", "", "Missing"), "Missing").ToString()
        If (s.ToLower().CompareTo("microsoft.ace.oledb.12.0") = 0) Then Return "Microsoft.ACE.OLEDB.12.0"

        s = If(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\Microsoft.Jet.OLEDB.4.0", "", "Missing"), "Missing").ToString()
        If (s.ToLower().CompareTo("microsoft.jet.oledb.4.0") = 0) Then Return "Microsoft.Jet.OLEDB.4.0"

        ' Reached only when neither provider is registered, so any Access connection or connection
        ' string built here fails at this point.
        Throw New Exception("No Access data provider found.")

    End Function

    Public Property CommandTimeoutSeconds As Integer
        Get
            Return m_CommandTimeoutSeconds
        End Get
        Set(value As Integer)
            m_CommandTimeoutSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the provider-specific connection and opens it. A type with no branch that creates a
    ''' connection returns Nothing unopened, and several callers test for that.
    ''' </summary>
    Private Function Get_Connection() As IDbConnection
        Dim cn As IDbConnection = Nothing

        Select Case m_DatabaseType
            Case DataObject.DATABASE_TYPE.MSSQL
                cn = New SqlConnection(m_ConnectionString)
            Case DataObject.DATABASE_TYPE.MSAccess
                cn = New OleDbConnection(m_ConnectionString)
            Case DataObject.DATABASE_TYPE.ODBC
                cn = New OdbcConnection(m_ConnectionString)
            Case DataObject.DATABASE_TYPE.MySQL
            Case Else
                cn = New SqlConnection(m_ConnectionString)

        End Select

        If cn IsNot Nothing Then
            ' The counter runs 3, 2, 1, 0, which allows four open attempts with a 2-second pause
            ' after each of the first three failures. The fourth failure is rethrown, so a dead
            ' server delays the caller by at least 6 seconds before the error appears.
            Dim tryCount As Integer = 3
            Do While tryCount >= 0
                Try
                    cn.Open()
                    Exit Do
                Catch ex As Exception
                    If tryCount = 0 Then Throw
                    Thread.Sleep(2000)
                End Try
                tryCount -= 1
            Loop
        End If

        Return cn

    End Function

    ''' <summary>
    ''' Ownership of the open connection passes to the returned reader: with CloseConnection,
    ''' closing or disposing the reader closes the connection. The caller must therefore close the
    ''' reader.
    ''' </summary>
    Public Function Execute_DataReader(pCmd As IDbCommand, Optional pBehavior As CommandBehavior = CommandBehavior.Default) As IDataReader
        Dim cn As IDbConnection = Get_Connection()
        pCmd.Connection = cn
        If OverrideCommandTimeout Then pCmd.CommandTimeout = m_CommandTimeoutSeconds
        Try
            Return pCmd.ExecuteReader(CommandBehavior.CloseConnection Or pBehavior)
        Catch
            ' If ExecuteReader fails, no reader will ever own the connection, so it is disposed
            ' here before the error propagates.
            cn.Dispose()
            Throw
        End Try
    End Function

    Public Function Execute_DataReader(pSQL As String, Optional pBehavior As CommandBehavior = CommandBehavior.Default) As IDataReader
        Return Execute_DataReader(Create_Cmd(pSQL), pBehavior)
    End Function

    Public Function Execute_DataReader(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object)), Optional pBehavior As CommandBehavior = CommandBehavior.Default) As IDataReader
        Return Execute_DataReader(Create_Cmd(pSQL, pParms), pBehavior)
    End Function

    Public Function Execute_DataTable_Fast(pCmd As IDbCommand) As DataTable
        ' Returns only the first result set; a command that produces no result set leaves the
        ' DataSet without tables, and indexing Tables(0) then throws.
        Return Execute_DataSet_Fast(pCmd).Tables(0)

    End Function

    Public Function Execute_DataTable(pCmd As IDbCommand) As DataTable
        Return Execute_DataSet(pCmd).Tables(0)

    End Function

    Public Function Execute_DataTable_Fast(pSQL As String) As DataTable
        Return Execute_DataTable_Fast(Create_Cmd(pSQL))

    End Function

    Public Function Execute_DataTable(pSQL As String) As DataTable
        Return Execute_DataTable(Create_Cmd(pSQL))

    End Function

    Public Function Execute_DataTable_Fast(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As DataTable
        Return Execute_DataTable_Fast(Create_Cmd(pSQL, pParms))

    End Function

    Public Function Execute_DataTable(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As DataTable
        Return Execute_DataTable(Create_Cmd(pSQL, pParms))

    End Function

    Public Function Execute_DataSet_Fast(pSQL As String) As DataSet
        Return Execute_DataSet_Fast(Create_Cmd(pSQL))

    End Function

    ''' <summary>
    ''' The Using block disposes the connection on every path, including the early Return from the
    ''' SQL Server branch.
    ''' </summary>
    Public Function Execute_DataSet_Fast(pCmd As IDbCommand) As DataSet
        Dim adp As IDataAdapter = Nothing
        Dim ds As New DataSet

        '  size to data in ms sql and access
        ' http://stackoverflow.com/questions/4487384/idbcommand-idbdataadapter-and-iddatareader-in-c
        ' http://stackoverflow.com/questions/486751/idisposable-and-the-using-statement

        Using cn As IDbConnection = Get_Connection()
            Try
                pCmd.Connection = cn
                If OverrideCommandTimeout Then pCmd.CommandTimeout = m_CommandTimeoutSeconds
                Select Case m_DatabaseType
                    Case DataObject.DATABASE_TYPE.MSAccess
                        adp = New OleDbDataAdapter(pCmd)
                    Case DataObject.DATABASE_TYPE.ODBC
                        adp = New OdbcDataAdapter(pCmd)
                    Case DataObject.DATABASE_TYPE.MySQL
                        '  not tested but leaving here
                    Case Else
                        ' SQL Server fills and returns inside its own Using, so the adapter is
                        ' disposed as well; the OleDb and ODBC adapters fall through to the shared
                        ' Fill below.
                        Using sdad As New SqlDataAdapter(pCmd)
                            sdad.Fill(ds)
                            Return ds
                        End Using

                End Select

                ' Fill leaves an already-open connection open, so the connection is closed only
                ' when the enclosing Using disposes it.
                adp.Fill(ds)

            Finally
                adp = Nothing

            End Try
        End Using

        Return ds

    End Function

    ''' <summary>
    ''' Behaves like Execute_DataSet_Fast but closes and disposes the connection explicitly in
    ''' Finally and forces a collection on every call, including calls that fail.
    ''' </summary>
    Public Function Execute_DataSet(pCmd As IDbCommand) As DataSet
        Dim adp As IDataAdapter = Nothing
        Dim ds As New DataSet

        Dim cn As IDbConnection = Nothing
        cn = Get_Connection()

        pCmd.Connection = cn
        If OverrideCommandTimeout Then pCmd.CommandTimeout = m_CommandTimeoutSeconds
        Select Case m_DatabaseType
            Case DataObject.DATABASE_TYPE.MSSQL
                adp = New SqlDataAdapter(pCmd)
            Case DataObject.DATABASE_TYPE.MSAccess
                adp = New OleDbDataAdapter(pCmd)
            Case DataObject.DATABASE_TYPE.ODBC
                adp = New OdbcDataAdapter(pCmd)
            Case DataObject.DATABASE_TYPE.MySQL
            Case Else
                adp = New SqlDataAdapter(pCmd)

        End Select

        Try
            adp.Fill(ds)
        Finally
            adp = Nothing

            If cn.State <> ConnectionState.Closed Then
                cn.Close()
            End If
            cn.Dispose()

            ' Forces a blocking full garbage collection on each call, and Sleep(0) then gives up
            ' the remainder of the thread's time slice.
            GC.Collect()
            Thread.Sleep(0)

        End Try

        Return ds

    End Function

    Public Function Execute_DataSet(pSQL As String) As DataSet
        Return Execute_DataSet(Create_Cmd(pSQL))

    End Function

    ''' <summary>
    ''' Returns Nothing when Get_Connection yields no connection. The SqlException catch only
    ''' rethrows, so all errors reach the caller unchanged after Finally has closed the connection.
    ''' </summary>
    Public Function Execute_Scalar(pCmd As IDbCommand) As Object
        Dim rVal As Object = Nothing
        Dim cn As IDbConnection = Nothing

        Try
            cn = Get_Connection()
            '  connection make it to db already
            If cn IsNot Nothing Then
                pCmd.Connection = cn
                If OverrideCommandTimeout Then pCmd.CommandTimeout = m_CommandTimeoutSeconds
                rVal = pCmd.ExecuteScalar
            End If
            Return rVal

        Catch ex As SqlException
            Throw

        Finally
            If cn IsNot Nothing Then
                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
                GC.Collect()
            End If
            Thread.Sleep(0)

        End Try

    End Function

    ''' <summary>
    ''' Returns False, leaving value untouched, when the result is Nothing, DBNull or not numeric.
    ''' Numeric values are converted with Convert.ToInt32, which rounds halves to even (2.5 gives 2,
    ''' 3.5 gives 4) and throws OverflowException outside the Int32 range.
    ''' </summary>
    Public Function Execute_Scalar_Integer_Fast(cmd As SqlCommand, ByRef value As Integer, Optional retryDeadlock As Boolean = False) As Boolean

        Dim o As Object = Execute_Scalar_Fast(cmd, retryDeadlock)

        If o IsNot Nothing AndAlso IsDBNull(o) = False AndAlso IsNumeric(o) Then
            value = Convert.ToInt32(o)
            Return True
        Else
            Return False
        End If

    End Function

    Public Function Execute_Scalar_Date_Fast(pCmd As IDbCommand) As Date
        Dim o As Object = Execute_Scalar_Fast(pCmd)
        If o IsNot Nothing AndAlso IsDBNull(o) = False Then
            ' The Object is converted implicitly to Date; a Nothing or DBNull result yields the
            ' default Date value instead.
            Return o
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Because of the Conditional attribute, calls to this method are dropped from builds that do
    ''' not define DEBUG.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG")>
    Public Sub StackDump(Optional ByVal msg As String = Nothing, Optional ByVal maxDepth As Integer = 10)

    End Sub

    ''' <summary>
    ''' Deadlock retry applies only when retryDeadlock is True and the SqlException message
    ''' identifies a deadlock victim; every other exception is rethrown at once. The connection
    ''' stays open across attempts.
    ''' </summary>
    Public Function Execute_Scalar_Fast(pCmd As IDbCommand, Optional retryDeadlock As Boolean = False) As Object
        '  if a sql exception occurs we should throw an exception

        Dim counter As Integer

        Using cn As IDbConnection = Get_Connection()
            If cn IsNot Nothing Then
                pCmd.Connection = cn
                If OverrideCommandTimeout Then pCmd.CommandTimeout = m_CommandTimeoutSeconds
                counter = 0
                ' The counter rises before each attempt, and the error is rethrown once it reaches
                ' 6. With a deadlock every time, attempts 1 to 5 each wait 2 seconds and attempt 6
                ' throws, so the loop limit of 7 is never reached.
                Do While counter < 7
                    Try
                        counter += 1
                        Return pCmd.ExecuteScalar()

                    Catch ex As SqlClient.SqlException
                        If retryDeadlock = False Then Throw
                        If IsDeadlockError(ex) = False Then Throw
                        If counter >= 6 Then Throw
                        Thread.Sleep(2000)

                    End Try
                Loop
            End If
        End Using

        ' Reached only when Get_Connection returned Nothing, because every pass through the loop
        ' either returns or throws.
        Return Nothing

    End Function

    ''' <summary>
    ''' Detects a deadlock only by the text of the exception message, so the test depends on the
    ''' server reporting messages in English. Any error while reading the message counts as no
    ''' deadlock.
    ''' </summary>
    Private Function IsDeadlockError(sex As SqlException) As Boolean
        Try
            If sex.Message.Contains("deadlock victim") Then
                Return True
            End If
            Return False

        Catch
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Keeps one open connection for all attempts; each retry reruns the same command object with
    ''' its parameters unchanged.
    ''' </summary>
    Public Function Execute_NonQuery_Fast(pCmd As IDbCommand, Optional retry As Boolean = False) As Integer

        Using cn As IDbConnection = Get_Connection()
            pCmd.Connection = cn
            If OverrideCommandTimeout Then pCmd.CommandTimeout = m_CommandTimeoutSeconds

            ' super fudge 2012-05-24
            Dim retryCnt As Integer = 1

            ' With retry on, any SqlException is retried, not only deadlocks, up to six attempts
            ' with a 3-second wait after each failure but the last, which is rethrown. With retry
            ' off, the first failure is rethrown.
            Do While retryCnt <= 6
                Try
                    Return pCmd.ExecuteNonQuery()
                Catch ex As System.Data.SqlClient.SqlException
                    If retry = False OrElse retryCnt >= 6 Then Throw
                    Thread.Sleep(3000)
                End Try
                retryCnt += 1
            Loop

        End Using

    End Function

    Public Function Execute_Scalar_String_Fast(pSQL As String) As String
        Return Execute_Scalar_String_Fast(Create_Cmd(pSQL))

    End Function

    ''' <summary>
    ''' A Nothing or DBNull result becomes String.Empty; any other value is returned through its
    ''' ToString.
    ''' </summary>
    Public Function Execute_Scalar_String_Fast(pCmd As IDbCommand) As String
        Dim o As Object = Execute_Scalar_Fast(pCmd)
        If o IsNot Nothing AndAlso IsDBNull(o) = False Then
            Return o.ToString()
        Else
            Return String.Empty
        End If

    End Function

    Public Function Execute_Scalar_String(pCmd As IDbCommand) As String
        Dim s As String
        Dim o As Object = Execute_Scalar(pCmd)

        If o IsNot Nothing AndAlso _
                    IsDBNull(o) = False Then
            s = o.ToString()
        Else
            s = String.Empty
        End If

        Return s

    End Function

    Public Function Execute_Scalar_String(pSQL As String) As String
        Return Execute_Scalar_String(Create_Cmd(pSQL))

    End Function

    Public Function Execute_Scalar_String(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As String
        Return Execute_Scalar_String(Create_Cmd(pSQL, pParms))

    End Function

    Public Function Execute_Scalar(pSQL As String) As Object
        Return Execute_Scalar(Create_Cmd(pSQL))

    End Function

    Public Function Execute_Scalar(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As Decimal
        ' CType converts a Nothing result to 0, while a DBNull result throws InvalidCastException.
        Return CType(Execute_Scalar(Create_Cmd(pSQL, pParms)), Decimal)

    End Function

    Public Function Execute_Scalar_Decimal(pCmd As IDbCommand) As Decimal
        ' Convert.ToDecimal turns a Nothing result into 0 and throws InvalidCastException for
        ' DBNull.
        Return Convert.ToDecimal(Execute_Scalar(pCmd))

    End Function

    Public Function Execute_Scalar_Decimal(pSQL As String) As Decimal
        Return Execute_Scalar_Decimal(Create_Cmd(pSQL))
    End Function

    Public Function Execute_Scalar_Decimal(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As Decimal
        Return Execute_Scalar_Decimal(Create_Cmd(pSQL, pParms))

    End Function

    Public Function Execute_Scalar_Guid_Fast(pCmd As IDbCommand) As Guid
        Dim pVal As Object = Execute_Scalar_Fast(pCmd)
        ' A Nothing result is returned as Guid.Empty; any non-Nothing value must already be a Guid
        ' or the CType throws.
        If pVal Is Nothing Then Return Nothing
        Return CType(pVal, Guid)

    End Function

    Public Function Execute_Scalar_Guid_Fast(pSQL As String) As Guid
        Return Execute_Scalar_Guid_Fast(Create_Cmd(pSQL))

    End Function

    Public Function Execute_Scalar_Guid(pCmd As IDbCommand) As Guid
        Dim pVal As Object = Execute_Scalar(pCmd)
        If pVal Is Nothing Then Return Nothing
        Return CType(pVal, Guid)

    End Function

    Public Function Execute_Scalar_Guid(pSQL As String) As Guid
        Return Execute_Scalar_Guid(Create_Cmd(pSQL))

    End Function

    Public Function Execute_Scalar_Guid(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As Guid
        Return Execute_Scalar_Guid(Create_Cmd(pSQL, pParms))

    End Function

    Public Function Execute_Scalar_Integer_Fast(pCmd As IDbCommand) As Integer
        ' Convert.ToInt32 returns 0 for a Nothing result, throws InvalidCastException for DBNull,
        ' and rounds decimals to the nearest even integer.
        Return Convert.ToInt32(Execute_Scalar_Fast(pCmd))

    End Function

    Public Function Execute_Scalar_Integer(pCmd As IDbCommand) As Integer
        Return Convert.ToInt32(Execute_Scalar(pCmd))

    End Function

    Public Function Execute_Scalar_Integer_Fast(pSQL As String) As Integer
        Return Execute_Scalar_Integer_Fast(Create_Cmd(pSQL))

    End Function

    Public Function Execute_Scalar_Integer(pSQL As String) As Integer
        Return Execute_Scalar_Integer(Create_Cmd(pSQL))
    End Function

    Public Function Execute_Scalar_Integer_Fast(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As Integer
        Return Execute_Scalar_Integer_Fast(Create_Cmd(pSQL, pParms))

    End Function

    Public Function Execute_Scalar_Integer(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As Integer
        Return Execute_Scalar_Integer(Create_Cmd(pSQL, pParms))

    End Function

    Public Function Execute_NonQuery(pCmd As IDbCommand) As Integer
        ' ExecuteNonQuery reports affected rows for INSERT, UPDATE and DELETE, and -1 for other
        ' statements. If it throws, the exception propagates after cleanup, so the -1 initial
        ' value is never returned on failure.
        Dim rVal As Integer = -1
        Dim cn As IDbConnection = Nothing

        Try
            cn = Get_Connection()
            pCmd.Connection = cn
            If OverrideCommandTimeout Then pCmd.CommandTimeout = m_CommandTimeoutSeconds
            rVal = pCmd.ExecuteNonQuery()

        Finally
            If cn IsNot Nothing Then
                If cn.State <> ConnectionState.Closed Then
                    cn.Close()
                End If
                cn.Dispose()
            End If
            GC.Collect()
            Thread.Sleep(0)

        End Try

        Return rVal

    End Function

    Public Function Execute_NonQuery_Fast(pSQL As String) As Integer
        Return Execute_NonQuery_Fast(Create_Cmd(pSQL), False)
    End Function

    Public Function Execute_NonQuery(pSQL As String) As Integer

        Return Execute_NonQuery(Create_Cmd(pSQL))

    End Function

    Public Function Execute_NonQuery_Fast(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As Integer
        Return Execute_NonQuery_Fast(Create_Cmd(pSQL, pParms), False)

    End Function

    Public Function Execute_NonQuery(pSQL As String, pParms As List(Of KeyValuePair(Of String, Object))) As Integer
        Return Execute_NonQuery(Create_Cmd(pSQL, pParms))

    End Function

    ''' <summary>
    ''' Always copies into SQL Server using m_ConnectionString, whatever DatabaseType is. Returns
    ''' True only when WriteToServer completes, and any failure is thrown rather than returned as
    ''' False. Each pFields key names a destination column, and its value names the source column in
    ''' pTable.
    ''' </summary>
    Public Function Execute_Copy(pTableName As String, pFields As Dictionary(Of String, String), ByRef pTable As DataTable, Optional copyTimeout As Integer = 120) As Boolean
        Dim rVal As Boolean = False

        Using bc As New SqlBulkCopy(m_ConnectionString, SqlBulkCopyOptions.CheckConstraints Or SqlBulkCopyOptions.FireTriggers)
            '  120 sec = 2 minutes - this is a potentially long running op and could throw here
            bc.BulkCopyTimeout = copyTimeout
            ' Rows are sent 500 per batch, so 1,250 rows go in three batches of 500, 500 and 250.
            ' CheckConstraints and FireTriggers make the server enforce constraints and run insert
            ' triggers for each batch.
            bc.BatchSize = 500
            bc.DestinationTableName = pTableName

            Dim KeyColl As Dictionary(Of String, String).KeyCollection.Enumerator = pFields.Keys.GetEnumerator()
            Try
                While KeyColl.MoveNext
                    Dim s As String = KeyColl.Current
                    Dim d As String = pFields(s)
                    ' Pairs whose key or value is empty are skipped. If every pair is skipped, no
                    ' mappings exist and SqlBulkCopy maps columns by ordinal position instead.
                    If s.Length > 0 AndAlso d.Length > 0 Then
                        bc.ColumnMappings.Add(New SqlBulkCopyColumnMapping(d, s))
                    End If
                End While

            Finally
                ' Disposes the key enumerator even when adding a mapping throws, for example when
                ' a mapping is invalid.
                KeyColl.Dispose()

            End Try

            bc.WriteToServer(pTable)
            rVal = True

        End Using

        Return rVal

    End Function

    ''' <summary>
    ''' Every command is plain text with CommandTimeoutSeconds already applied. It has no connection
    ''' yet; the execute methods attach one.
    ''' </summary>
    Private Function Create_Cmd(pSQL As String) As IDbCommand
        Dim rVal As IDbCommand = Nothing

        Select Case m_DatabaseType
            Case DataObject.DATABASE_TYPE.MSSQL
                rVal = New SqlCommand(pSQL)
            Case DataObject.DATABASE_TYPE.MSAccess
                rVal = New OleDbCommand(pSQL)
            Case DataObject.DATABASE_TYPE.ODBC
                rVal = New OdbcCommand(pSQL)
            Case DataObject.DATABASE_TYPE.MySQL
            Case Else
                rVal = New SqlCommand(pSQL)

        End Select

        rVal.CommandType = System.Data.CommandType.Text
        rVal.CommandTimeout = m_CommandTimeoutSeconds
        Return rVal

    End Function

    Private Function Create_Cmd(pSQL As String, ByRef pParms As List(Of KeyValuePair(Of String, Object))) As IDbCommand

        ' Parameters keep their names as given. OleDb and ODBC bind by position, so for those the
        ' list order must match the placeholders in the SQL. ODBC drivers other than Access's know
        ' only ? as a placeholder, so for ODBC each named one becomes ?.
        If m_DatabaseType = DataObject.DATABASE_TYPE.ODBC Then
            For Each kp As KeyValuePair(Of String, Object) In pParms
                Dim marker As String = If(kp.Key.StartsWith("@"), kp.Key, "@" & kp.Key)
                ' The trailing \b stops one name from matching the start of a longer one. For the
                ' key id, the marker @id becomes ? in "WHERE id = @id", but @idx in the same query
                ' is left alone.
                pSQL = Text.RegularExpressions.Regex.Replace(pSQL, Text.RegularExpressions.Regex.Escape(marker) & "\b", "?")
            Next
        End If

        Dim cmd As IDbCommand = Create_Cmd(pSQL)

        For Each kp As KeyValuePair(Of String, Object) In pParms
            Dim p As IDbDataParameter = Nothing

            Select Case m_DatabaseType
                Case DataObject.DATABASE_TYPE.MSSQL
                    p = New SqlParameter(kp.Key, kp.Value)
                Case DataObject.DATABASE_TYPE.MSAccess
                    p = New OleDbParameter(kp.Key, kp.Value)
                Case DataObject.DATABASE_TYPE.ODBC
                    p = New OdbcParameter(kp.Key, kp.Value)
                Case DataObject.DATABASE_TYPE.MySQL
                Case Else
                    p = New SqlParameter(kp.Key, kp.Value)

            End Select

            ' Parameters are added in list order, which for OleDb and ODBC is also the order in
            ' which values are bound to the placeholders.
            cmd.Parameters.Add(p)
        Next

        Return cmd

    End Function

    ''' <summary>
    ''' The class keeps no open connection between calls, so disposing it releases nothing here;
    ''' Dispose(True) only runs the overridable hook.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Empty hook for derived classes to release their own resources when called with disposing
    ''' True.
    ''' </summary>
    Public Overridable Sub Dispose(disposing As Boolean)

    End Sub

    ''' <summary>
    ''' Parses an ODBC-style "key=value;" string and returns a SqlClient connection string. A DSN
    ''' entry takes precedence over Trusted_Connection, which takes precedence over the user name
    ''' and password.
    ''' </summary>
    Public Shared Function SQLServer_ODBC_to_OLEDB(sODBC As String) As String
        Dim s() As String = Split(sODBC, ";")
        Dim sa() As String

        Dim m_Server As String = String.Empty
        Dim m_Database As String = String.Empty
        Dim m_UserName As String = String.Empty
        Dim m_Password As String = String.Empty
        Dim bTrusted As Boolean = False
        Dim bDSN As Boolean = False
        Dim m_DSN As String = String.Empty

        For i As Integer = LBound(s) To UBound(s)
            ' Only segments that split into exactly two parts are used, so an empty segment, or a
            ' value that itself contains "=", is ignored. Key names are compared without regard to
            ' case.
            sa = s(i).Split(New Char() {"="c})
            If sa.Length = 2 Then
                Select Case sa(0).ToUpper()
                    Case "SERVER"
                        m_Server = sa(1)
                    Case "UID"
                        m_UserName = sa(1)
                    Case "PWD"
                        m_Password = sa(1)
                    Case "DATABASE"
                        m_Database = sa(1)
                    Case "TRUSTED_CONNECTION"
                        ' Tests whether the lowered value appears inside "yes;true;1", so "Yes",
                        ' "TRUE" and "1" all turn on integrated security.
                        If "yes;true;1".Contains(sa(1).ToLower()) Then
                            bTrusted = True
                        End If
                    Case "DSN"
                        bDSN = True
                        m_DSN = sa(1)

                End Select
            End If

        Next

        ' An empty password is replaced by a string of two double-quote characters, which
        ' Get_Sql_ConnectionString then sets as the password because its length is not zero.
        If m_Password.Length = 0 Then m_Password = """"""

        If bDSN Then
            Return get_Sql_DSN_From_Registry(m_DSN, m_Database)

        ElseIf bTrusted Then
            Return Get_Sql_ConnectionString(m_Server, m_Database)

        Else
            Return Get_Sql_ConnectionString(m_Server, m_Database, m_UserName, m_Password)

        End If

    End Function

    ''' <summary>
    ''' An empty database name selects Master, and an empty user name selects integrated security,
    ''' which ignores any password. PersistSecurityInfo keeps the password readable in the
    ''' ConnectionString of an opened connection.
    ''' </summary>
    Public Shared Function Get_Sql_ConnectionString(pServerName As String, pDatabaseName As String, Optional pUserName As String = "", Optional pPassword As String = "") As String
        Dim scsb As New SqlConnectionStringBuilder

        scsb.DataSource = pServerName
        If pDatabaseName.Length = 0 Then
            scsb.InitialCatalog = "Master"
        Else
            scsb.InitialCatalog = pDatabaseName
        End If

        If pUserName.Length = 0 Then
            scsb.IntegratedSecurity = True
        Else
            scsb.IntegratedSecurity = False
            scsb.UserID = pUserName
            ' The length is converted implicitly to Boolean, so any non-zero length sets the
            ' password.
            If pPassword.Length Then scsb.Password = pPassword

        End If

        scsb.PersistSecurityInfo = True

        ' ConnectTimeout is in seconds. With pooling off, every Get_Connection opens a new
        ' physical connection instead of reusing one from a pool.
        scsb.ConnectTimeout = 8000
        scsb.Pooling = False

        Return scsb.ConnectionString

    End Function

    ''' <summary>
    ''' Reads the DSN's values from the 64-bit-view ODBC.INI key under HKLM, using defaults for
    ''' missing ones: the supplied database name, then "master" if that is empty, and "(local)" for
    ''' the server. The only caller passes no user name, so both branches return an
    ''' integrated-security string.
    ''' </summary>
    Private Shared Function get_Sql_DSN_From_Registry(pDSN As String, pDatabaseName As String, Optional pUserName As String = "", Optional pPassword As String = "") As String
        Dim Path As String = "HKEY_LOCAL_MACHINE\SOFTWARE\ODBC\ODBC.INI\" & pDSN
        Dim Database As String = If(Microsoft.Win32.Registry.GetValue(Path, "Database", pDatabaseName), pDatabaseName).ToString()
        Dim Server As String = If(Microsoft.Win32.Registry.GetValue(Path, "Server", "(local)"), "(local)").ToString()
        Dim Driver As String = If(Microsoft.Win32.Registry.GetValue(Path, "Driver", ""), "").ToString()
        Dim Trusted As String = If(Microsoft.Win32.Registry.GetValue(Path, "Trusted_Connection", "false"), "false").ToString()

        If Database.Length = 0 Then Database = "master"

        If "yes;true;1".Contains(Trusted.ToLower()) Then
            Return Get_Sql_ConnectionString(Server, Database)
        Else
            Return Get_Sql_ConnectionString(Server, Database, pUserName, pPassword)
        End If

    End Function

End Class
