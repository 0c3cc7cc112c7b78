' Builds the scripts for tblQBTransactionItem, the line rows of a tblQBTransaction. The table is
' created with QBTransactionId nullable. Indexes_And_Foreign_Keys then makes that column NOT NULL,
' indexes it and ties it to tblQBTransaction with a cascading foreign key. That second script
' therefore needs the parent table to exist and every item row to have a transaction id.
Imports SSSettings
Imports ObraVan

Public Class tblQBTransactionItem
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQBTransactionItem",
                   pSource, pTarget)
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        Drop_Object()
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("SET ANSI_NULLS ON;")
        bSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        bSql.AppendLine("CREATE TABLE [dbo].[tblQBTransactionItem](")
        bSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblQBTransactionItem_Id] DEFAULT (newid()),")
        ' This column is nullable only until the second script runs; a row still NULL then makes
        ' that script's ALTER fail.
        bSql.AppendLine("    [QBTransactionId] [uniqueidentifier] NULL,")
        bSql.AppendLine("    [TxnLineID] [nvarchar](255) NULL,")
        bSql.AppendLine("    [ItemRef] [nvarchar](255) NULL,")
        bSql.AppendLine("    [ItemDesc] [nvarchar](max) NULL,")
        ' Quantity is float while rate and amount are decimal, so quantity can carry binary
        ' rounding (0.1 is not exact) and the other two cannot.
        bSql.AppendLine("    [ItemQuantity] [float] NOT NULL CONSTRAINT [DF_tblQBTransactionItem_ItemQuantity] DEFAULT ((0)),")
        bSql.AppendLine("    [ItemRate] [decimal](18, 5) NOT NULL CONSTRAINT [DF_tblQBTransactionItem_ItemRate] DEFAULT ((0)),")
        bSql.AppendLine("    [ItemAmount] [decimal](18, 2) NOT NULL CONSTRAINT [DF_tblQBTransactionItem_ItemAmount] DEFAULT ((0)),")
        bSql.AppendLine("    [ItemGroupType] [nvarchar](50) NULL,")
        bSql.AppendLine("    [ItemGroup] [uniqueidentifier] NULL,")
        bSql.AppendLine("    [ItemGroupPrint] [smallint] NOT NULL CONSTRAINT [DF_tblQBTransactionItem_ItemGroupPrint] DEFAULT ((0)),")
        bSql.AppendLine("    [ItemSortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblQBTransactionItem_ItemSortOrder] DEFAULT ((0)),")
        bSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        bSql.AppendLine("    CONSTRAINT [PK_tblQBTransactionItem] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("alter table tblQBTransactionItem alter column QBTransactionId [uniqueidentifier] NOT NULL;")
        bSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBTransactionItem_QBTransactionId] ON [dbo].[tblQBTransactionItem] ([QBTransactionId] ASC) ON [PRIMARY];")
        ' WITH CHECK tests the rows already present, so an item whose QBTransactionId matches no
        ' transaction makes this statement fail.
        bSql.AppendLine("ALTER TABLE [dbo].[tblQBTransactionItem]  WITH CHECK ADD  CONSTRAINT [FK_tblQBTransactionItem_tblQBTransaction_QBTransactionId] FOREIGN KEY([QBTransactionId])")
        ' ON DELETE CASCADE deletes a transaction's items when the transaction itself is deleted.
        bSql.AppendLine("REFERENCES [dbo].[tblQBTransaction]([QBTransactionId]) ON DELETE CASCADE;")
        ' This enables the constraint, so later inserts and updates are checked against it.
        bSql.AppendLine("ALTER TABLE [dbo].[tblQBTransactionItem] CHECK CONSTRAINT [FK_tblQBTransactionItem_tblQBTransaction_QBTransactionId];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
