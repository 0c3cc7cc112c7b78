' Creates or upgrades a SQL database schema through a COM-visible class. Do_It walks several enum
' groups, and each literal member's name is resolved by reflection to a class in the
' UpgradeDatabase namespace. That class is built with the source and target Database and handed to
' do_Table, which creates the object and, unless m_Just_Create is set, copies and verifies its
' rows. Upgrade_Database reads db_version from USysInfo and runs each pending do_Update_1_0_N step
' by name, after CheckTableAlters, then finishes with FinalUpdates. SourceDb and TargetDb must be
' assigned before any of these calls, because every path reads m_Target and most pass m_Source on
' to the table classes.
Imports SSDA
Imports System.Runtime.InteropServices
Imports SSSettings

<Guid("2477F27F-7BF3-42f6-8CCC-30F3A2FE22D6")>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("SmartService.NewDatabase")>
Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' This number sets both the version string "1.0.207" and the upper bound of the step loop in
    ''' Upgrade_Database. Raising it needs a matching public do_Update_1_0_N method, or InvokeMember
    ''' throws for the missing name.
    ''' </summary>
    Private Const DBVERISON_NUMBEER As Integer = 207
    ''' <summary>
    ''' Only Create_Blank_Database writes this value and MINNT into USysInfo; Upgrade_Database
    ''' writes only db_version.
    ''' </summary>
    Private Const MINSS As String = "10.99"
    Private Const MINNT As String = "4.17.5"

    ''' <summary>
    ''' Shared, so every instance reports the same value. It is the db_version stamped into USysInfo
    ''' after Do_It, Create_Blank_Database and Upgrade_Database succeed.
    ''' </summary>
    Public Shared CurrentDbVersion As String = "1.0." & DBVERISON_NUMBEER

    ''' <summary>
    ''' Set only when ConfigConversionTimeoutSeconds reads a valid value of 60 or more; it stays 0
    ''' when the 900-second default is used.
    ''' </summary>
    Public InitializedConfigTimeout As Integer = 0
    Private m_Source As Database = Nothing
    Private m_Target As Database = Nothing
    ''' <summary>
    ''' Set to True only by Create_Blank_Database. do_Table then returns right after creating each
    ''' object, skipping copy and verification.
    ''' </summary>
    Private m_Just_Create As Boolean = False
    ''' <summary>
    ''' Every ITable passed through do_Table is appended here, including those from upgrade steps.
    ''' Do_It walks this collection to create indexes and keys only after both table groups exist,
    ''' so keys can reference any table.
    ''' </summary>
    Private m_Tables As New Collection
    ''' <summary>
    ''' Upgrade_Database moves this through each step version, e.g. "1.0.5", and do_Table passes it
    ''' to Create_Table_Sql. Objects created during a step therefore see that step's version, not
    ''' the final one.
    ''' </summary>
    Private m_CheckVerision As String = "1.0." & DBVERISON_NUMBEER
    ''' <summary>
    ''' Each row holds column name, table name, SQL type, and a fill value. An empty fill value
    ''' means no UPDATE follows the ALTER. For example, row 0 adds Max_History int to
    ''' Raldavia_Settings and then sets it to 25 on every row.
    ''' </summary>
    Private ColumnAlters(,) As String = {{"Max_History", "Raldavia_Settings", "int", "25"},
                                         {"CMemo", "tblCustomer", "ntext", ""},
                                         {"CMemo", "tblHistory", "ntext", ""},
                                         {"JItemSortOrder", "tblHistoryItem", "smallint", "0"},
                                         {"UDefaultStartDirections", "tblUser", "smallint", "0"}}

    Public Sub New()
        AccessHWnd = 0
    End Sub

    ''' <summary>
    ''' Window handle that FinalUpdates hands to the progress dialog; the constructor starts it at
    ''' 0.
    ''' </summary>
    Public Property AccessHWnd() As Integer
        Get
            Return _AccessHWnd
        End Get
        Set(ByVal value As Integer)
            _AccessHWnd = value
        End Set
    End Property
    Private _AccessHWnd As Integer


    Public Property SourceDb() As Database Implements IConversion.SourceDb
        Get
            Return m_Source
        End Get
        Set(ByVal Value As Database)
            m_Source = Value
        End Set
    End Property

    Public Property TargetDb() As Database Implements IConversion.TargetDb
        Get
            Return m_Target
        End Get
        Set(ByVal Value As Database)
            ' The value must not be Nothing, because the setter immediately sets its command
            ' timeout from the configuration.
            m_Target = Value
            ' Reads the settings each time a target is assigned, so a changed config takes effect
            ' on the next assignment.
            m_Target.CommandTimeoutSeconds = ConfigConversionTimeoutSeconds
        End Set
    End Property

    Public ReadOnly Property ConfigConversionTimeoutSeconds() As Integer
        Get
            ' The fallback is 900 seconds when the setting is missing, blank, not an integer,
            ' below 60, or when reading settings throws. For example, "30" gives 900 and "1200"
            ' gives 1200.
            Dim DefaultTimeout As Integer = 900
            Try
                Using SystemSettings As New UserSettings()
                    Dim SettingsValue As String = SystemSettings.AppSetting("ConversionTimeoutSeconds")
                    Dim ConfigValue As Integer = -1
                    If Not String.IsNullOrWhiteSpace(SettingsValue) AndAlso Integer.TryParse(SettingsValue, ConfigValue) Then
                        If ConfigValue >= 60 Then
                            InitializedConfigTimeout = ConfigValue
                            Return ConfigValue
                        End If
                    End If
                    Return DefaultTimeout
                End Using
            Catch ex As Exception
                Return DefaultTimeout
            End Try
        End Get
    End Property

    Public ReadOnly Property ConfigSkipSelectUpdateParts() As Boolean
        Get
            Try
                Using SystemSettings As New UserSettings()
                    Dim SettingsValue As String = SystemSettings.AppSetting("SkipSelectUpdateParts")
                    Dim ConfigValue As Boolean = False
                    ' Boolean.TryParse accepts only "True" or "False" in any letter case; anything
                    ' else, or an exception, yields False.
                    If Not String.IsNullOrWhiteSpace(SettingsValue) AndAlso Boolean.TryParse(SettingsValue, ConfigValue) Then
                        Return ConfigValue
                    End If
                    Return False
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Objects are built group by group: old tables, new tables, then indexes and keys for every
    ''' collected table, then functions, table types, views, procedures and triggers. Later groups
    ''' can therefore rely on earlier objects. The first group that returns False ends the run with
    ''' False and leaves db_version untouched. The delegates may be Nothing, since do_Table checks
    ''' pStatusFn before each use.
    ''' </summary>
    Public Function Do_It(ByVal pStatusFn As frmMain.Status_Delegate, ByVal pProgSetup As frmMain.Initialize_Progress, ByVal pProgIncrement As frmMain.Increment_Progress) As Boolean
        Dim tblgroup As Object
        Dim AllTables As OLD_TABLES

        ' Only the runtime type of this value matters, because do_By_Enum reflects over that
        ' type's fields and never reads the value.
        tblgroup = AllTables
        If Not do_By_Enum(tblgroup, pStatusFn, pProgSetup, pProgIncrement) Then Return False

        Dim AllNewTables As NEW_TABLES = Nothing
        tblgroup = AllNewTables
        If Not do_By_Enum(tblgroup, pStatusFn, pProgSetup, pProgIncrement) Then Return False

        Dim tbl As ITable
        For Each tbl In m_Tables
            tbl.Create_Indexes_And_Keys()
        Next

        Dim AllFunctions As DB_FUNCTIONS = Nothing
        tblgroup = AllFunctions
        If Not do_By_Enum(tblgroup, pStatusFn, pProgSetup, pProgIncrement) Then Return False


        Dim AllTableTypes As DB_Table_Types = Nothing
        tblgroup = AllTableTypes
        If Not do_By_Enum(tblgroup, pStatusFn, pProgSetup, pProgIncrement) Then Return False


        Dim AllViews As DB_VIEWS = Nothing
        tblgroup = AllViews
        If Not do_By_Enum(tblgroup, pStatusFn, pProgSetup, pProgIncrement) Then Return False

        Dim AllProcs As DB_PROCEDURES = Nothing
        tblgroup = AllProcs
        If Not do_By_Enum(tblgroup, pStatusFn, pProgSetup, pProgIncrement) Then Return False

        Dim AllTriggers As DB_TRIGGERS = Nothing
        tblgroup = AllTriggers
        If Not do_By_Enum(tblgroup, pStatusFn, pProgSetup, pProgIncrement) Then Return False

        ' The version is stamped only after every group has succeeded.
        m_Target.Execute_Sql("update USysInfo set db_version = '" & CurrentDbVersion & "'")

        ' do Finally logic Here
        If m_Target.DatabaseName.Length > 0 Then
            ' DBCC SHRINKDATABASE with a target of 5 percent free space; it is skipped when
            ' DatabaseName is empty.
            m_Target.Execute_Sql("DBCC SHRINKDATABASE ([" & m_Target.DatabaseName & "], 5) WITH NO_INFOMSGS")
        End If

        Return True
    End Function

    Public Function Create_Blank_Database(ByVal pInsertDefaultData As Boolean) As Boolean Implements IConversion.Create_Blank_Database
        ' Setting this first makes the Do_It below create structure only, with no data copy or
        ' verification.
        m_Just_Create = True

        ' The result of Do_It is returned at the end, but the USysInfo steps below run whether it
        ' succeeded or not.
        Dim ReturnValue As Boolean = Do_It(Nothing, Nothing, Nothing)

        'Insert Library Info Table
        Dim usys As New UpgradeDatabase.USysInfo(m_Source, m_Target)
        ' The USysInfo class is run on its own here. The following UPDATE then stamps the version
        ' along with MINSS and MINNT.
        usys.Finally_Do_This()
        m_Target.Execute_Sql(String.Format("update USysInfo set db_version = '{0}', MinSS = '{1}', MinNT = '{2}'",
                                           CurrentDbVersion, MINSS, MINNT))

        ' Each class of OLD_TABLES and then NEW_TABLES is instantiated the same way do_By_Name
        ' does it, and Insert_Initial_Data is called on it. Because Type.GetType is called with
        ' throwOnError True and ignoreCase True, a literal with no matching class throws rather
        ' than being skipped.
        If pInsertDefaultData Then
            'Insert my Initial Data
            Dim tblgroup As Object
            Dim ototype As Type
            Dim AllTables As OLD_TABLES
            tblgroup = AllTables
            ototype = tblgroup.GetType
            Dim Props() As System.Reflection.FieldInfo = ototype.GetFields
            For x As Integer = 0 To Props.GetUpperBound(0)
                If Props(x).IsLiteral Then
                    'Its really the name of the class we are interested in
                    ototype = System.Type.GetType("UpgradeDatabase." & Props(x).Name, True, True)
                    Dim invokeArgs() As Object = {m_Source, m_Target}
                    ' Activator selects the constructor that takes two Database arguments;
                    ' m_Source may be Nothing here.
                    Dim itbl As UpgradeDatabase.ITable = Activator.CreateInstance(ototype, invokeArgs)
                    itbl.Insert_Initial_Data()
                End If
            Next

            Dim AllNewTables As NEW_TABLES = Nothing
            tblgroup = AllNewTables
            ototype = tblgroup.GetType
            Props = ototype.GetFields
            For x As Integer = 0 To Props.GetUpperBound(0)
                If Props(x).IsLiteral Then
                    'Its really the name of the class we are interested in
                    ototype = System.Type.GetType("UpgradeDatabase." & Props(x).Name, True, True)
                    Dim invokeArgs() As Object = {m_Source, m_Target}
                    Dim itbl As UpgradeDatabase.ITable = CType(Activator.CreateInstance(ototype, invokeArgs), UpgradeDatabase.ITable)
                    itbl.Insert_Initial_Data()
                End If
            Next
        End If

        Return ReturnValue
    End Function

    Public Function Insert_Default_Reports() As Boolean Implements IConversion.Insert_Default_Reports
        'load this table
        Try
            Dim dbx As Database = Nothing
            ' The report layout table gets Nothing as its source and only the target database.
            Dim lay As New tblReportLayout(dbx, m_Target)
            lay.Insert_Initial_Data()

            Return True

        Catch ex As Exception
            ' Failures are rethrown as a new Exception carrying the full original text and stack
            ' trace, so this method never returns False.
            Throw New Exception(ex.ToString)

        End Try
    End Function

    Public Function Upgrade_Database() As Boolean
        'updates the databse
        Try
            'Compare the USysInfo version to System Version
            'Select all from SysInfo, put in datatable
            Dim sql1 As String = "select db_version from USysInfo;"
            ' Only the first row of USysInfo is read, and an empty table makes Rows(0) throw into
            ' the catch below. DbVersion compares the stored text against each step number.
            Dim myDbver As New DbVersion(m_Target.Execute_DataTable(sql1).Rows(0).Item(0).ToString)

            ' The outer loop runs only for x = 0, so every invoked method is named
            ' do_Update_1_0_i.
            For x As Integer = 0 To 0
                For i As Integer = 1 To DBVERISON_NUMBEER
                    Dim myMethod As String
                    ' This is set for every i, even skipped ones, so after the loop it equals
                    ' "1.0.207".
                    m_CheckVerision = "1." & x.ToString & "." & i.ToString
                    ' Only steps newer than the stored version run, in ascending order. For
                    ' example, a stored "1.0.203" runs steps 204 through 207, each preceded by
                    ' CheckTableAlters.
                    If (myDbver.CompareTo(New DbVersion("1." & x.ToString & "." & i.ToString))) < 0 Then
                        ' Do it
                        'Check for table alters
                        CheckTableAlters()
                        myMethod = "do_Update_1_" & x.ToString & "_" & i.ToString
                        ' Each step must be a public parameterless method on this class, because
                        ' the call passes Nothing for arguments and looks the method up by name.
                        Me.GetType().InvokeMember(myMethod, Reflection.BindingFlags.InvokeMethod, Nothing, Me, Nothing)
                    End If
                Next
            Next
            'Do finally Statements
            FinalUpdates()
            m_Target.Execute_Sql("update USysInfo set db_version = '" & CurrentDbVersion & "'")
            Return True
        Catch myex As Exception
            ' Any failure, including one from a step or FinalUpdates, is rethrown with the
            ' database name appended, so db_version is not advanced.
            Throw New Exception(myex.ToString & vbCrLf & "Database Name: " & m_Target.DatabaseName.ToString())
        End Try
    End Function

    ''' <summary>
    ''' The batch copies all view names into a table variable and handles them one at a time. Views
    ''' whose names start with tmpWORptWS are dropped and all others are refreshed with
    ''' sp_refreshview. The empty TRY/CATCH lets one failing view pass without stopping the rest.
    ''' The newid column identifies each row so it can be deleted after processing.
    ''' </summary>
    Private Sub FinalUpdates()
        Dim sql As New System.Text.StringBuilder(500)
        sql.AppendLine("declare @id uniqueidentifier, @script nvarchar(4000);")
        sql.AppendLine("declare @t table(id uniqueidentifier, vname nvarchar(4000));")
        sql.AppendLine("insert @t(id, vname) select newid(), [name] from sys.views;")
        sql.AppendLine("while exists(select * from @t)")
        sql.AppendLine("begin")
        sql.AppendLine("    select top 1 @id = id, @script = ")
        sql.AppendLine("        case when vname like N'tmpWORptWS%'")
        sql.AppendLine("        then N'drop view dbo.' + vname")
        sql.AppendLine("        else N'EXEC sp_refreshview ''dbo.' + vname + '''' end")
        sql.AppendLine("    from @t")
        sql.AppendLine("")
        sql.AppendLine("    begin try exec sp_executesql @script; end try begin catch end catch")
        sql.AppendLine("    delete @t where id = @id")
        sql.AppendLine("end")
        m_Target.Execute_Sql(sql.ToString)

        'be sure the tax items are there and updated. This can be a long-running task,
        'so we'll not run it if we don't need it
        Dim is_qb_mode As Integer = m_Target.Execute_Scalar_Integer("select top 1 qb_mode from dbo.USysInfo;")
        ' When qb_mode is 0, the tax update is not needed and the method returns here.
        If is_qb_mode = 0 Then Return
        Dim patched_already As Integer = m_Target.Execute_Scalar_Integer("select top 1 Patch163 from dbo.USysInfo;")
        ' A nonzero Patch163 means the tax update already ran, so the slow step is skipped.
        If patched_already Then Return

        ' A modal progress dialog performs the GetTaxes operation against the target. Any result
        ' other than OK throws, using the dialog's message when it has one, and Upgrade_Database
        ' then adds the database name.
        Using myprog = New UpgradeDatabase.frmProgress()
            myprog.Text = "QuickBooks Integration Tax Update In Progress"
            myprog.lblElapsed.Text = "Tax Update time elapsed: "
            myprog.mTarget = m_Target
            myprog.AccessHWnd = AccessHWnd
            myprog.DesiredOperation = frmProgress.Operations.GetTaxes
            Dim progResult As Windows.Forms.DialogResult = myprog.ShowDialog
            If progResult <> Windows.Forms.DialogResult.OK Then
                If Not String.IsNullOrWhiteSpace(myprog.ResultMessage) Then
                    Throw New Exception(myprog.ResultMessage)
                Else
                    Throw New Exception("Upgrade failed on tax update.")
                End If
            End If
        End Using

    End Sub

    ''' <summary>
    ''' For each ColumnAlters row, a column is added only when the table exists as exactly one
    ''' sysobjects entry and the column is absent. The fill value is inserted as raw SQL text, so
    ''' "25" becomes a numeric literal. For example, a missing tblUser.UDefaultStartDirections gives
    ''' "Alter Table tblUser add UDefaultStartDirections smallint;" followed by "Update tblUser Set
    ''' UDefaultStartDirections = 0;". This runs before every pending step, but after the first run
    ''' it finds the columns present and changes nothing.
    ''' </summary>
    Private Function CheckTableAlters() As Boolean
        'Verify the Column is in the table.
        'ColumName, TableName, Column Props, default value
        Dim ReturnValue As Boolean = False
        Try
            For x As Integer = 0 To ColumnAlters.GetLength(0) - 1
                Try
                    If 1 = m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.sysobjects where name = '{0}'",
                                                                         ColumnAlters(x, 1))) Then
                        If 0 = m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.sysobjects as o join dbo.syscolumns c on o.id = c.id where c.name = '{0}' and o.name = '{1}';",
                                                                             ColumnAlters(x, 0), ColumnAlters(x, 1))) Then
                            'Add the column to the table
                            m_Target.Execute_Sql(String.Format("Alter Table {1} add {0} {2};", ColumnAlters(x, 0), ColumnAlters(x, 1), ColumnAlters(x, 2)))
                            If Not String.IsNullOrEmpty(ColumnAlters(x, 3)) Then
                                'Add update
                                m_Target.Execute_Sql(String.Format("Update {1} Set {0} = {2};", ColumnAlters(x, 0), ColumnAlters(x, 1), ColumnAlters(x, 3)))
                            End If

                        End If
                    End If
                Catch ex As Exception
                    Throw New Exception(ex.ToString)
                End Try
                ' The result is True whenever ColumnAlters has at least one row, because any
                ' failure throws instead of returning False.
                ReturnValue = True
            Next
        Catch exx As Exception
            Throw New Exception(exx.ToString)
        End Try
        Return ReturnValue
    End Function
    ' this generic function walks through all the fields (tables) in the specified field
    ' group and calls the "do_table" method for each one in the group.  This generic function
    ' looks of the class to handle based on the name of the Field
    Protected Function do_By_Enum(ByRef pEnum As Object, ByVal pStatusFn As frmMain.Status_Delegate, ByVal pProgSetup As frmMain.Initialize_Progress, ByVal pProgIncrement As frmMain.Increment_Progress) As Boolean
        ' get a list of tables from the specified table group
        Dim Props() As System.Reflection.FieldInfo = pEnum.GetType().GetFields()

        ' Processing stops at the first member whose do_By_Name returns False, so later members of
        ' the group are not handled.
        For x As Integer = 0 To Props.GetUpperBound(0)
            ' Only the enum's literal members are used (not value__). Each one's name is taken as
            ' a class name in UpgradeDatabase.
            If Props(x).IsLiteral Then
                If Not do_By_Name(Props(x).Name, pStatusFn, pProgSetup, pProgIncrement) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ' this method handles one table and calls do_table
    Protected Function do_By_Name(ByVal pClassName As String, ByVal pStatusFn As frmMain.Status_Delegate, ByVal pProgSetup As frmMain.Initialize_Progress, ByVal pProgIncrement As frmMain.Increment_Progress) As Boolean

        Dim ototype As Type
        ' With throwOnError True, a name without a matching UpgradeDatabase class throws rather
        ' than returning False. The class needs a constructor taking the source and target
        ' Database.
        ototype = System.Type.GetType("UpgradeDatabase." & pClassName, True, True)
        Dim invokeArgs() As Object = {m_Source, m_Target}
        Dim tbl As UpgradeDatabase.ITable = Activator.CreateInstance(ototype, invokeArgs)

        If Not do_Table(pStatusFn, tbl, pProgSetup, pProgIncrement) Then Return False

        Return True
    End Function
    ' this function handles doing the table requested.  However, this also tracks all the tables
    ' created in the temporary table (m_tables)
    Protected Function do_Table(ByVal pStatusFn As frmMain.Status_Delegate, ByRef pTbl As UpgradeDatabase.ITable, ByVal pProgSetup As frmMain.Initialize_Progress, ByVal pProgIncrement As frmMain.Increment_Progress)
        '   let everyone know what table we're doing
        m_Tables.Add(pTbl)
        'Always do this if SQL, Create the table
        If m_Target.IsSqlServer Then
            ' Objects are created only when the target is SQL Server, but they are added to
            ' m_Tables either way.
            If Not pStatusFn Is Nothing Then pStatusFn("Creating " & pTbl.TableName & ".")

            'Create the table here 
            ' Each file or table or set of views/procs whatever can create a table
            ' if they need to.  by default it won't exist
            If pTbl.CreateTable Then
                ' The step version is passed in, and an empty or Nothing result means there is
                ' nothing to execute.
                Dim strSql As String = pTbl.Create_Table_Sql(m_CheckVerision)
                If Not String.IsNullOrEmpty(strSql) Then
                    m_Target.Execute_Sql(strSql)
                End If
            End If
        End If

        '  if we're just creating the database structure, get outta here
        If m_Just_Create Then Return True

        ' When CancelOp is set, the run stops with False before any data is copied.
        If CancelOp Then Return False

        ' Views, procedures and table types skip copying and verification, returning True once
        ' created.
        If pTbl.IsView Then Return True
        If pTbl.IsProc Then Return True
        If pTbl.IsTableType Then Return True

        If Not pStatusFn Is Nothing Then pStatusFn("Migrating " & pTbl.TableName & ".")

        ' kick out the table
        pTbl.Copy_Table(pProgSetup, pProgIncrement)

        '   hey cancel pressed?
        If CancelOp Then Return False

        ' let everyone know which table we are verifying.
        If Not pStatusFn Is Nothing Then pStatusFn("Checking " & pTbl.TableName & ".")

        ' check the record count between OLD and NEW
        If Not pTbl.Verify_Table() Then
            ' if the record count is not correct...
            If Not pStatusFn Is Nothing Then pStatusFn(pTbl.TableName & " record count is not correct.")

            ' display a error message and allow them to continue or not based on their response
            If MsgBoxResult.No = MsgBox("The record count for " & pTbl.TableName & " is not correct.  Do you wish to continue?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question) Then
                ' Answering No aborts the enclosing group through do_By_Enum; Yes carries on even
                ' though the counts differ.
                Return False
            End If

        Else
            ' if the record count is ok, let them know.
            If Not pStatusFn Is Nothing Then pStatusFn(pTbl.TableName & " OK.  " & pTbl.RecordCount.ToString() & " records copied.")
        End If

        '   hey cancel pressed?
        If CancelOp Then Return False

        ' let them know we are finished...
        If Not pStatusFn Is Nothing Then pStatusFn("Finished " & pTbl.TableName & ".")
        Return True

    End Function

    ''' <summary>
    ''' The table is built from the class whose name equals the table name, with no status or
    ''' progress delegates. Tables that already exist are left untouched.
    ''' </summary>
    Private Sub check_Missing_Table(ByVal pTableName As String)
        If Not m_Target.Table_Exists(pTableName) Then
            If Not do_By_Name(pTableName, Nothing, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on " & pTableName & ".")
            End If
        End If
    End Sub

    ''' <summary>
    ''' uspCheckRequiredFields is created only when absent, but uspCustomerLocations is passed to
    ''' do_Table every time this step runs. Whether that succeeds on an existing procedure depends
    ''' on the SQL its class returns.
    ''' </summary>
    Public Sub do_Update_1_0_1()
        If Not m_Target.Stored_Procedure_Exists("uspCheckRequiredFields") Then
            Dim sp0 As New uspCheckRequiredFields(Nothing, m_Target)
            ' During upgrades m_Just_Create is False. For objects that are not views, procedures
            ' or table types, do_Table therefore goes on to Copy_Table and Verify_Table with a
            ' Nothing source and no progress delegates.
            If Not do_Table(Nothing, sp0, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspCheckRequiredFields.")
            End If
        End If

        Dim sp1 As New uspCustomerLocations(Nothing, m_Target)
        If Not do_Table(Nothing, sp1, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspCustomerLocations.")
        End If

    End Sub

    Public Sub do_Update_1_0_2()
        If Not m_Target.Stored_Procedure_Exists("uspCustomerLevels") Then
            Dim sp0 As New uspCustomerLevels(Nothing, m_Target)
            If Not do_Table(Nothing, sp0, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspCustomerLevels.")
            End If
        End If

        Dim sp1 As New fnNextMonthlyDate(Nothing, m_Target)
        If Not do_Table(Nothing, sp1, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnNextMonthlyDate.")
        End If

        Dim sp2 As New uspAppendHistory(Nothing, m_Target)
        If Not do_Table(Nothing, sp2, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspAppendHistory.")
        End If

        Dim sSQL As String
        ' Numeric commission type codes become text: '0' becomes 'Sales' and '1' becomes
        ' 'Production'. Rerunning changes nothing once no rows still hold the codes.
        sSQL = "update tblHistoryCommission set CType = 'Sales' where CType = '0'"
        m_Target.Execute_Sql(sSQL)

        sSQL = "update tblHistoryCommission set CType = 'Production' where CType = '1'"
        m_Target.Execute_Sql(sSQL)
    End Sub

    Public Sub do_Update_1_0_3()
        If Not m_Target.Stored_Procedure_Exists("uspRescheduleRecurringService") Then
            Dim sp0 As New uspRescheduleRecurringService(Nothing, m_Target)
            If Not do_Table(Nothing, sp0, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
            End If
        End If
    End Sub

    Public Sub do_Update_1_0_4()
        Dim sp1 As New uspJobFromProspectJob(Nothing, m_Target)
        If Not do_Table(Nothing, sp1, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
        End If
    End Sub

    Public Sub do_Update_1_0_5()
        If Not m_Target.Function_Exists("fnToday") Then
            Dim f As New fnToday(Nothing, m_Target)
            If Not do_Table(Nothing, f, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnToday.")
            End If
        End If

        Dim tblGeo As New tblCustomerGeoData(Nothing, m_Target)
        If Not m_Target.Table_Exists("tblCustomerGeoData") Then
            If Not do_Table(Nothing, tblGeo, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblCustomerGeoData.")
            End If
        End If
        ' Indexes and keys for tblCustomerGeoData are created even when the table already existed.
        ' In contrast, tblTimeTracking gets them only when it is newly created.
        tblGeo.Create_Indexes_And_Keys()

        If Not m_Target.Function_Exists("fnGpsDistanceBetweenPoints") Then
            Dim f As New fnGpsDistanceBetweenPoints(Nothing, m_Target)
            If Not do_Table(Nothing, f, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnGpsDistanceBetweenPoints.")
            End If
        End If

        If Not m_Target.Stored_Procedure_Exists("uspSmartFindAvailableSlots") Then
            Dim sp1 As New uspSmartFindAvailableSlots(Nothing, m_Target)
            If Not do_Table(Nothing, sp1, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspSmartFindAvailableSlots.")
            End If
        End If

        Dim tblTime As New tblTimeTracking(Nothing, m_Target)
        If Not m_Target.Table_Exists("tblTimeTracking") Then
            If Not do_Table(Nothing, tblTime, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblTimeTracking.")
            End If
            tblTime.Create_Indexes_And_Keys()
        End If
    End Sub

    Public Sub do_Update_1_0_6()
        If Not m_Target.Stored_Procedure_Exists("uspBackupFolder") Then
            Dim sp0 As New uspBackupFolder(Nothing, m_Target)
            If Not do_Table(Nothing, sp0, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspBackupFolder.")
            End If
        End If

        If Not m_Target.View_Exists("vwOutlookContacts") Then
            Dim myview As New vwOutlookContacts(Nothing, m_Target)
            If Not do_Table(Nothing, myview, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwOutlookContacts.")
            End If
        End If
    End Sub

    Public Sub do_Update_1_0_7()
        If Not m_Target.Function_Exists("fnNextRecurDate") Then
            Dim f As New fnNextRecurDate(Nothing, m_Target)
            If Not do_Table(Nothing, f, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnNextRecurDate.")
            End If
        End If

        ' This repeats the existence check from step 3, so the procedure is created here only if
        ' it is still missing.
        If Not m_Target.Stored_Procedure_Exists("uspRescheduleRecurringService") Then
            Dim resch As New uspRescheduleRecurringService(Nothing, m_Target)
            If Not do_Table(Nothing, resch, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
            End If
        End If
    End Sub

    Public Sub do_Update_1_0_8()
        If Not m_Target.Stored_Procedure_Exists("uspGetCustomerFromJob") Then
            Dim sp As New uspGetCustomerFromJob(Nothing, m_Target)
            If Not do_Table(Nothing, sp, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspGetCustomerFromJob.")
            End If
        End If
    End Sub

    Public Sub do_Update_1_0_9()
        If Not m_Target.Field_Exists("USysInfo", "db_guid") Then
            Dim sql As String
            ' NOT NULL with a newid() default gives every existing row its own value as the column
            ' is added.
            sql = "alter table dbo.USysInfo add db_guid uniqueidentifier not null default (newid());"
            m_Target.Execute_Sql(sql)
        End If
    End Sub

    Public Sub do_Update_1_0_10()
        Dim sql As String

        If Not m_Target.Field_Exists("tblSetup2", "ServiceAgreement") Then
            ' The named default constraints let later scripts refer to them by name.
            Dim sql1 As String = "alter table dbo.tblSetup2 add ServiceAgreement smallint not null CONSTRAINT [DF_tblSetup2_ServiceAgreement] default (0);"
            m_Target.Execute_Sql(sql1)
        End If

        If Not m_Target.Field_Exists("tblSetup2", "ServiceAgreementLabel") Then
            Dim sql1 As String = "alter table dbo.tblSetup2 add ServiceAgreementLabel nvarchar(50) not null CONSTRAINT [DF_tblSetup2_ServiceAgreementLabel] default ('Service Agreement');"
            m_Target.Execute_Sql(sql1)
        End If

        ' These two ALTERs run every time step 10 executes, whether or not QBName already has this
        ' type.
        sql = "ALTER TABLE tblQBLists ALTER COLUMN QBName NVARCHAR(255) NOT NULL"
        m_Target.Execute_Sql(sql)

        sql = "ALTER TABLE tblQBNames ALTER COLUMN QBName NVARCHAR(255) NOT NULL"
        m_Target.Execute_Sql(sql)

        If Not m_Target.View_Exists("vwCustomerJobsAndSubJobs") Then
            Dim proc As New vwCustomerJobsAndSubJobs(Nothing, m_Target)
            If Not do_Table(Nothing, proc, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwCustomerJobsAndSubJobs.")
            End If
        End If

        If Not m_Target.View_Exists("vwCustomerEquipmentAndSubEquipment") Then
            Dim proc As New vwCustomerEquipmentAndSubEquipment(Nothing, m_Target)
            If Not do_Table(Nothing, proc, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwCustomerEquipmentAndSubEquipment.")
            End If
        End If

        ' Each contract table is created from its same-named class only when the target lacks it.
        check_Missing_Table("tblContract")
        check_Missing_Table("tblContractEquipment")
        check_Missing_Table("tblContractItemUsage")
        check_Missing_Table("tblContractJob")
    End Sub

End Class
