' Builds the scripts for tblQBTransactionLinkedTxn, whose rows hang off a tblQBTransaction row and
' describe another transaction by id, type, date, reference and amount. It follows the item
' table's pattern: the table is created with a nullable QBTransactionId, and
' Indexes_And_Foreign_Keys then makes that column NOT NULL, indexes it and adds a cascading
' foreign key.
Imports SSSettings
Imports ObraVan

Public Class tblQBTransactionLinkedTxn
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQBTransactionLinkedTxn",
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
        bSql.AppendLine("CREATE TABLE [dbo].[tblQBTransactionLinkedTxn](")
        bSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblQBTransactionLinkedTxn_Id] DEFAULT (newid()),")
        ' This column is nullable only at creation; any row still NULL when the second script runs
        ' makes its ALTER fail.
        bSql.AppendLine("    [QBTransactionId] [uniqueidentifier] NULL,")
        bSql.AppendLine("    [TxnID] [nvarchar](255) NULL,")
        bSql.AppendLine("    [TxnType] [nvarchar](25) NULL,")
        bSql.AppendLine("    [TxnDate] [datetime] NULL,")
        bSql.AppendLine("    [RefNumber] [nvarchar](25) NULL,")
        ' Amount defaults to 0 and keeps two decimals, so 99.999 is stored as 100.00.
        bSql.AppendLine("    [Amount] decimal(18, 2) NOT NULL CONSTRAINT DF_tblQBTransactionLinkedTxn_Amount DEFAULT ((0)),")
        bSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        bSql.AppendLine("    CONSTRAINT [PK_tblQBTransactionLinkedTxn] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("alter table tblQBTransactionLinkedTxn alter column QBTransactionId [uniqueidentifier] NOT NULL;")
        bSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBTransactionLinkedTxn_QBTransactionId] ON [dbo].[tblQBTransactionLinkedTxn] ([QBTransactionId] ASC) ON [PRIMARY];")
        ' The link goes to the parent's QBTransactionId, not to this row's TxnID. WITH CHECK tests
        ' the rows already present, and deleting the parent deletes its linked rows.
        bSql.AppendLine("ALTER TABLE [dbo].[tblQBTransactionLinkedTxn] WITH CHECK ADD  CONSTRAINT [FK_tblQBTransactionLinkedTxn_tblQBTransaction_QBTransactionId] FOREIGN KEY([QBTransactionId])")
        bSql.AppendLine("REFERENCES [dbo].[tblQBTransaction]([QBTransactionId]) ON DELETE CASCADE;")
        bSql.AppendLine("ALTER TABLE [dbo].[tblQBTransactionLinkedTxn] CHECK CONSTRAINT [FK_tblQBTransactionLinkedTxn_tblQBTransaction_QBTransactionId];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
