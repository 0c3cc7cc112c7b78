' Rebuilds the checklist table with GUID keys, keeping each source row's integer key until tasks
' have been relinked. Get_Field_List sends the source ChecklistID into OldId, and the new
' ChecklistID comes from its newid() default. Indexes_And_Foreign_Keys later drops OldId. Because
' tblChecklistTask joins on OldId in its Finally_Do_This, that update has to run before this class
' drops the column.
Imports MiroRia

Public Class tblChecklist
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblChecklist", pSource, pTarget)

        ' tblChecklistTask is registered as depending on this table, matching its foreign key to
        ' ChecklistID.
        Me.DependentTables.Add("tblChecklistTask")
        Me.UseDefaultIfNull = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSection As New System.Text.StringBuilder

        Drop_Object()

        vSection.AppendLine("SET ANSI_NULLS ON;")
        vSection.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSection.AppendLine("CREATE TABLE [dbo].[tblChecklist](")
        vSection.AppendLine("    [ChecklistID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblChecklist_ChecklistID] DEFAULT (newid()),")
        vSection.AppendLine("    [ChecklistName] [nvarchar](50) NULL,")
        vSection.AppendLine("    [ChecklistFilter] [nvarchar](255) NULL,")
        vSection.AppendLine("    [ChecklistStatus] [smallint] NOT NULL CONSTRAINT [DF_tblChecklist_ChecklistStatus] DEFAULT ((0)),")
        vSection.AppendLine("    [ChecklistNotes] [nvarchar](max) NULL,")
        ' OldId is temporary and holds the source key until task rows have been relinked.
        vSection.AppendLine("    [OldId] [int] NULL,")
        vSection.AppendLine("    CONSTRAINT [PK_tblChecklist] PRIMARY KEY CLUSTERED ([ChecklistID] ASC)) ON [PRIMARY];")

        Return vSection.ToString

    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        Dim vFieldList As New Hashtable

        Dim vSelectSql As String = "select top 1 * from [" & TableName & "] where 1 = 2"

        Using v_DataTable As DataTable = m_Source.Execute_DataTable(vSelectSql)

            For Each vColumn As DataColumn In v_DataTable.Columns

                Select Case vColumn.ColumnName
                    Case "ChecklistID"
                        ' The source integer key cannot fill the uniqueidentifier ChecklistID, so
                        ' it goes to OldId instead.
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, "OldId"))
                    Case Else
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, vColumn.ColumnName))
                End Select

            Next

        End Using

        Return vFieldList

    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String

        Dim vSection As New System.Text.StringBuilder

        vSection.AppendLine("alter table tblChecklist drop column OldId;")

        Return vSection.ToString

    End Function

End Class
