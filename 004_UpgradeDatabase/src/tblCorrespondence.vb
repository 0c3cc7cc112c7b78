' Builds the SQL that moves correspondence rows from a source database into a new
' tblCorrespondence table in the target, and maps each old row to its new customer.
' Create_Table_Sql builds the target table with temporary OldCustomerId, OldCorrespondenceId and
' IsProspect columns. Get_Field_List and Select_Data_Sql then read source rows in XCounter ranges,
' and Build_Sql_For_Field fills in NOT NULL values that are missing. Finally_Do_This uses the
' temporary columns to set CustomerId from tblCustomer. Indexes_And_Foreign_Keys then drops those
' columns, so it has to run after Finally_Do_This.
Imports MiroRia.Database.ConnectionProvider
Imports System.Text
Imports System.Data
Imports System.Data.Common

Public Class tblCorrespondence
    Inherits TableBase

    ''' <summary>
    ''' Registers the tables, view and triggers that depend on this table, and sets XCounter as the
    ''' field whose range limits each source batch.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblCorrespondence", pSource, pTarget)
        Me.DependentTables.Add("tblCallDetails")
        Me.DependentTables.Add("tblCorrespondenceQASurveyQuestions")
        Me.DependentViews.Add("vwCorrespondenceDue")
        Me.DependentTriggers.Add("trgCorrespondence_Update")
        Me.DependentTriggers.Add("trgCorrespondence_Delete")
        m_CounterField = "XCounter"
    End Sub


    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New StringBuilder
        ' Drop_Object is called before the script text is built, so the returned SQL holds only
        ' the create statements.
        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sql.AppendLine("CREATE TABLE [dbo].[tblCorrespondence](")
        sql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblCorrespondence_Id] DEFAULT (newid()),")
        sql.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        sql.AppendLine("    [XType] [smallint] NOT NULL CONSTRAINT [DF_tblCorrespondence_XType] DEFAULT ((0)),")
        sql.AppendLine("    [XAssignedTo] [int] NOT NULL CONSTRAINT [DF_tblCorrespondence_XAssignedTo] DEFAULT ((0)),")
        sql.AppendLine("    [XDescription] [nvarchar](255) NULL,")
        sql.AppendLine("    [XDueDate] [datetime] NOT NULL,")
        sql.AppendLine("    [XDueTime] [smallint] NOT NULL CONSTRAINT [DF_tblCorrespondence_XDueTime] DEFAULT ((0)),")
        sql.AppendLine("    [XDueEnd] [smallint] NOT NULL CONSTRAINT [DF_tblCorrespondence_XDueEnd] DEFAULT ((0)),")
        sql.AppendLine("    [XComplete] [smallint] NOT NULL CONSTRAINT [DF_tblCorrespondence_XComplete] DEFAULT ((0)),")
        sql.AppendLine("    [XNotes] [nvarchar](max) NULL,")
        sql.AppendLine("    [XFileName] [nvarchar](255) NULL,")
        ' OldCustomerId, OldCorrespondenceId and IsProspect hold source keys only for the
        ' migration, and their indexes speed up the joins in Finally_Do_This.
        sql.AppendLine("    [OldCustomerId] [int] NULL,")
        sql.AppendLine("    [OldCorrespondenceId] [int] NULL,")
        sql.AppendLine("    [IsProspect] [int] NOT NULL,")
        sql.AppendLine("    NTEditSeq int NOT NULL CONSTRAINT DF_tblCorrespondence_NTEditSeq DEFAULT ((0)),")
        sql.AppendLine("    NTEditSeqUserId int not null constraint DF_tblCorrespondence_NTEditSeqUserId default (0),")
        sql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sql.AppendLine("    CONSTRAINT [PK_tblCorrespondence] PRIMARY KEY CLUSTERED ([Id] Asc)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCorrespondence_CustomerId] ON [dbo].[tblCorrespondence] ([CustomerId] Asc) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCorrespondence_XAssignedTo] ON [dbo].[tblCorrespondence] ([XAssignedTo] Asc) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCorrespondence_XDueDate] ON [dbo].[tblCorrespondence] ([XDueDate] Asc) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCorrespondence_OldCustomerId] ON [dbo].[tblCorrespondence] ([OldCustomerId] Asc) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblCorrespondence_OldCorrespondenceId] ON [dbo].[tblCorrespondence] ([OldCorrespondenceId] Asc) ON [PRIMARY];")

        Return sql.ToString
    End Function


    ''' <summary>
    ''' The query has a false WHERE clause, so it returns no rows, only the column schema. The two
    ''' extra literal columns make OldCustomerId and IsProspect appear in the field list even though
    ''' the source table lacks them.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim fields As New Hashtable
        Dim sql As String = "select top 1 *, 0 as OldCustomerId, 0 as IsProspect from [" & TableName & "] where 1 = 2"
        Using readerTable As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In readerTable.Columns
                Select Case dc.ColumnName
                    Case "XCounter"
                        ' The old integer key is kept in OldCorrespondenceId, while the new Id
                        ' comes from the newid() default.
                        fields.Add(dc.ColumnName, New TxField(dc.ColumnName, "OldCorrespondenceId"))
                    Case "CListID", "Exported", "XPicture"
                        ' These source columns get an empty target name, so they are not mapped to
                        ' any target column.
                        fields.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    Case "XAssignedTo"
                        ' The target XAssignedTo takes the UCounter value from the joined tblUser
                        ' row instead of the source initials held in XAssignedTo.
                        fields.Add(dc.ColumnName, New TxField("UCounter", "XAssignedTo"))
                    Case Else
                        fields.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return fields
    End Function


    ''' <summary>
    ''' Three UNION ALL branches cover source rows linked to a customer (IsProspect 0), linked to a
    ''' prospect (IsProspect 1), or with no CListID at all. A row whose CListID matches neither
    ''' table is left out by the inner joins. Each branch is limited to the inclusive counter range,
    ''' so with a start of 1 and a stop of 500 it reads XCounter 1 through 500.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT c.CListID, c.XCounter, c.XType, c.XAssignedTo, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes, c.XFileName, u.UCounter, cu.CCounter AS OldCustomerId, 0 AS IsProspect")
        sql.AppendLine("FROM (tblCorrespondence AS c LEFT JOIN tblUser AS u ON c.XAssignedTo = u.UInitial) INNER JOIN tblCustomer AS cu ON c.CListID = cu.CListID")
        sql.AppendLine("WHERE c.[" & m_CounterField & "] Between " & m_CounterStart & " and " & m_CounterStop & "")
        sql.AppendLine("UNION ALL SELECT c.CListID, c.XCounter, c.XType, c.XAssignedTo, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes, c.XFileName, u.UCounter, p.CCounter AS OldCustomerId, 1 AS IsProspect")
        sql.AppendLine("FROM (tblCorrespondence AS c LEFT JOIN tblUser AS u ON c.XAssignedTo = u.UInitial) INNER JOIN tblProspect AS p ON c.CListID = p.CListID")
        sql.AppendLine("WHERE c.[" & m_CounterField & "] Between " & m_CounterStart & " and " & m_CounterStop & "")
        ' Rows with no CListID get a NULL OldCustomerId, so Finally_Do_This finds no match for
        ' them and their CustomerId stays NULL.
        sql.AppendLine("UNION ALL SELECT c.CListID, c.XCounter, c.XType, c.XAssignedTo, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes, c.XFileName, u.UCounter, NULL AS OldCustomerId, 0 AS IsProspect")
        sql.AppendLine("FROM (tblCorrespondence AS c LEFT JOIN tblUser AS u ON c.XAssignedTo = u.UInitial) ")
        sql.AppendLine("WHERE c.CListID is null and c.[" & m_CounterField & "] Between " & m_CounterStart & " and " & m_CounterStop & "")
        Return sql.ToString
    End Function


    ''' <summary>
    ''' Gives defaults to values that the target declares NOT NULL. For example, a NULL due date
    ''' becomes today's date as "yyyy-MM-dd", and a NULL XDueTime becomes 0. Any value that is still
    ''' DBNull is not passed to the base method, so that field adds nothing to the generated SQL.
    ''' </summary>
    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, pSourceValue As Object)
        Dim tmpValue As Object = DBNull.Value

        Select Case pTxFld.TargetFieldName
            Case "XDueDate"
                If IsDBNull(pSourceValue) Then
                    tmpValue = DateTime.Now.ToString("yyyy-MM-dd")
                Else
                    tmpValue = pSourceValue
                End If
            Case "XDueTime", "XDueEnd", "XComplete"
                If IsDBNull(pSourceValue) Then
                    tmpValue = CShort(0)
                Else
                    tmpValue = pSourceValue
                End If
            Case Else
                tmpValue = pSourceValue
        End Select

        If Not IsDBNull(tmpValue) Then
            MyBase.Build_Sql_For_Field(pTxFld, tmpValue)
        End If
    End Sub


    Public Overrides Function Finally_Do_This() As String
        Dim sql As New StringBuilder

        ' The IsProspect flag chooses the join key: customer rows match tblCustomer.OldCustomerId
        ' and prospect rows match OldProspectId.
        sql.AppendLine("update tblCorrespondence set CustomerId = cu.CustomerId")
        sql.AppendLine("from tblCorrespondence as co inner join tblCustomer as cu on co.OldCustomerId = cu.OldCustomerId and co.IsProspect = 0;")
        sql.AppendLine("update tblCorrespondence set CustomerId = cu.CustomerId")
        sql.AppendLine("from tblCorrespondence as co inner join tblCustomer as cu on co.OldCustomerId = cu.OldProspectId and co.IsProspect = 1;")

        Return sql.ToString
    End Function


    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        ' The indexes are dropped before their columns because SQL Server will not drop a column
        ' that an index still uses.
        sql.AppendLine("DROP INDEX IX_tblCorrespondence_OldCustomerId ON tblCorrespondence;")
        sql.AppendLine("DROP INDEX IX_tblCorrespondence_OldCorrespondenceId ON tblCorrespondence;")
        sql.AppendLine("alter table tblCorrespondence drop column OldCustomerId;")
        sql.AppendLine("alter table tblCorrespondence drop column OldCorrespondenceId;")
        sql.AppendLine("alter table tblCorrespondence drop column IsProspect;")

        Return sql.ToString
    End Function

End Class
