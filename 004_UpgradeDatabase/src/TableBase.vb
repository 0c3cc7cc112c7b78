' Abstract base for objects copied from a source Database to a target one: tables, views,
' procedures, functions, triggers and table types, chosen by the Is flags. Drop_Object removes
' dependent objects, which it builds by reflection from their class names, and then removes the
' object itself. Copy_Table reads source columns, keeps those the target also has, and reads rows
' in counter-field blocks. Build_Sql_For_Record and Build_Sql_For_Field turn each row into a
' parameterized insert through the shared m_FieldList, m_ValueList and m_Parms. Verify_Table
' compares the target row count with the m_RecordCount that Copy_Table set on the same instance.
Imports System.Text
Imports SSResources

''' <summary>TableBase Class.</summary>
''' <remarks></remarks>
Public MustInherit Class TableBase
  Implements ITable
  Private ReadOnly m_TableName As String = String.Empty
  Protected ReadOnly m_Source As Database
  Protected ReadOnly m_Target As Database
  Protected m_Fields As Hashtable
  ''' <summary>
  ''' Goes in front of every parameter name in the values list and in m_Parms, and becomes "@" when
  ''' the target is SQL Server.
  ''' </summary>
  Protected m_ParmPrefix As String = "parm_"
  Protected m_FieldList As String
  Protected m_ValueList As String
  ''' <summary>
  ''' Rebuilt for each row, and holds the parameter name and value pairs sent with that row's
  ''' insert.
  ''' </summary>
  Protected m_Parms As List(Of KeyValuePair(Of String, Object))
  ''' <summary>
  ''' When m_CounterField is set, the source is read in blocks of 1000 counter values from
  ''' m_CounterStart to m_CounterStop. Stop starts at -1, so the first block is 0 to 999, and
  ''' m_CounterMax ends the loop.
  ''' </summary>
  Protected m_CounterField As String = String.Empty
  Protected m_CounterStart As Integer = 0
  Protected m_CounterStop As Integer = -1
  Protected m_CounterMax As Integer = 0

  Private m_RecordCount As Integer
  Private m_DependentTables As New Collection
  Private m_DependentViews As New Collection
  Private m_DependentProcs As New Collection
  Private m_DependentFunctions As New Collection
  Private m_DependentTriggers As New Collection

  Private m_UseDefaultIfNull As Boolean = False

  Private m_IsNewTable As Boolean = False
  Private m_IsView As Boolean = False
  Private m_IsProc As Boolean = False
  Private m_IsFunc As Boolean = False
  Private m_IsTrigger As Boolean = False
  Private m_IsTableType As Boolean = False
  Private m_CreateTable As Boolean = True

  Public MustOverride Function Create_Table_Sql(pCheckVerision As String) As String Implements ITable.Create_Table_Sql

  ''' <summary>
  ''' The parameter prefix is chosen here once, from the target, and a Nothing target keeps "parm_".
  ''' </summary>
  Sub New(pTableName As String, ByRef pSource As Database, ByRef pTarget As Database)
    m_TableName = pTableName
    m_Source = pSource
    m_Target = pTarget
    If m_Target IsNot Nothing Then
      If m_Target.IsSqlServer Then
        m_ParmPrefix = "@"
      End If
    End If
  End Sub

  Public ReadOnly Property TableName As String Implements ITable.TableName
    Get
      Return m_TableName
    End Get
  End Property

  ''' <summary>
  ''' Does nothing without a target. Each dependent name is resolved as "UpgradeDatabase." plus the
  ''' name, ignoring case and throwing if no such type exists. It is built with a (source, target)
  ''' constructor and dropped before this object, so dependents of dependents go first too. The
  ''' order is views, tables, procedures, functions, then triggers.
  ''' </summary>
  Public Sub Drop_Object() Implements ITable.Drop_Object
    If m_Target Is Nothing Then
      Return
    End If

    Dim t As Type
    Dim objTable As ITable
    Dim Args() As Object

    For Each strTable As String In m_DependentViews
      t = Type.GetType("UpgradeDatabase." & strTable, True, True)
      Args = {m_Source, m_Target}
      objTable = CType(Activator.CreateInstance(t, Args), ITable)
      objTable.Drop_Object()
    Next

    For Each strTable As String In m_DependentTables
      t = Type.GetType("UpgradeDatabase." & strTable, True, True)
      Args = {m_Source, m_Target}
      objTable = CType(Activator.CreateInstance(t, Args), ITable)
      objTable.Drop_Object()
    Next

    For Each strProc As String In m_DependentProcs
      t = Type.GetType("UpgradeDatabase." & strProc, True, True)
      Args = {m_Source, m_Target}
      objTable = CType(Activator.CreateInstance(t, Args), ITable)
      objTable.Drop_Object()
    Next

    For Each strFunction As String In m_DependentFunctions
      t = Type.GetType("UpgradeDatabase." & strFunction, True, True)
      Args = {m_Source, m_Target}
      objTable = CType(Activator.CreateInstance(t, Args), ITable)
      objTable.Drop_Object()
    Next

    For Each strTrigger As String In m_DependentTriggers
      t = Type.GetType("UpgradeDatabase." & strTrigger, True, True)
      Args = {m_Source, m_Target}
      objTable = CType(Activator.CreateInstance(t, Args), ITable)
      objTable.Drop_Object()
    Next

    Dim sb As New System.Text.StringBuilder

    ' The first Is flag that is set picks the statement, and table is the fallback. The IF EXISTS
    ' guard makes dropping an object that is not there do nothing.
    If m_IsView Then
      sb.AppendLine("IF  EXISTS (SELECT * FROM sys.views WHERE object_id = OBJECT_ID(N'[dbo].[" & m_TableName & "]'))")
      sb.AppendLine("DROP VIEW [dbo].[" & m_TableName & "];")
    ElseIf m_IsProc Then
      sb.AppendLine("IF EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & m_TableName & "]') AND type in (N'P', N'PC'))")
      sb.AppendLine("DROP PROCEDURE [dbo].[" & m_TableName & "];")
    ElseIf m_IsFunc Then
      sb.AppendLine("IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & m_TableName & "]') AND type in (N'FN', N'IF', N'TF', N'FS', N'FT'))")
      sb.AppendLine("DROP FUNCTION [dbo].[" & m_TableName & "];")
    ElseIf m_IsTrigger Then
      sb.AppendLine("IF  EXISTS (SELECT * FROM sys.triggers WHERE object_id = OBJECT_ID(N'[dbo].[" & m_TableName & "]'))")
      sb.AppendLine("DROP TRIGGER [dbo].[" & m_TableName & "]")
    ElseIf m_IsTableType Then
      sb.AppendLine("IF  EXISTS (SELECT * FROM sys.table_types WHERE user_type_id = TYPE_ID(N'[dbo].[" & m_TableName & "]'))")
      sb.AppendLine("DROP TYPE [dbo].[" & m_TableName & "]")
    Else
      sb.AppendLine("IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & m_TableName & "]') AND type in (N'U'))")
      sb.AppendLine("DROP TABLE [dbo].[" & m_TableName & "];")
    End If

    m_Target.Execute_Sql(sb.ToString)

  End Sub

  ''' <summary>
  ''' Views, procedures, functions, triggers and table types carry no rows and return at once. New
  ''' tables, or a missing source, skip copying and only run Finally_Do_This.
  ''' </summary>
  Public Sub Copy_Table(pProgSetup As frmMain.Initialize_Progress, pProgIncrement As frmMain.Increment_Progress) Implements ITable.Copy_Table

    If m_IsView OrElse m_IsProc OrElse m_IsFunc OrElse m_IsTrigger OrElse m_IsTableType Then
      Return
    End If

    Dim strSql As String

    If Not m_IsNewTable AndAlso m_Source IsNot Nothing Then

      ' Sets US English with yyyy-MM-dd dates and 24-hour times on the current thread, and leaves
      ' it in place after the method returns, so later conversions on this thread use it too.
      Dim fDate As New System.Globalization.CultureInfo(1033)
      fDate.DateTimeFormat.ShortDatePattern = "yyyy-MM-dd"
      fDate.DateTimeFormat.DateSeparator = "-"
      fDate.DateTimeFormat.LongTimePattern = "HH:mm:ss"
      System.Threading.Thread.CurrentThread.CurrentCulture = fDate

      ' When CancelOp is set the method returns at once, rows already inserted stay, and
      ' Finally_Do_This is skipped.
      If CancelOp Then Return
      ' Takes the source column map, then keeps only the columns whose target names exist in the
      ' target table.
      m_Fields = Get_Field_List()
      m_Fields = Check_Field_List(m_Fields)
      If CancelOp Then Return

      ' If the count query returns no row, the counter is cleared and the whole table is read in
      ' one pass. If the source has no rows or no maximum, 999 is used, which gives two empty
      ' passes (0 to 999, then 1000 to 1999). Otherwise, with a maximum of 2500, the passes cover
      ' 0 to 999, 1000 to 1999 and 2000 to 2999, and the loop stops once m_CounterStop, 2999,
      ' passes 2500.
      If m_CounterField.Length > 0 Then
        Dim dtCount As DataTable = m_Source.Execute_DataTable("select count([" & m_CounterField & "]) as countof, max([" & m_CounterField & "]) as maxof from [" & m_TableName & "];")
        If dtCount.Rows.Count = 0 Then
          m_CounterField = String.Empty
        ElseIf dtCount.Rows(0).Item("countof") = 0 OrElse IsDBNull(dtCount.Rows(0).Item("maxof")) Then
          ' if field specified, but no not rows exist just us the default values
          m_CounterMax = 999
        Else
          ' read the max from the sourse table
          m_CounterMax = CInt(dtCount.Rows(0).Item("maxof"))
        End If
      End If

      ' Counts only rows inserted by this call, and Verify_Table relies on it.
      m_RecordCount = 0
      Do
        m_CounterStart = m_CounterStop + 1
        m_CounterStop += 1000

        strSql = Select_Data_Sql()

        Using dt As DataTable = m_Source.Execute_DataTable(strSql)

          ' The progress bar is set up again for each block, sized to that block's row count.
          If pProgSetup IsNot Nothing Then pProgSetup(dt.Rows.Count)
          If CancelOp Then Return

          For Each dr As DataRow In dt.Rows
            If CancelOp Then Return
            ' The per-row lists are emptied before building, because Build_Sql_For_Field appends
            ' to them.
            m_FieldList = String.Empty
            m_ValueList = String.Empty
            m_Parms = New List(Of KeyValuePair(Of String, Object))
            strSql = Build_Sql_For_Record(dr)
            If CancelOp Then Return
            m_Target.Execute_Sql(strSql, m_Parms)
            ' Yields the thread and pumps UI messages after each insert so the form stays
            ' responsive, and forces a garbage collection on every row.
            System.Threading.Thread.Sleep(0)
            Application.DoEvents()
            System.GC.Collect()
            m_RecordCount += 1

            ' report the progress
            If pProgIncrement IsNot Nothing Then pProgIncrement()
          Next

        End Using

        System.GC.Collect()
      Loop While m_CounterStop <= m_CounterMax
    End If

    ' Runs for new tables as well as copied ones.
    strSql = Finally_Do_This()

    If strSql.Length > 0 Then
      m_Target.Execute_Sql(strSql)
    End If

  End Sub

  ''' <summary>
  ''' Runs the index and foreign-key SQL supplied by the derived class, and skips it when that SQL
  ''' is empty.
  ''' </summary>
  Public Sub Create_Indexes_And_Keys() Implements ITable.Create_Indexes_And_Keys
    Dim strSql As String = Indexes_And_Foreign_Keys()
    If strSql.Length > 0 Then
      m_Target.Execute_Sql(strSql)
    End If
  End Sub

  ''' <summary>
  ''' Objects that hold no copied rows, and tables with CreateTable off, pass without a check.
  ''' Otherwise the target's row count must equal m_RecordCount exactly, so rows added by
  ''' Finally_Do_This or Insert_Initial_Data would fail it.
  ''' </summary>
  Public Function Verify_Table() As Boolean Implements ITable.Verify_Table
    If m_IsNewTable OrElse m_IsView OrElse m_IsProc OrElse m_IsFunc OrElse m_IsTrigger OrElse m_IsTableType OrElse Not m_CreateTable Then Return True
    Dim bln As Boolean = False
    Dim strSql As String = "select count(*) from [" & m_TableName & "];"
    Using dt As DataTable = m_Target.Execute_DataTable(strSql, 600)
      If dt.Rows.Count = 1 AndAlso dt.Rows(0)(0) = m_RecordCount Then
        bln = True
      End If
    End Using
    Return bln
  End Function

  ''' <summary>
  ''' The "where 1 = 2" filter returns only the schema. Each column maps to itself, and the "xyz"
  ''' case maps to an empty target name so that Build_Sql_For_Record skips that column.
  ''' </summary>
  Protected Overridable Function Get_Field_List() As Hashtable
    If m_IsNewTable Then Return New Hashtable
    Dim h As New Hashtable
    Dim strSql As String = "select top 1 * from [" & m_TableName & "] where 1 = 2"
    Using t As DataTable = m_Source.Execute_DataTable(strSql)
      For Each dc As DataColumn In t.Columns
        Select Case dc.ColumnName
          Case "xyz" ' This is a sample of how to exclude a field in the future
            h.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
          Case Else
            h.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
        End Select
      Next
    End Using
    Return h
  End Function

  ''' <summary>
  ''' For each target column, finds a source entry whose target name matches without regard to case,
  ''' and keeps a clone of it under the source name. Source columns with no match are dropped, and
  ''' target columns with no source are left to their defaults.
  ''' </summary>
  Protected Overridable Function Check_Field_List(pColums As Hashtable) As Hashtable
    If m_IsNewTable Then Return pColums
    Dim h As New Hashtable
    Dim strSql As String

    ' These two source tables are checked against the columns of tblCustomer and tblJobItem in the
    ' target.
    If m_TableName = "tblProspect" Then ' check the new customer table
      strSql = "select top 1 * from [tblCustomer] where 1 = 2"
    ElseIf m_TableName = "tblProspectJobItem" Then
      strSql = "select top 1 * from [tblJobItem] where 1 = 2"
    Else
      strSql = "select top 1 * from [" & m_TableName & "] where 1 = 2"
    End If

    Using t As DataTable = m_Target.Execute_DataTable(strSql)
      For Each dc As DataColumn In t.Columns
        Dim bFound As Boolean = False
        Dim strOrgColName As String = String.Empty

        For Each strSourceColName As String In pColums.Keys
          If CType(pColums(strSourceColName), TxField).TargetFieldName.ToLower = dc.ColumnName.ToLower Then
            bFound = True
            strOrgColName = strSourceColName
            Exit For
          End If
        Next

        If bFound Then
          h.Add(strOrgColName, CType(pColums(strOrgColName), TxField).Clone)
        End If
      Next
    End Using

    Return h

  End Function

  Private Function get_Source_Field_List() As Hashtable
    Dim h As New Hashtable
    Dim strSql As String = "select top 1 * from [" & m_TableName & "] where 1 = 2"

    Using t As DataTable = m_Source.Execute_DataTable(strSql)
      For Each dc As DataColumn In t.Columns
        h.Add(dc.ColumnName, dc.ColumnName)
      Next
    End Using

    Return h
  End Function

  ''' <summary>
  ''' Placed before and after each row's insert, on SQL Server targets only, and empty unless
  ''' overridden.
  ''' </summary>
  Protected Overridable Function Identity_Insert_On() As String
    Return String.Empty
  End Function

  Protected Overridable Function Identity_Insert_Off() As String
    Return String.Empty
  End Function

  ''' <summary>
  ''' SQL run once at the end of Copy_Table, and empty means nothing runs.
  ''' </summary>
  Public Overridable Function Finally_Do_This() As String
    Return String.Empty
  End Function

  Protected Overridable Function Indexes_And_Foreign_Keys() As String
    Return String.Empty
  End Function

  Protected Overridable Sub Build_Sql_For_Field(ByRef pTxFld As TxField, pSourceValue As Object)
    If m_UseDefaultIfNull AndAlso IsDBNull(pSourceValue) Then
      ' skip adding this field to the insert since it should take the default value
    Else
      If m_FieldList.Length = 0 Then
        m_FieldList = pTxFld.TargetFieldName
        m_ValueList = m_ParmPrefix & pTxFld.TargetFieldName
      Else
        m_FieldList &= ", " & pTxFld.TargetFieldName
        m_ValueList &= ", " & m_ParmPrefix & pTxFld.TargetFieldName
      End If
      m_Parms.Add(New KeyValuePair(Of String, Object)(m_ParmPrefix & pTxFld.TargetFieldName, pSourceValue))
    End If
  End Sub

  ''' <summary>
  ''' Ranges use BETWEEN, so both ends are inclusive and the blocks do not overlap.
  ''' </summary>
  Protected Overridable Function Select_Data_Sql() As String
    If m_IsNewTable Then
      Return "SELECT * FROM tblUser WHERE 1 = 2;"
    End If

    Dim strSelectSql As String
    If m_CounterField.Length > 0 Then
      strSelectSql = "select * from [" & m_TableName & "] where [" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & ";"
    Else
      strSelectSql = "select * from [" & m_TableName & "];"
    End If
    Return strSelectSql
  End Function

  Public ReadOnly Property RecordCount As Integer Implements ITable.RecordCount
    Get
      Return m_RecordCount
    End Get
  End Property

  ''' <summary>
  ''' Entries with an empty source or target name are skipped. The column list and the value list
  ''' are built in the same pass over the Hashtable, so they stay in the same order even though that
  ''' order is not fixed.
  ''' </summary>
  Protected Overridable Function Build_Sql_For_Record(ByRef pDr As DataRow) As String
    Dim strRetVal As String
    ' cycle throug the list of fields to build the sql statement
    For Each txFld As TxField In m_Fields.Values
      If txFld.TargetFieldName.Length > 0 AndAlso txFld.SourceFieldName.Length > 0 Then
        ' check for a date value
        If pDr(txFld.SourceFieldName).GetType.Name.ToLower = "datetime" Then
          If Not IsDBNull(pDr(txFld.SourceFieldName)) Then
            Dim dtValue As Date = CDate(pDr(txFld.SourceFieldName))
            ' Dates outside the open range from 1753-01-01 to 9999-12-31 are left out of the
            ' insert, so the target column gets its default.
            If dtValue > DateSerial(1753, 1, 1) AndAlso dtValue < DateSerial(9999, 12, 31) Then ' Light weight date check
              Build_Sql_For_Field(txFld, dtValue)
            End If
          End If
        Else
          Build_Sql_For_Field(txFld, pDr(txFld.SourceFieldName))
        End If
      End If
    Next
    strRetVal = "insert into [" & m_TableName & "] (" & m_FieldList & ") " & vbNewLine & _
                "values (" & m_ValueList & ");"

    ' The identity hooks wrap the insert only on SQL Server targets.
    If m_Target.IsSqlServer Then
      strRetVal = Identity_Insert_On() & vbNewLine & strRetVal & vbNewLine & Identity_Insert_Off()
    End If

    Return strRetVal
  End Function

  ''' <summary>
  ''' These collections hold class names that Drop_Object resolves and drops before this object.
  ''' </summary>
  Public ReadOnly Property DependentTables As Collection
    Get
      Return m_DependentTables
    End Get
  End Property

  Public ReadOnly Property DependentViews As Collection
    Get
      Return m_DependentViews
    End Get
  End Property

  Public ReadOnly Property DependentProcs As Collection
    Get
      Return m_DependentProcs
    End Get
  End Property

  Public ReadOnly Property DependentFunctions As Collection
    Get
      Return m_DependentFunctions
    End Get
  End Property

  Public ReadOnly Property DependentTriggers As Collection
    Get
      Return m_DependentTriggers
    End Get
  End Property

  Public Property IsNewTable As Boolean
    Get
      Return m_IsNewTable
    End Get
    Set(value As Boolean)
      m_IsNewTable = value
    End Set
  End Property

  Public Property IsView As Boolean Implements ITable.IsView
    Get
      Return m_IsView
    End Get
    Set(value As Boolean)
      m_IsView = value
    End Set
  End Property

  Public Property IsProc As Boolean Implements ITable.IsProc
    Get
      Return m_IsProc
    End Get
    Set(value As Boolean)
      m_IsProc = value
    End Set
  End Property

  Public Property IsFunc As Boolean Implements ITable.IsFunc
    Get
      Return m_IsFunc
    End Get
    Set(value As Boolean)
      m_IsFunc = value
    End Set
  End Property

  Public Property IsTrigger As Boolean Implements ITable.IsTrigger
    Get
      Return m_IsTrigger
    End Get
    Set(value As Boolean)
      m_IsTrigger = value
    End Set
  End Property

  Public Property IsTableType As Boolean Implements ITable.IsTableType
    Get
      Return m_IsTableType
    End Get
    Set(value As Boolean)
      m_IsTableType = value
    End Set
  End Property

  Public Property CreateTable As Boolean Implements ITable.CreateTable
    Get
      Return m_CreateTable
    End Get
    Set(value As Boolean)
      m_CreateTable = value
    End Set
  End Property

  Public Property UseDefaultIfNull As Boolean
    Get
      Return m_UseDefaultIfNull
    End Get
    Set(value As Boolean)
      m_UseDefaultIfNull = value
    End Set
  End Property

  ''' <summary>
  ''' Runs the derived class's initial-data SQL on the target, and skips it when the SQL is empty.
  ''' </summary>
  Public Overridable Sub Insert_Initial_Data() Implements ITable.Insert_Initial_Data
    ' This method only gets called if this table is new or it has just been changed or added

    Dim strSql As String = Insert_Initial_Data_SQL()

    If strSql <> String.Empty Then
      m_Target.Execute_Sql(strSql)
    End If
  End Sub

  ''' <summary>
  ''' Empty by default, so Insert_Initial_Data does nothing unless this is overridden.
  ''' </summary>
  Protected Overridable Function Insert_Initial_Data_SQL() As String
    ' Return a SQL string useful for inserting data into this table for initail data loads or default settings
    Return String.Empty
  End Function

End Class
