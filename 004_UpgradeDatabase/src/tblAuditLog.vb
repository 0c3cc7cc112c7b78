' Rebuilds the audit log table on the target and describes how its rows are copied from the
' source. Create_Table_Sql returns the new table's script, and Get_Field_List maps source columns
' to target columns. Select_Data_Sql reads one range of Counter values at a time. It also merges
' the separate ADate and ATime columns into a single AuditTimestamp, which the field list maps
' across.
Imports MiroRia

Public Class tblAuditLog
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblAuditLog", pSource, pTarget)

        Me.UseDefaultIfNull = True
        ' Select_Data_Sql filters on this column, so each read is bounded by a Counter range.
        m_CounterField = "Counter"

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSection As New System.Text.StringBuilder

        ' Drop_Object runs at once, while the CREATE statements below are only returned as text
        ' for the caller to run.
        Drop_Object()

        vSection.AppendLine("SET ANSI_NULLS ON;")
        vSection.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSection.AppendLine("CREATE TABLE [dbo].[tblAuditLog](")
        ' Id and AuditTimestamp have defaults, so an insert that omits them still gets a new GUID
        ' and the current time.
        vSection.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblAuditLog_Id]  DEFAULT (newid()),")
        vSection.AppendLine("    [AuditTimestamp] [datetime] NOT NULL CONSTRAINT [DF_tblAuditLog_AuditTimestamp]  DEFAULT (getdate()),")
        vSection.AppendLine("    [ALogin] [nvarchar](255) NOT NULL,")
        vSection.AppendLine("    [ARecordType] [nvarchar](50) NOT NULL,")
        vSection.AppendLine("    [ARecordID] [nvarchar](50) NOT NULL,")
        vSection.AppendLine("    [ARecordField] [nvarchar](50) NOT NULL,")
        vSection.AppendLine("    [AOldValue] [nvarchar](max) NULL,")
        vSection.AppendLine("    [ANewValue] [nvarchar](max) NULL,")
        vSection.AppendLine("    CONSTRAINT [PK_tblAuditLog] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        vSection.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblAuditLog_TableFieldId] ON [dbo].[tblAuditLog] ([ARecordType] ASC, [ARecordField] ASC, [ARecordID] ASC) ON [PRIMARY];")

        Return vSection.ToString

    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        Dim vFieldList As New Hashtable

        ' The 1 = 2 condition returns no rows, only the column schema. The extra AuditTimestamp
        ' column puts the combined timestamp that Select_Data_Sql produces into the field list.
        Dim vSelectSql As String = "select top 1 *, 0 as AuditTimestamp from [" & TableName & "] where 1 = 2"

        Using v_DataTable As DataTable = m_Source.Execute_DataTable(vSelectSql)

            For Each vColumn As DataColumn In v_DataTable.Columns

                Select Case vColumn.ColumnName
                    ' The target has no ADate, ATime or Counter columns, so these get an empty
                    ' target name. The date and time travel instead as the AuditTimestamp sum.
                    Case "ADate", "ATime", "Counter"
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, String.Empty))

                    Case Else
                        vFieldList.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, vColumn.ColumnName))
                End Select

            Next

        End Using

        Return vFieldList

    End Function

    Protected Overrides Function Select_Data_Sql() As String

        Dim vSelectStmt As New System.Text.StringBuilder

        vSelectStmt.AppendLine("SELECT *, ([ADate]+[ATime]) as AuditTimestamp")
        vSelectStmt.AppendLine("FROM tblAuditLog")
        ' BETWEEN is inclusive at both ends, so a range with start 1 and stop 500 reads counters 1
        ' through 500.
        vSelectStmt.AppendLine("WHERE [" & m_CounterField & "] between " & CStr(m_CounterStart) & " and " & CStr(m_CounterStop) & "")

        Return vSelectStmt.ToString

    End Function

End Class
