''' <summary>
''' tblChecklistTaskResults is a child of tblChecklistTask.
''' </summary>
Public Class tblChecklistTaskResults
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblChecklistTaskResults", pSource, pTarget)

        '--- Adjust the various flags so that this table is created and treated correctly.
        UseDefaultIfNull = True                                                            ' Set this flag so that any null field (that has a default) will be set to that default.
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblChecklistTaskResults](")
        sb.AppendLine("    [ChecklistTaskResultID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblChecklistTaskResults_ChecklistTaskResultID] DEFAULT (newid()),")
        ' Left nullable because the new parent id is only filled by Finally_Do_This, then made NOT
        ' NULL in Indexes_And_Foreign_Keys.
        sb.AppendLine("    [ChecklistTaskID] [uniqueidentifier] NULL,")
        sb.AppendLine("    [ChecklistTaskResultsSequence] [smallint] NOT NULL CONSTRAINT [DF_tblChecklistTaskResults_ChecklistTaskResultsSequence] DEFAULT ((0)),")
        sb.AppendLine("    [ChecklistTaskResults] [nvarchar](255) NULL,")
        sb.AppendLine("    [ChecklistTaskResultsUserResponse] [nvarchar](255) NULL,")
        sb.AppendLine("    [ChecklistTaskResultsStatus] [smallint] NOT NULL CONSTRAINT [DF_tblChecklistTaskResults_ChecklistTaskResultsStatus] DEFAULT ((0)),")
        ' Holds the old integer keys only until the parent ids are mapped; both Old columns are
        ' dropped afterwards.
        sb.AppendLine("    [OldId] [int] NULL,")
        sb.AppendLine("    [OldChecklistTaskId] [int] NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblChecklistTaskResults] PRIMARY KEY CLUSTERED ([ChecklistTaskResultID] ASC)) ON [PRIMARY];")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Only bring over the fields that are in the new definition.
    ''' Make sure that the Target field is spelled correctly (takes care of field name changes).
    ''' Map old field ID to new ID.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim rtn As New Hashtable
        Dim Sql As String

        ' where 1 = 2 matches no rows, so only the source column schema is read.
        Sql = "select top 1 * from [" & TableName & "] where 1 = 2"

        Using DtTable As DataTable = m_Source.Execute_DataTable(Sql)
            For Each dc As DataColumn In DtTable.Columns
                Select Case dc.ColumnName
                    ' The old key name ends in Results; the new ChecklistTaskResultID gets its
                    ' value from the newid() default.
                    Case "ChecklistTaskResultsID"
                        rtn.Add(dc.ColumnName, New TxField(dc.ColumnName, "OldId"))         ' Re-map this Id field.
                    Case "ChecklistTaskID"
                        rtn.Add(dc.ColumnName, New TxField(dc.ColumnName, "OldChecklistTaskId"))         ' Re-map this Id field.
                    Case Else
                        rtn.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return rtn
    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim sb As New Text.StringBuilder

        ' Needs tblChecklistTask to still have its OldId column. A result matching no task keeps a
        ' null ChecklistTaskID, and the NOT NULL change then fails.
        sb.AppendLine("update tblChecklistTaskResults set ChecklistTaskID = p.ChecklistTaskID")
        sb.AppendLine("from tblChecklistTaskResults as c inner join tblChecklistTask as p on c.OldChecklistTaskId = p.OldId")

        Return sb.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sb As New Text.StringBuilder

        ' Assumes Finally_Do_This has already mapped ChecklistTaskID from these columns.
        sb.AppendLine("alter table tblChecklistTaskResults drop column OldId;")                                             ' No longer need this field.
        sb.AppendLine("alter table tblChecklistTaskResults drop column OldChecklistTaskId;")                                ' No longer need this field.
        sb.AppendLine("alter table tblChecklistTaskResults alter column ChecklistTaskID [uniqueidentifier] NOT NULL;")      ' Make this field NOT NULL now.

        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblChecklistTaskResults_ChecklistID] ON [dbo].[tblChecklistTaskResults] ([ChecklistTaskID] Asc) ON [PRIMARY];")

        sb.AppendLine("ALTER TABLE [dbo].[tblChecklistTaskResults]  WITH CHECK ADD  CONSTRAINT [FK_tblChecklistTaskResults_tblChecklistTask] FOREIGN KEY([ChecklistTaskID])")
        sb.AppendLine("    REFERENCES [dbo].[tblChecklistTask]([ChecklistTaskID]);")
        ' WITH CHECK above validated the existing rows; this enables the key for later inserts and
        ' updates.
        sb.AppendLine("ALTER TABLE [dbo].[tblChecklistTaskResults] CHECK CONSTRAINT [FK_tblChecklistTaskResults_tblChecklistTask];")

        Return sb.ToString
    End Function

    Protected Overrides Function Select_Data_Sql() As String
        Dim sb As New Text.StringBuilder

        ' The inner join copies only results whose task exists, so orphaned results are left
        ' behind.
        sb.AppendLine("SELECT tblChecklistTaskResults.*")
        sb.AppendLine("FROM tblChecklistTask INNER JOIN tblChecklistTaskResults ON tblChecklistTask.ChecklistTaskID = tblChecklistTaskResults.ChecklistTaskID;")

        Return sb.ToString
    End Function
End Class
