' Moves prospects into the customer table and their job items into the job-item table, creating no
' tables of their own and reading the source in slices of an integer counter. Each select is a
' UNION ALL of two branches under the same counter range. One branch takes child prospects joined
' to their parent for its counter, and the other takes prospects with no parent. Rows carry the
' source counters in Old* columns, and Finally_Do_This turns them into GUID links. The job-item
' update joins on tblCustomer.OldProspectId, so the prospect rows must be inserted first.
Imports SharedFunctions

Public Class tblProspect
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblProspect", pSource, pTarget)
        ' Create_Table_Sql returns an empty script, and Build_Sql_For_Record writes into
        ' tblCustomer. CCounter is the column that Select_Data_Sql pages on.
        CreateTable = False
        m_CounterField = "CCounter"
        UseDefaultIfNull = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Return sb.ToString
    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        Dim tableFields As New Hashtable
        ' UCounter and OldParentId come from the joins in Select_Data_Sql, so they are added to
        ' the schema-only query to get map entries.
        Dim sql As String = "select top 1 *, 0 as UCounter, 0 as OldParentId from [" & TableName & "] where 1 = 2"
        Dim tfFound As Boolean = True

        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In dt.Columns
                Select Case DirectCast(dc, DataColumn).ColumnName
                    Case "CCounter"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "OldProspectId"))
                    Case "UCounter"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "SchedUserId"))
                    Case "CConverted"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "Converted"))
                    ' These columns get an empty target, so Build_Sql_For_Record skips them.
                    Case "SchedUser",
                         "CParentRefID",
                         "CGUID"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    Case Else
                        ' tfFound is always True, so this tests only the PUDF prefix, which
                        ' becomes CUDF: PUDF3 maps to CUDF plus Substring(4, 1), giving CUDF3.
                        If tfFound = dc.ColumnName.StartsWith("PUDF") Then
                            tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "CUDF" & dc.ColumnName.Substring(4, dc.ColumnName.Length - 4)))
                        Else
                            tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                        End If

                End Select
            Next
        End Using

        Return tableFields

    End Function

    Protected Overrides Function Select_Data_Sql() As String

        Dim sb As New System.Text.StringBuilder

        sb.AppendLine("SELECT p.*, u.UCounter, r.CCounter as OldParentId")
        ' Prospects with a CParentRefID get the parent's CCounter as OldParentId. One whose
        ' CParentRefID matches no prospect falls in neither branch. The LEFT JOIN keeps prospects
        ' with no matching user, leaving UCounter null.
        sb.AppendLine("FROM (tblProspect AS p LEFT JOIN tblUser AS u ON p.SchedUser = u.UInitial) INNER JOIN tblProspect AS r ON p.CParentRefID = r.CListID")
        sb.AppendLine("WHERE p.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")
        sb.AppendLine("union all")
        ' Top-level prospects get OldParentId 0, which the OldParentId > 0 filter in
        ' Finally_Do_This leaves out.
        sb.AppendLine("SELECT p.*, u.UCounter, 0 as OldParentId")
        sb.AppendLine("FROM (tblProspect AS p LEFT JOIN tblUser AS u ON p.SchedUser = u.UInitial)")
        sb.AppendLine("where p.CParentRefID is null")
        sb.AppendLine("  and p.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")

        Return sb.ToString
    End Function

    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, ByVal pSourceValue As Object)

        Dim tempValue As Object

        tempValue = DBNull.Value

        ' A null CCreateDateTime reaches here because a DBNull's type name is not datetime, so
        ' Build_Sql_For_Record sends it through its plain branch. It is replaced by the current
        ' local time as a yyyy-MM-dd HH:mm:ss string.
        Select Case pTxFld.TargetFieldName
            Case "CCreateDateTime"
                If IsDBNull(pSourceValue) Then
                    tempValue = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
                Else
                    tempValue = pSourceValue
                End If
            Case Else
                tempValue = pSourceValue
        End Select


        ' Any other DBNull value is not passed on to the base builder at all.
        If Not IsDBNull(tempValue) Then
            MyBase.Build_Sql_For_Field(pTxFld, tempValue)
        End If

    End Sub

    Protected Overrides Function Build_Sql_For_Record(ByRef pDr As DataRow) As String
        For Each field As TxField In m_Fields.Values
            ' Only fields with both names are processed. A DateTime value is passed on only when
            ' strictly between 1753-01-01 and 9999-12-31, so dates outside that range never reach
            ' Build_Sql_For_Field.
            If field.TargetFieldName.Length > 0 AndAlso field.SourceFieldName.Length > 0 Then
                If pDr(field.SourceFieldName).GetType.Name.ToLower = "datetime" Then
                    If Not IsDBNull(pDr(field.SourceFieldName)) Then
                        Dim d As Date = CDate(pDr(field.SourceFieldName))
                        If d > DateSerial(1753, 1, 1) AndAlso d < DateSerial(9999, 12, 31) Then
                            Build_Sql_For_Field(field, d)
                        End If
                    End If
                Else
                    Build_Sql_For_Field(field, pDr(field.SourceFieldName))
                End If
            End If
        Next

        ' The target table is tblCustomer, not this class's TableName, using the lists built by
        ' the per-field calls above.
        Return "insert into [tblCustomer] (" & m_FieldList & ") " & vbNewLine & "values (" & m_ValueList & ");"
    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim sb As New System.Text.StringBuilder

        ' For prospect 7 with parent 3, the row (7, 3, guid of 7) gets as ParentGuid the
        ' CustomerId of the row whose OldProspectId is 3. That GUID is then written to ParentId of
        ' the row whose CustomerId is the guid of 7.
        sb.AppendLine("create table #tmp2 (OldProspectId int, OldParentId int, ProspectGuid uniqueidentifier, ParentGuid uniqueidentifier, primary key (OldProspectId));")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tmpProspect_OldParentId] ON #tmp2 ([OldParentId] Asc);")
        sb.AppendLine("insert into #tmp2(OldProspectId, OldParentId, ProspectGuid)")
        sb.AppendLine("select OldProspectId, OldParentId, CustomerId from tblCustomer where OldParentId > 0 and OldProspectId is not null;")
        sb.AppendLine("update #tmp2 set ParentGuid = p.CustomerId")
        sb.AppendLine("from #tmp2 as t inner join tblCustomer as p on t.OldParentId = p.OldProspectId;")
        sb.AppendLine("update tblCustomer set ParentId = t.ParentGuid")
        sb.AppendLine("from tblCustomer inner join #tmp2 as t on tblCustomer.CustomerId = t.ProspectGuid;")
        sb.AppendLine("DROP TABLE #tmp2;")

        ' Campaigns are matched by name, only on rows that came from prospects.
        sb.AppendLine("update tblCustomer set MarketingId = m.MarketingId")
        sb.AppendLine("from tblCustomer as c inner join tblMarketing as m on c.CMktgCampaign = m.MCampaign")
        sb.AppendLine("where c.OldProspectId is not null;")

        ' RecordType depends on ParentId, so these must run after the parent update; prospect rows
        ' get 10 without a parent and 12 with one.
        sb.AppendLine("update tblCustomer set RecordType = 10 where ParentId is null and OldProspectId is not null;")
        sb.AppendLine("update tblCustomer set RecordType = 12 where ParentId is not null  and OldProspectId is not null;")
        sb.AppendLine("update tblCustomer set ConvertedToId = c.CustomerId")
        sb.AppendLine("from tblCustomer inner join tblCustomer as c on tblCustomer.CConvertedCListID = c.CListID")
        sb.AppendLine("where tblCustomer.OldProspectId is not null;")
        ' RecordType > 9 covers the 10 and 12 just set; Converted is cleared where no conversion
        ' target is recorded.
        sb.AppendLine("update tblCustomer set Converted = 0")
        sb.AppendLine("from tblCustomer")
        sb.AppendLine("where CConvertedCListID is null and RecordType > 9 and Converted <> 0;")

        Return sb.ToString
    End Function
End Class

Public Class tblProspectJobItem
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblProspectJobItem", pSource, pTarget)
        ' Job items are inserted into tblJobItem and paged on JICounter; no table is created.
        m_CounterField = "JICounter"
        CreateTable = False
        UseDefaultIfNull = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Return sb.ToString
    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        Dim tableFields As New Hashtable
        ' OldProspectId comes from the select's join, so it is added to get a map entry. CListID
        ' is only a join key, and JICounter is kept in OldJICounter.
        Dim sql As String = "select top 1 *, 0 as OldProspectId from [" & TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In dt.Columns
                Select Case DirectCast(dc, DataColumn).ColumnName
                    Case "CListID"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    Case "JICounter"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "OldJICounter"))
                    Case Else
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return tableFields

    End Function

    Protected Overrides Function Build_Sql_For_Record(ByRef pDr As DataRow) As String
        Dim tempStr As String

        For Each field As TxField In m_Fields.Values
            If field.TargetFieldName.Length > 0 AndAlso field.SourceFieldName.Length > 0 Then
                ' Same date-range rule as tblProspect.Build_Sql_For_Record.
                If pDr(field.SourceFieldName).GetType.Name.ToLower = "datetime" Then
                    If Not IsDBNull(pDr(field.SourceFieldName)) Then
                        Dim d As Date = CDate(pDr(field.SourceFieldName))
                        If d > DateSerial(1753, 1, 1) AndAlso d < DateSerial(9999, 12, 31) Then
                            Build_Sql_For_Field(field, d)
                        End If
                    End If
                Else
                    Build_Sql_For_Field(field, pDr(field.SourceFieldName))
                End If
            End If
        Next

        tempStr = "insert into [tblJobItem] (" & m_FieldList & ") " & vbNewLine & "values (" & m_ValueList & ");"

        ' The insert is wrapped between Identity_Insert_On and Identity_Insert_Off only when the
        ' target is SQL Server.
        If m_Target.IsSqlServer Then
            tempStr = Identity_Insert_On() & vbNewLine & tempStr & vbNewLine & Identity_Insert_Off()
        End If

        Return tempStr
    End Function

    Protected Overrides Function Select_Data_Sql() As String

        Dim sb As New System.Text.StringBuilder

        sb.AppendLine("SELECT j.*, p.CCounter as OldProspectId")
        ' The two branches mirror tblProspect.Select_Data_Sql, so job items are taken for the same
        ' prospects: children with a matching parent, and prospects with no parent.
        sb.AppendLine("FROM (tblProspectJobItem AS j INNER JOIN tblProspect AS p on j.CListID = p.CListID)")
        sb.AppendLine("    INNER JOIN tblProspect AS r ON p.CParentRefID = r.CListID")
        sb.AppendLine("WHERE j.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")
        sb.AppendLine("union all")
        sb.AppendLine("SELECT j.*, p.CCounter as OldProspectId")
        sb.AppendLine("FROM tblProspectJobItem AS j INNER JOIN tblProspect AS p on j.CListID = p.CListID")
        sb.AppendLine("where p.CParentRefID is null")
        sb.AppendLine("  and j.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")

        Return sb.ToString
    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim sb As New System.Text.StringBuilder

        ' Links each job item to the customer row copied from its prospect, matching on
        ' OldProspectId.
        sb.AppendLine("update tblJobItem set CustomerId = cu.CustomerId")
        sb.AppendLine("from tblJobItem as co inner join tblCustomer as cu on co.OldProspectId = cu.OldProspectId;")

        Return sb.ToString
    End Function
End Class
