' Rebuilds checklist tasks with GUID keys and reattaches each task to its rebuilt checklist.
' Get_Field_List stores the source task and checklist keys in OldId and OldChecklistId.
' Finally_Do_This copies the new ChecklistID across by matching OldChecklistId to
' tblChecklist.OldId. Indexes_And_Foreign_Keys then drops both temporary columns, requires
' ChecklistID and adds the foreign key, so it must follow the update, which also needs
' tblChecklist's OldId to still exist.
Imports MiroRia

Public Class tblChecklistTask
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblChecklistTask", pSource, pTarget)

        ' tblChecklistTaskResults is registered as depending on this table.
        Me.DependentTables.Add("tblChecklistTaskResults")
        Me.UseDefaultIfNull = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSection As New System.Text.StringBuilder

        Drop_Object()

        vSection.AppendLine("SET ANSI_NULLS ON;")
        vSection.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSection.AppendLine("CREATE TABLE [dbo].[tblChecklistTask](")
        vSection.AppendLine("    [ChecklistTaskID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblChecklistTask_ChecklistTaskID] DEFAULT (newid()),")
        ' ChecklistID starts nullable because copied rows have no GUID for it until
        ' Finally_Do_This fills it.
        vSection.AppendLine("    [ChecklistID] [uniqueidentifier] NULL,")
        vSection.AppendLine("    [ChecklistTaskSequence] [smallint] NOT NULL CONSTRAINT [DF_tblChecklistTask_ChecklistTaskSequence] DEFAULT ((0)),")
        vSection.AppendLine("    [ChecklistTaskDisplayType] [nvarchar](50) NULL,")
        vSection.AppendLine("    [ChecklistTaskShortDescription] [nvarchar](50) NULL,")
        vSection.AppendLine("    [ChecklistTaskLongDescription] [nvarchar](255) NULL,")
        vSection.AppendLine("    [ChecklistTaskStatus] [smallint] NOT NULL CONSTRAINT [DF_tblChecklistTask_ChecklistTaskStatus] DEFAULT ((0)),")
        vSection.AppendLine("    [OldId] [int] NULL,")
        vSection.AppendLine("    [OldChecklistId] [int] NULL,")
        vSection.AppendLine("    CONSTRAINT [PK_tblChecklistTask] PRIMARY KEY CLUSTERED ([ChecklistTaskID] ASC)) ON [PRIMARY];")

        Return vSection.ToString

    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        Dim vFieldList As New Hashtable

        Dim vSelectSql As String = "select top 1 * from [" & TableName & "] where 1 = 2"

        Using v_DataTable As DataTable = m_Source.Execute_DataTable(vSelectSql)

            For Each vColumn As DataColumn In v_DataTable.Columns

                Select Case vColumn.ColumnName
                    Case "ChecklistTaskID"  'Because this field is the primary key, column 0 we need to use this field value and not the new value
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, "OldId"))
                    Case "ChecklistID"
                        ' The source checklist number cannot go into the GUID column, so it is
                        ' parked in OldChecklistId for the relinking update.
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, "OldChecklistId"))
                    Case Else
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, vColumn.ColumnName))
                End Select

            Next

        End Using

        Return vFieldList

    End Function

    Public Overrides Function Finally_Do_This() As String

        Dim vSection As New System.Text.StringBuilder

        vSection.AppendLine("update tblChecklistTask set ChecklistID = p.ChecklistID")
        ' A task whose OldChecklistId matches no checklist OldId, such as one with a null old
        ' number, keeps a null ChecklistID, and the later NOT NULL change then fails.
        vSection.AppendLine("from tblChecklistTask as c inner join tblChecklist as p on c.OldChecklistId = p.OldId")

        Return vSection.ToString

    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String

        Dim vSection As New System.Text.StringBuilder

        vSection.AppendLine("alter table tblChecklistTask drop column OldId;")
        vSection.AppendLine("alter table tblChecklistTask drop column OldChecklistId;")

        ' This is made NOT NULL only after the update, so from here every task must belong to a
        ' checklist.
        vSection.AppendLine("alter table tblChecklistTask alter column ChecklistID [uniqueidentifier] NOT NULL;")
        vSection.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblChecklistTask_ChecklistID] ON [dbo].[tblChecklistTask] ([ChecklistID] Asc) ON [PRIMARY];")
        ' The foreign key requires each ChecklistID to exist in tblChecklist, and WITH CHECK
        ' validates the rows already copied.
        vSection.AppendLine("ALTER TABLE [dbo].[tblChecklistTask]  WITH CHECK ADD  CONSTRAINT [FK_tblChecklistTask_tblChecklist] FOREIGN KEY([ChecklistID])")
        vSection.AppendLine("    REFERENCES [dbo].[tblChecklist]([ChecklistID]);")
        vSection.AppendLine("ALTER TABLE [dbo].[tblChecklistTask] CHECK CONSTRAINT [FK_tblChecklistTask_tblChecklist];")

        Return vSection.ToString

    End Function

End Class
