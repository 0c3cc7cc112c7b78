' Copies commission rows from the source database into a rebuilt tblHistoryCommission that is
' keyed by a generated uniqueidentifier instead of integer counters. Create_Table_Sql builds the
' table with a temporary integer OldHistoryId column, and Get_Field_List routes the source
' HCounter into it. Select_Data_Sql reads one counter range at a time. Finally_Do_This then fills
' HistoryId by matching OldHistoryId against tblHistory, so tblHistory must already hold its new
' HistoryId and OldHistoryId values. Indexes_And_Foreign_Keys removes the temporary column and
' makes HistoryId NOT NULL, which succeeds only after every row has been linked.
Imports System.Text

Imports SSSqlHelper

Public Class tblHistoryCommission
    Inherits TableBase

    '   Tables ---
    '       tblHistory.HCounter --> tblHistoryCommission.HCounter
    '       tblCustomer.CCounter --> tblHistory.CCounter
    '       tblCustomer.CListID --> tblCustomer.CParentRefID


    Public Sub New(ByRef pSource As Database,
                   ByRef pTarget As Database)

        MyBase.New("tblHistoryCommission", pSource, pTarget)

        DependentProcs.Add("uspAppendHistory")
        UseDefaultIfNull = True

        ' Select_Data_Sql filters on this column, so each batch covers an inclusive range of
        ' hc.CCounter values.
        m_CounterField = "CCounter"
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder

        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblHistoryCommission](")
        strSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblHistoryCommission_Id] DEFAULT (newid()),")
        strSql.AppendLine("    [HistoryId] [uniqueidentifier] NULL,")
        strSql.AppendLine("    [CUser] [nvarchar](50) NULL,")
        strSql.AppendLine("    [CType] [nvarchar](50) NULL,")
        ' decimal(9, 7) leaves two digits before the point, so the largest commission rate it
        ' holds is 99.9999999.
        strSql.AppendLine("    [CComm] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblHistoryCommission_CComm] DEFAULT ((0)),")
        strSql.AppendLine("    [CTotal] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblHistoryCommission_CTotal] DEFAULT ((0)),")
        ' Temporary link column that holds the source HCounter until Finally_Do_This resolves it
        ' into HistoryId. Indexes_And_Foreign_Keys drops it afterwards.
        strSql.AppendLine("    [OldHistoryId] [int] NULL,")
        strSql.AppendLine("CONSTRAINT [PK_tblHistoryCommission] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' Indexed so the OldHistoryId join in Finally_Do_This does not scan the whole table.
        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryCommission_OldHistoryId] ON [dbo].[tblHistoryCommission] ([OldHistoryId] ASC) ON [PRIMARY];")

        Return strSql.ToString
    End Function

    Protected Overrides Function Select_Data_Sql() As String
        Dim strSql As New StringBuilder
        strSql.AppendLine("SELECT hc.*")
        ' The first branch takes rows whose customer's CParentRefID matches a parent customer's
        ' CListID. The second branch takes rows whose customer has no parent. A row whose
        ' CParentRefID points at no existing CListID appears in neither branch and is not copied.
        strSql.AppendLine("FROM ((tblHistory AS h INNER JOIN tblHistoryCommission AS hc ON h.HCounter = hc.HCounter)")
        strSql.AppendLine("    INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter)")
        strSql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        ' BETWEEN includes both ends, so a start of 1 and a stop of 500 selects counters 1 through
        ' 500. The bounds are concatenated straight into the SQL text.
        strSql.AppendLine("where hc.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")
        strSql.AppendLine("union all")
        strSql.AppendLine("SELECT hc.*")
        strSql.AppendLine("FROM (tblHistory AS h INNER JOIN tblHistoryCommission AS hc ON h.HCounter = hc.HCounter)")
        strSql.AppendLine("    INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter")
        strSql.AppendLine("WHERE c.CParentRefID is null and hc.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & ";")

        Return strSql.ToString
    End Function

    Protected Overrides Function Get_Field_List() As Hashtable
        Dim htFieldList As New Hashtable

        '   HCounter becomes the OldHistoryId
        '   CCounter set to ""
        '   CListID set to ""

        Dim strSql As String = "select top 1 * from [" & TableName & "] where 1 = 2"
        Using dt = m_Source.Execute_DataTable(strSql)
            For Each col As DataColumn In dt.Columns
                Dim colName As String = col.ColumnName
                ' HCounter is carried into OldHistoryId for the later relink. CCounter and CListID
                ' get an empty target name because the new table has no such columns. Every other
                ' source column maps to a column of the same name.
                Select Case colName
                    Case "HCounter"
                        Dim tf As New TxField(col.ColumnName, "OldHistoryId")
                        htFieldList.Add(col.ColumnName, tf)
                    Case "CCounter"
                        Dim tf As New TxField(col.ColumnName, "")
                        htFieldList.Add(col.ColumnName, tf)
                    Case "CListID"
                        Dim tf As New TxField(col.ColumnName, "")
                        htFieldList.Add(col.ColumnName, tf)
                    Case Else
                        Dim tf As New TxField(col.ColumnName, col.ColumnName)
                        htFieldList.Add(col.ColumnName, tf)
                End Select
            Next
        End Using

        Return htFieldList
    End Function

    Public Overrides Function Finally_Do_This() As String
        '   Link the commissions to the new history ids
        Dim strSql As New StringBuilder
        ' Each commission row takes the HistoryId of the tblHistory row that has the same
        ' OldHistoryId. Rows without a match keep a NULL HistoryId.
        strSql.AppendLine("update tblHistoryCommission set HistoryId = h.HistoryId")
        strSql.AppendLine("from tblHistoryCommission as x inner join tblHistory as h on h.OldHistoryId = x.OldHistoryId;")

        Return strSql.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim strSql As New StringBuilder
        ' The index must be dropped before its column, or SQL Server refuses the DROP COLUMN.
        strSql.AppendLine("DROP INDEX IX_tblHistoryCommission_OldHistoryId ON tblHistoryCommission;")
        strSql.AppendLine("alter table tblHistoryCommission drop column OldHistoryId;")
        ' This fails if the linking update left any row with a NULL HistoryId.
        strSql.AppendLine("alter table tblHistoryCommission alter column HistoryId [uniqueidentifier] NOT NULL;")

        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryCommission_HistoryId] ON [dbo].[tblHistoryCommission] ([HistoryId] ASC) ON [PRIMARY];")

        ' WITH CHECK makes SQL Server validate the existing rows against tblHistory when the key
        ' is added. The following CHECK CONSTRAINT statement leaves the key enabled.
        strSql.AppendLine("ALTER TABLE [dbo].[tblHistoryCommission]  WITH CHECK ADD  CONSTRAINT [FK_tblHistoryCommission_tblHistory] FOREIGN KEY([HistoryId])")
        strSql.AppendLine("    REFERENCES [dbo].[tblHistory]([HistoryId]);")
        strSql.AppendLine("ALTER TABLE [dbo].[tblHistoryCommission] CHECK CONSTRAINT [FK_tblHistoryCommission_tblHistory];")

        Return strSql.ToString
    End Function

End Class
