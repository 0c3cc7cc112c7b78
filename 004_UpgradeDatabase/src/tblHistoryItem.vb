' Copies line-item rows from the source database into a rebuilt tblHistoryItem keyed by a
' generated uniqueidentifier. It follows the same sequence as the commission table.
' Create_Table_Sql adds a temporary integer OldHistoryId column, and Get_Field_List fills it from
' the source HCounter. Select_Data_Sql reads batches bounded by JICounter. Finally_Do_This sets
' HistoryId from the tblHistory row with the matching OldHistoryId. Indexes_And_Foreign_Keys drops
' the temporary column, requires HistoryId, and adds an index and a foreign key to tblHistory. The
' NOT NULL step works only once every item has found its history row.
Imports System.Text

Public Class tblHistoryItem
    Inherits TableBase

    '   Tables ---
    '       tblHistory.HCounter --> tblHistoryItem.HCounter
    '       tblCustomer.CCounter --> tblHistory.CCounter
    '       tblCustomer.CListID --> tblCustomer.CParentRefID


    Public Sub New(ByRef pSource As Database,
                   ByRef pTarget As Database)

        MyBase.New("tblHistoryItem", pSource, pTarget)

        ' Registers the view vwGetHistoryItemTotals and the procedure uspAppendHistory with the
        ' base class, alongside the table itself.
        DependentViews.Add("vwGetHistoryItemTotals")
        DependentProcs.Add("uspAppendHistory")
        UseDefaultIfNull = True

        ' Batches are bounded by the item's own JICounter rather than by the history or customer
        ' counter.
        m_CounterField = "JICounter"
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder

        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblHistoryItem](")
        strSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblHistoryItem_Id] DEFAULT (newid()),")
        strSql.AppendLine("    [HistoryId] [uniqueidentifier] NULL,")
        strSql.AppendLine("    [JItemRef] [nvarchar](255) NULL,")
        strSql.AppendLine("    [JItemDesc] [nvarchar](max) NULL,")
        strSql.AppendLine("    [JItemQuantity] [float] NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemQuantity] DEFAULT ((0)),")
        strSql.AppendLine("    [JItemRate] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemRate] DEFAULT ((0)),")
        strSql.AppendLine("    [JItemAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemAmount] DEFAULT ((0)),")
        strSql.AppendLine("    [JItemSalesTaxCode] [nvarchar](3) NULL,")
        strSql.AppendLine("    [JItemClass] [nvarchar](255) NULL,")
        strSql.AppendLine("    [JItemSite] [nvarchar](50) NULL,")
        strSql.AppendLine("    [JItemBin] [nvarchar](50) NULL,")
        ' The loop produces twelve columns, JItemUDF1 through JItemUDF12, each nvarchar(255).
        ' Changing the upper bound changes the column count.
        For c = 1 To 12
            strSql.AppendLine("    [JItemUDF" & c.ToString & "] [nvarchar](255) NULL,")
        Next
        strSql.AppendLine("    [JItemGroupType] [nvarchar](50) NULL,")
        strSql.AppendLine("    [JItemGroup] [uniqueidentifier] NULL,")
        strSql.AppendLine("    [JItemGroupPrint] [smallint] NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemGroupPrint] DEFAULT ((0)),")
        strSql.AppendLine("    [JItemCost] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemCost] DEFAULT ((0)),")
        strSql.AppendLine("    [JItemTotalCost] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemTotalCost] DEFAULT ((0)),")
        strSql.AppendLine("    [JItemSortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemSortOrder] DEFAULT ((0)),")
        strSql.AppendLine("    [UpdateOrder] [float] NULL,")
        strSql.AppendLine("    TxnLineId nvarchar(50) NULL,")
        ' A timestamp (rowversion) column is set by SQL Server on every insert and update and
        ' cannot be written explicitly.
        strSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' Holds the source HCounter until Finally_Do_This converts it into HistoryId.
        strSql.AppendLine("    [OldHistoryId] [int] NULL,")
        ' TEXTIMAGE_ON is allowed here because JItemDesc is nvarchar(max), which places large
        ' values in that filegroup.
        strSql.AppendLine("    CONSTRAINT [PK_tblHistoryItem] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryItem_OldHistoryId] ON [dbo].[tblHistoryItem] ([OldHistoryId] ASC) ON [PRIMARY];")

        Return strSql.ToString
    End Function

    Protected Overrides Function Select_Data_Sql() As String
        Dim strSql As New StringBuilder
        strSql.AppendLine("SELECT hi.*")
        ' The first branch keeps items whose customer's CParentRefID matches a parent's CListID.
        ' The second branch keeps items whose customer has a NULL CParentRefID. Items of a
        ' customer whose parent reference matches no CListID are left out of both branches.
        strSql.AppendLine("FROM ((tblHistory AS h INNER JOIN tblHistoryItem AS hi ON h.HCounter = hi.HCounter)")
        strSql.AppendLine("    INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter)")
        strSql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        strSql.AppendLine("where hi.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")
        strSql.AppendLine("union all")
        strSql.AppendLine("SELECT hi.*")
        strSql.AppendLine("FROM ((tblHistory AS h INNER JOIN tblHistoryItem AS hi ON h.HCounter = hi.HCounter)")
        strSql.AppendLine("    INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter)")
        ' The counter bounds are inclusive and are spliced into the text. A range of 1001 to 2000
        ' therefore reads JICounter values 1001 through 2000.
        strSql.AppendLine("WHERE c.CParentRefID is null and hi.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & ";")

        Return strSql.ToString
    End Function

    Protected Overrides Function Get_Field_List() As Hashtable
        Dim htFieldList As New Hashtable

        '   HCounter becomes the OldHistoryId
        '   JICounter set to ""
        '   CListID set to ""

        Dim strSql As String = "select top 1 * from [" & TableName & "] where 1 = 2"
        Using dt = m_Source.Execute_DataTable(strSql)
            For Each col As DataColumn In dt.Columns
                Dim colName As String = col.ColumnName
                ' HCounter goes into OldHistoryId for the relink. JICounter and CListID get an
                ' empty target name because the new table keys rows on Id. All other columns keep
                ' their names.
                Select Case colName
                    Case "HCounter"
                        Dim tf As New TxField(col.ColumnName, "OldHistoryId")
                        htFieldList.Add(col.ColumnName, tf)
                    Case "JICounter"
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
        '   Link the items to the new history ids
        Dim strSql As New StringBuilder
        ' Sets each item's HistoryId from the tblHistory row that carries the same OldHistoryId.
        ' An item with no match stays NULL.
        strSql.AppendLine("update tblHistoryItem set HistoryId = h.HistoryId")
        strSql.AppendLine("from tblHistoryItem as x inner join tblHistory as h on h.OldHistoryId = x.OldHistoryId;")

        Return strSql.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim strSql As New StringBuilder
        ' The OldHistoryId index has to go before the column can be dropped.
        strSql.AppendLine("DROP INDEX IX_tblHistoryItem_OldHistoryId ON tblHistoryItem;")
        strSql.AppendLine("alter table tblHistoryItem drop column OldHistoryId;")
        ' Any item still NULL after the linking update makes this ALTER fail.
        strSql.AppendLine("alter table tblHistoryItem alter column HistoryId [uniqueidentifier] NOT NULL;")

        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryItem_HistoryId] ON [dbo].[tblHistoryItem] ([HistoryId] ASC) ON [PRIMARY];")

        strSql.AppendLine("ALTER TABLE [dbo].[tblHistoryItem]  WITH CHECK ADD  CONSTRAINT [FK_tblHistoryItem_tblHistory] FOREIGN KEY([HistoryId])")
        strSql.AppendLine("    REFERENCES [dbo].[tblHistory]([HistoryId]);")
        strSql.AppendLine("ALTER TABLE [dbo].[tblHistoryItem] CHECK CONSTRAINT [FK_tblHistoryItem_tblHistory];")

        Return strSql.ToString
    End Function

End Class
