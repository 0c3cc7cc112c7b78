''' <summary>
''' Maps rows of a database table to DataList records and writes them back, all through the one
''' Database held in m_Db, which Dispose also disposes. Reads turn each DataRow into a DataList by
''' column type through Sql_To_DotNet_Value or its Revised twin, then clear Changed so freshly
''' loaded data is not dirty. Writes go through Save_Object, which picks insert or update from the
''' record's id and ForceAddNew, checks the DataClass permission, and emits parameterized SQL
''' holding changed fields plus audit columns. Get_Layout produces a blank record whose later edits
''' drive that insert.
''' </summary>
Public Class DataObject : Implements IDisposable

    ''' <summary>
    ''' Members take 0 to 4 in declared order; each alias below reuses the number of its target, so
    ''' SQL, SQLSERVER and the rest compare equal to MSSQL and ACCESS to MSAccess, and code testing
    ''' the value cannot tell an alias from its target.
    ''' </summary>
    Public Enum DATABASE_TYPE
        [Unknown]
        [MySQL]
        [MSSQL]
        [MSAccess]
        [ODBC]
        ' The names the other parts use for the same kinds
        [SqlSvr2005] = MSSQL
        [SQLOLEDB] = MSSQL
        [SQL_SERVER] = MSSQL
        [SQLSERVER] = MSSQL
        [SQL] = MSSQL
        [ACCESS] = MSAccess
    End Enum

    ''' <summary>
    ''' Used by every query in this class and disposed by Dispose, including a Database handed in
    ''' through the first constructor, so that caller gives up ownership of it.
    ''' </summary>
    Private m_Db As MiroRia.Data.Database = Nothing

    ' Default constructor
    Sub New(ByVal pDatabase As MiroRia.Data.Database)
        m_Db = pDatabase
    End Sub

    ' Constructor that lets you specify your own context.
    Sub New(ByVal pDatabaseType As MiroRia.Data.DataObject.DATABASE_TYPE, ByVal pConnectionString As String)
        ' Here the Database is created and owned by this object from the start.
        m_Db = New MiroRia.Data.Database(pDatabaseType, pConnectionString)
    End Sub

    ' This sub will take a DataCollection that doesn't have a SQL, build it, fill it, and add items.
    Public Sub Fill_Collection(ByRef pCollection As DataCollection)

        Dim sSql As String = pCollection.SQL()
        Dim oParms As New List(Of KeyValuePair(Of String, Object))

        ' A non-empty SQL from the collection runs as is, with no parameters. Example for an empty
        ' one: TableName Orders, LinkField CustId, LinkValue 7 gives SELECT * FROM Orders WHERE
        ' CustId = @parmLinkValue with the parameter bound to 7.
        If sSql.Length = 0 Then
            If pCollection.LinkField.Length > 0 Then
                sSql = "SELECT * FROM " & pCollection.TableName & " WHERE " & pCollection.LinkField & " = @parmLinkValue"
                oParms.Add(New KeyValuePair(Of String, Object)("@parmLinkValue", pCollection.LinkValue))
            Else
                sSql = "SELECT * FROM " & pCollection.TableName & ";"
            End If
        End If

        ' Rows go through the non-revised mapping, so null text columns arrive as empty strings.
        Dim tmpTable As DataTable = m_Db.Execute_DataTable(sSql, oParms)
        For Each dr As DataRow In tmpTable.Rows
            Dim oData As DataList = DataRow_To_DataList(dr)
            ' Cleared so records just read are not taken for unsaved edits.
            oData.Changed = False
            pCollection.Add(oData)
        Next
        ' The table only carries rows; once they are copied into DataLists it is released.
        tmpTable.Dispose()

        ' Sleep(0) hands the rest of this thread's time slice to any other ready thread before
        ' returning.
        System.Threading.Thread.Sleep(0)

    End Sub

    ''' <summary>
    ''' Same walk as DataRow_To_DataList, but values go in through SetValue_Revised and
    ''' Sql_To_DotNet_Value_Revised, which keeps a null in an unlisted column type as DBNull.Value
    ''' instead of an empty string.
    ''' </summary>
    Public Shared Function DataRow_To_DataList_Revised(ByVal pRow As DataRow) As DataList

        Dim oResult As New DataList(pRow.Table.Columns.Count)

        For Each col As DataColumn In pRow.Table.Columns
            oResult.SetValue_Revised(col.ColumnName, Sql_To_DotNet_Value_Revised(col.DataType, New DataValue(pRow(col.ColumnName))))
        Next

        Return oResult

    End Function

    Public Shared Function DataRow_To_DataList(ByVal pRow As DataRow) As DataList

        Dim oResult As New DataList(pRow.Table.Columns.Count)

        ' Build an object from the row.
        For Each col As DataColumn In pRow.Table.Columns
            ' The column's declared DataType picks the conversion, not the cell's runtime type, so
            ' a DBNull cell still follows its column's branch.
            oResult.Add(col.ColumnName, DataObject.Sql_To_DotNet_Value(col.DataType, New DataValue(pRow(col.ColumnName))))
        Next

        Return oResult

    End Function

    ''' <summary>
    ''' Chooses by the lower-cased .NET type name of the column. Nulls become DBNull.Value for
    ''' datetime, guid and unlisted types, 0 for int32 and boolean, and 0 for uint64 and decimal
    ''' through DataValue's numeric path. Booleans come back as Int32, true as 1 and false as 0;
    ''' guids are rebuilt from their text.
    ''' </summary>
    Public Shared Function Sql_To_DotNet_Value_Revised(ByVal pDataType As Type, ByVal pValue As DataValue) As Object

        Select Case pDataType.Name.ToLower
            Case "uint64" : Return pValue.ToDecimal
            Case "datetime"
                If pValue.IsDBNull Then
                    Return DBNull.Value
                Else
                    Return pValue.ToDate
                End If
            Case "int32"
                If pValue.IsDBNull Then
                    Return 0
                Else
                    Return pValue.ToInt32
                End If
            Case "boolean"
                If pValue.IsDBNull Then
                    Return 0
                Else
                    Return pValue.ToInt32
                End If
            Case "decimal" : Return pValue.ToDecimal
            Case "guid"
                If pValue.IsDBNull Then
                    Return DBNull.Value
                Else
                    Return New Guid(pValue.ToString)
                End If

            ' Types not listed, such as Int64, Double, Byte or String, come back as text; a bigint
            ' 5 becomes "5".
            Case Else
                If pValue.IsDBNull Then
                    Return DBNull.Value
                Else
                    Return pValue.ToString
                End If

        End Select

    End Function

    Public Shared Function Sql_To_DotNet_Value(ByVal pDataType As Type, ByVal pValue As DataValue) As Object

        Select Case pDataType.Name.ToLower
            Case "uint64" : Return pValue.ToDecimal
            Case "datetime"
                If pValue.IsDBNull Then
                    Return DBNull.Value
                Else
                    Return pValue.ToDate
                End If
            Case "int32"
                If pValue.IsDBNull Then
                    Return 0
                Else
                    Return pValue.ToInt32
                End If
            Case "boolean"
                If pValue.IsDBNull Then
                    Return 0
                Else
                    Return pValue.ToInt32
                End If
            Case "decimal" : Return pValue.ToDecimal
            Case "guid"
                If pValue.IsDBNull Then
                    Return DBNull.Value
                Else
                    Return New Guid(pValue.ToString)
                End If

            ' No null test: DataValue.ToString yields String.Empty for null, so a null column and
            ' an empty text column read back alike.
            Case Else : Return pValue.ToString

        End Select

    End Function

    ''' <summary>
    ''' One row is fetched only so the returned DataTable carries the column types.
    ''' </summary>
    Public Function Get_Layout(ByVal pTableName As String, ByVal pIdFieldName As String) As DataList

        Dim tmpTable As DataTable = m_Db.Execute_DataTable("SELECT TOP 1 * FROM " & pTableName & ";")

        Dim oLayout As New DataList(tmpTable.Columns.Count)

        ' Defaults by type: datetime and guid columns get Nothing through SetValue, other value
        ' types a DataValue of 0, reference types such as text an empty string; an int Qty starts
        ' at 0, an nvarchar Name at "".
        For Each col As DataColumn In tmpTable.Columns
            If col.DataType.Name.ToLower = "datetime" Then
                oLayout.SetValue(col.ColumnName, Nothing)
            ElseIf col.DataType.Name.ToLower = "guid" Then
                oLayout.SetValue(col.ColumnName, Nothing)
            ElseIf col.DataType.IsValueType Then
                oLayout(col.ColumnName) = New DataValue(0)
            Else
                oLayout(col.ColumnName) = New DataValue(String.Empty)
            End If
        Next

        ' If the Identity field is a Guid, initialize it to an empty guid.
        If tmpTable.Columns(pIdFieldName).DataType.Name.ToLower = "guid" Then
            oLayout.SetValue(pIdFieldName, Guid.Empty)
        End If

        ' Clearing after the defaults are set means only fields the caller edits afterwards reach
        ' ChangedFields, and so the INSERT column list.
        oLayout.ChangedFields.Clear()

        tmpTable.Dispose()

        Return oLayout

    End Function

    ''' <summary>
    ''' Id text "0" or the empty-guid text falls through to insert; any other id jumps to DoUpdate
    ''' unless ForceAddNew is set. Example: id "42" updates, but with ForceAddNew True it inserts,
    ''' id column included.
    ''' </summary>
    Public Sub Save_Object(ByVal pClass As DataClass, ByVal pUserName As String)

        ' Determine if we are going to do an ADD or an UPDATE.

        ' If the ID is 0 or an empty guid, it must be new, so add it.
        Select Case pClass.List.Item(pClass.IdField).ToString
            ' The empty Case body lets these ids leave the Select and continue into the insert
            ' path.
            Case "0", Guid.Empty.ToString
            Case Else
                If Not pClass.ForceAddNew Then GoTo DoUpdate
        End Select

        ' The flag is set before the permission test, so it stays set even when the exception is
        ' thrown.
        pClass.IsInsertAction = True
        If Not pClass.InsertIsAllowed Then Throw New Exception(String.Format("Disallowed action '{0}': {1}", DataClass.ActionDesc(pClass), pClass.DisallowedInsertHint))
        Save_New_Object(pClass, pUserName)
        ' Keeps the insert path from running on into DoUpdate.
        Return

DoUpdate:

        pClass.IsUpdateAction = True
        If Not pClass.UpdateIsAllowed Then Throw New Exception(String.Format("Disallowed action '{0}': {1}", DataClass.ActionDesc(pClass), pClass.DisallowedUpdateHint))
        Save_Existing_Object(pClass, pUserName)

    End Sub

    ''' <summary>
    ''' Column names go to oSql and values to oValues in step; sDelim becomes a comma only after the
    ''' first column, keeping both lists aligned.
    ''' </summary>
    Private Sub Save_New_Object(ByRef pClass As DataClass, ByVal pUserName As String)

        Dim useNullGuidRoutine As Boolean
        ' Empty guids are sent as NULL only when AllowNullGuid is on and NullGuidFields has
        ' entries.
        If pClass.AllowNullGuid AndAlso pClass.NullGuidFields IsNot Nothing AndAlso pClass.NullGuidFields.Count > 0 Then
            useNullGuidRoutine = True
        End If

        ' Read before saving, because the identity branch below overwrites the id.
        Dim sID As String = pClass.List.Item(pClass.IdField).ToString

        Dim sDelim As String = String.Empty

        Dim oSql As New System.Text.StringBuilder
        Dim oValues As New System.Text.StringBuilder
        Dim oParms As New List(Of KeyValuePair(Of String, Object))

        oSql.Append("INSERT INTO " & pClass.TableName & " (")
        oValues.Append(" VALUES (")

        For Each sKeyName As String In pClass.List.Keys
            ' The id column is left out so the database assigns it, unless ForceAddNew or a Guid
            ' id means the caller's id must be sent. utclastchanged and keys starting with "__"
            ' are never inserted.
            If sKeyName.CompareTo(pClass.IdField) <> 0 OrElse pClass.ForceAddNew OrElse pClass.IdIsGuid Then
                If sKeyName.CompareTo("utclastchanged") <> 0 AndAlso
                    Not sKeyName.StartsWith("__") Then
                    Dim oType As Type
                    ' For a null field oType is Object, but it goes unused because nulls are
                    ' written as a literal NULL below.
                    If pClass.List(sKeyName).IsDBNull Then
                        oType = New Object().GetType()
                    Else
                        oType = pClass.List(sKeyName).BaseValue.GetType
                    End If
                    ' Audit columns are written whether or not they changed: timestamps from the
                    ' server's GETUTCDATE(), user columns from pUserName inlined with quotes
                    ' doubled, so ab'c becomes 'ab''c'.
                    If sKeyName.CompareTo("utctimestamp") = 0 OrElse sKeyName.CompareTo("lastchanged") = 0 Then
                        oSql.Append(sDelim & sKeyName)
                        oValues.Append(sDelim & "GETUTCDATE()")
                        If sDelim.Length = 0 Then sDelim = ","
                    ElseIf sKeyName.CompareTo("lastchangedby") = 0 OrElse sKeyName.CompareTo("createdby") = 0 Then
                        oSql.Append(sDelim & sKeyName)
                        oValues.Append(sDelim & "'" & pUserName.Replace("'", "''") & "'")
                        If sDelim.Length = 0 Then sDelim = ","
                    ElseIf pClass.List.ChangedFields.ContainsKey(sKeyName) Then
                        oSql.Append(sDelim & sKeyName)
                        If pClass.List(sKeyName).IsDBNull Then
                            oValues.Append(sDelim & "NULL")
                        Else
                            oValues.Append(sDelim & "@" & sKeyName)
                            ' Order matters: DateTime, Guid and enums are all value types, so they
                            ' are tested before IsValueType. DateTime goes as ToSqlString text,
                            ' enums as Int32, other value types (Boolean and Int32 included) as
                            ' Decimal, the rest as strings.
                            If oType.Name.ToLower.CompareTo("datetime") = 0 Then
                                oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToDateEx.ToSqlString))
                            ElseIf oType.Name.ToLower.CompareTo("guid") = 0 Then
                                ' In nullable guid fields an empty guid is saved as DBNull.Value.
                                If useNullGuidRoutine = True AndAlso pClass.NullGuidFields.Contains(sKeyName) AndAlso pClass.List(sKeyName).ToGuid = Guid.Empty Then
                                    oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, DBNull.Value))
                                Else
                                    oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToString))
                                End If
                            ElseIf oType.IsEnum Then
                                oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToInt32))
                            ElseIf oType.IsValueType Then
                                oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToDecimal))
                            Else
                                oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToString))
                            End If
                        End If
                        If sDelim.Length = 0 Then sDelim = ","
                    End If
                End If
            End If
        Next

        oSql.Append(") ")
        oValues.Append("); ")

        oSql.Append(oValues.ToString & vbCrLf)

        ' Only a numeric id of 0 asks for a new identity: SCOPE_IDENTITY() in the same batch
        ' returns the value the INSERT generated and it becomes the id. Example: keys id, name,
        ' createdby, with name changed and user bob, give INSERT INTO T (name,createdby)  VALUES
        ' (@name,'bob'); followed by that select.
        If sID = "0" AndAlso Not pClass.IdIsGuid Then
            oSql.Append("SELECT SCOPE_IDENTITY();" & vbCrLf)
            pClass.List.SetValue(pClass.IdField, m_Db.Execute_Scalar(oSql.ToString, oParms))
        Else
            m_Db.Execute_NonQuery(oSql.ToString, oParms)
        End If

        ' Reset so saving the same object again takes the update path.
        pClass.ForceAddNew = False
        pClass.List.Changed = False

    End Sub

    ''' <summary>
    ''' Builds UPDATE ... SET pairs for changed fields and audit columns, then a WHERE on the id;
    ''' the id and utctimestamp are never set.
    ''' </summary>
    Private Sub Save_Existing_Object(ByRef pClass As DataClass, ByVal pUserName As String)
        Dim useNullGuidRoutine As Boolean
        If pClass.AllowNullGuid AndAlso pClass.NullGuidFields IsNot Nothing AndAlso pClass.NullGuidFields.Count > 0 Then
            useNullGuidRoutine = True
        End If
        Dim sID As String = pClass.List.Item(pClass.IdField).ToString

        Dim sDelim As String = String.Empty

        Dim oSql As New System.Text.StringBuilder
        Dim oParms As New List(Of KeyValuePair(Of String, Object))

        oSql.Append("UPDATE " & pClass.TableName & " SET ")

        For Each sKeyName As String In pClass.List.Keys
            ' Don't attempt to update these fields. They constitute a primary key and have no other use.
            If sKeyName.CompareTo(pClass.IdField) <> 0 AndAlso sKeyName.CompareTo("utctimestamp") <> 0 AndAlso
                Not sKeyName.StartsWith("__") Then
                Dim oType As Type
                If pClass.List(sKeyName).IsDBNull Then
                    oType = New Object().GetType()
                Else
                    oType = pClass.List(sKeyName).BaseValue.GetType
                End If
                ' Only utclastchanged gets server time and only lastchangedby the user;
                ' lastchanged and createdby are handled like any field. Because these two are
                ' written whenever present, an update with no edited fields still runs if either
                ' exists.
                If sKeyName.CompareTo("utclastchanged") = 0 Then
                    oSql.Append(sDelim & sKeyName & " = ")
                    oSql.Append("GETUTCDATE()")
                    If sDelim.Length = 0 Then sDelim = ","
                ElseIf sKeyName.CompareTo("lastchangedby") = 0 Then
                    oSql.Append(sDelim & sKeyName & " = ")
                    oSql.Append("'" & pUserName.Replace("'", "''") & "'")
                    If sDelim.Length = 0 Then sDelim = ","
                ElseIf pClass.List.ChangedFields.ContainsKey(sKeyName) Then
                    oSql.Append(sDelim & sKeyName & " = ")
                    If pClass.List(sKeyName).IsDBNull Then
                        oSql.Append("NULL")
                    Else
                        oSql.Append("@" & sKeyName)
                        If oType.Name.ToLower.CompareTo("datetime") = 0 Then
                            oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToDateEx.ToSqlString))
                        ElseIf oType.Name.ToLower.CompareTo("guid") = 0 Then
                            If useNullGuidRoutine = True AndAlso pClass.NullGuidFields.Contains(sKeyName) AndAlso pClass.List(sKeyName).ToGuid = Guid.Empty Then
                                oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, DBNull.Value))
                            Else
                                oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToString))
                            End If
                        ElseIf oType.IsEnum Then
                            oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToInt32))
                        ElseIf oType.IsValueType Then
                            oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToDecimal))
                        Else
                            oParms.Add(New KeyValuePair(Of String, Object)("@" & sKeyName, pClass.List(sKeyName).ToString))
                        End If
                    End If
                    If sDelim.Length = 0 Then sDelim = ","
                End If
            End If
        Next

        ' With no column to set there is nothing to write.
        If sDelim.Length = 0 Then
            pClass.List.Changed = False
            Return
        End If

        ' Both branches build the same WHERE and differ only in the bound value: a Guid id goes as
        ' its text, any other as the stored object, such as Int32 42.
        If pClass.IdIsGuid Then
            oSql.Append(" WHERE " & pClass.IdField & " = @parmIdValue;")
            oParms.Add(New KeyValuePair(Of String, Object)("@parmIdValue", sID))
        Else
            oSql.Append(" WHERE " & pClass.IdField & " = @parmIdValue;")
            oParms.Add(New KeyValuePair(Of String, Object)("@parmIdValue", pClass.List(pClass.IdField).BaseValue))
        End If

        m_Db.Execute_NonQuery(oSql.ToString, oParms)

        pClass.List.Changed = False

        Return

    End Sub

    ''' <summary>
    ''' The guid text is quoted straight into WHERE. Only exactly one matching row replaces
    ''' pClass.List and sets IdIsGuid; zero or several leave pClass unchanged with no error.
    ''' </summary>
    Public Sub Get_One_Object_By_ID_Revised(ByRef pClass As DataClass, ByVal pGuid As Guid)

        Dim oSql As New System.Text.StringBuilder

        oSql.Append("SELECT * FROM " & pClass.TableName & " " & vbCrLf)
        oSql.Append("WHERE " & pClass.IdField & " = '" & pGuid.ToString & "';" & vbCrLf)

        Dim tmpTable As DataTable = m_Db.Execute_DataTable(oSql.ToString)

        If tmpTable.Rows.Count = 1 Then
            Dim ohData As DataList = DataRow_To_DataList_Revised(tmpTable.Rows(0))
            pClass.IdIsGuid = True
            ohData.Changed = False
            pClass.List = ohData
        End If

    End Sub

    ''' <summary>
    ''' Same as the Revised lookup but converts through DataRow_To_DataList, so null text columns
    ''' come back as empty strings.
    ''' </summary>
    Public Sub Get_One_Object_By_ID(ByRef pClass As DataClass, ByVal pGuid As Guid)

        Dim oSql As New System.Text.StringBuilder

        oSql.Append("SELECT * FROM " & pClass.TableName & " " & vbCrLf)
        oSql.Append("WHERE " & pClass.IdField & " = '" & pGuid.ToString & "';" & vbCrLf)

        Dim tmpTable As DataTable = m_Db.Execute_DataTable(oSql.ToString)

        If tmpTable.Rows.Count = 1 Then
            Dim ohData As DataList = DataRow_To_DataList(tmpTable.Rows(0))
            pClass.IdIsGuid = True
            ohData.Changed = False
            pClass.List = ohData
        End If

    End Sub
    ''' <summary>
    ''' pWhere is placed verbatim after WHERE and must hold a condition; pOrderBy must not be
    ''' Nothing since its Length is read, and an empty one skips ORDER BY. The returned table is the
    ''' caller's to dispose.
    ''' </summary>
    Private Function Get_Objects(ByRef pClass As DataClass, ByVal pWhere As String, ByVal pOrderBy As String) As DataTable

        Dim oSql As New System.Text.StringBuilder

        oSql.Append("SELECT * FROM " & pClass.TableName & " " & vbCrLf)
        oSql.Append("WHERE " & pWhere & " " & vbCrLf)
        If pOrderBy.Length > 0 Then
            oSql.Append("ORDER BY " & pOrderBy & " " & vbCrLf)
        End If
        oSql.Append(";")

        Return m_Db.Execute_DataTable(oSql.ToString)

    End Function

    Public Sub Delete_Object(ByRef pClass As DataClass)

        ' Set before the check, so the flag stays set even when the check throws.
        pClass.IsDeleteAction = True
        If Not pClass.DeleteIsAllowed Then Throw New Exception(String.Format("Disallowed action '{0}': {1}", DataClass.ActionDesc(pClass), pClass.DisallowedDeleteHint))

        Dim oParms As New List(Of KeyValuePair(Of String, Object))
        oParms.Add(New KeyValuePair(Of String, Object)("@value", pClass.List(pClass.IdField).BaseValue))

        Dim sSQL As String = "DELETE FROM " & pClass.TableName & " WHERE " & pClass.IdField & " = @value"

        m_Db.Execute_NonQuery(sSQL, oParms)

    End Sub

    '----------------------
    ' Dispose
    '----------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Only the disposing True path does work; with no finalizer declared here, False does nothing.
    ''' </summary>
    Public Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If m_Db IsNot Nothing Then m_Db.Dispose()
        End If
    End Sub

End Class
