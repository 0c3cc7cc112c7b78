''' <summary>
''' Builds a new link table that joins tblBatchInvoice rows to HistoryId values. Create_Table_Sql
''' calls Drop_Object and builds the bare table, while the Indexes_And_Foreign_Keys override returns
''' a separate script that indexes BatchInvoiceId and ties it to tblBatchInvoice by foreign key.
''' </summary>
Public Class tblBatchInvoiceHistory
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblBatchInvoiceHistory", pSource, pTarget)
        Me.IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Drop_Object()

        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblBatchInvoiceHistory](")
        strSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblBatchInvoiceHistory_Id] DEFAULT (newid()),")
        strSql.AppendLine("    [BatchInvoiceId] [uniqueidentifier] NOT NULL,")
        strSql.AppendLine("    [HistoryId] [uniqueidentifier] NOT NULL,")
        strSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        strSql.AppendLine("    CONSTRAINT [PK_tblBatchInvoiceHistory] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        Return strSql.ToString
    End Function
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim strSql As New System.Text.StringBuilder

        ' Restates NOT NULL on BatchInvoiceId before the index is created, because SQL Server
        ' refuses ALTER COLUMN on a uniqueidentifier column used by an index.
        strSql.AppendLine("alter table tblBatchInvoiceHistory alter column BatchInvoiceId [uniqueidentifier] NOT NULL;")

        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblBatchInvoiceHistory_BatchInvoiceId] ON [dbo].[tblBatchInvoiceHistory] ([BatchInvoiceId] ASC) ON [PRIMARY];")

        ' WITH CHECK validates existing rows, so the statement fails if any BatchInvoiceId has no
        ' matching tblBatchInvoice row; tblBatchInvoice must already exist.
        strSql.AppendLine("ALTER TABLE [dbo].[tblBatchInvoiceHistory]  WITH CHECK ADD  CONSTRAINT [FK_tblBatchInvoiceHistory_tblBatchInvoice] FOREIGN KEY([BatchInvoiceId])")
        strSql.AppendLine("REFERENCES [dbo].[tblBatchInvoice]([BatchInvoiceId]);")

        strSql.AppendLine("ALTER TABLE [dbo].[tblBatchInvoiceHistory] CHECK CONSTRAINT [FK_tblBatchInvoiceHistory_tblBatchInvoice];")

        Return strSql.ToString
    End Function
End Class
