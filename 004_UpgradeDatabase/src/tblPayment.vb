' Builds the SQL Server script for the payment table. The table has a GUID key, links to customer,
' history, batch invoice and contract records, payment details, card-processing fields and flag
' columns that default to zero. The constructor sets the inherited IsNewTable flag.
' Create_Table_Sql calls Drop_Object and returns the table, seven indexes and five foreign keys.
' The Indexes_And_Foreign_Keys override returns a separate script that adds the ContractId foreign
' key to tblContractHistory, so that link is created in its own step, after the table exists.
Imports System.Text

Public Class tblPayment
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblPayment", pSource, pTarget)
        ' The flag is set right after the base constructor, so it is already True when any other
        ' member runs.
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblPayment](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPayment_Id]  DEFAULT (newid()),")
        sb.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
        sb.AppendLine("    [ParentId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [HistoryId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [BatchInvoiceId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [ContractId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [ContractRecordId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [AuthPaymentId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [PmtDate] [datetime] NULL,")
        ' decimal(18, 2) keeps two decimal places, so SQL Server rounds an amount of 12.345 to
        ' 12.35 when it is stored.
        sb.AppendLine("    [PmtAmount] [decimal](18, 2) NOT NULL CONSTRAINT [DF_tblPayment_PmtAmount]  DEFAULT ((0)),")
        sb.AppendLine("    [PmtMethod] [nvarchar](50) NULL,")
        sb.AppendLine("    [PmtNumber] [nvarchar](50) NULL,")
        sb.AppendLine("    [PmtMemo] [nvarchar](50) NULL,")
        sb.AppendLine("    [PmtTxnType] [nvarchar](50) NULL,")
        sb.AppendLine("    [PmtTxnID] [nvarchar](255) NULL,")
        ' The smallint flag columns are NOT NULL with a default of 0, so an insert that leaves
        ' them out stores 0 rather than NULL.
        sb.AppendLine("    [Deposit] [smallint] NOT NULL CONSTRAINT [DF_tblPayment_Deposit] DEFAULT ((0)),")
        sb.AppendLine("    [CardConnect] [smallint] NOT NULL CONSTRAINT [DF_tblPayment_CardConnect] DEFAULT ((0)),")
        sb.AppendLine("    [SaveProfile] [smallint] NOT NULL CONSTRAINT [DF_tblPayment_SaveProfile] DEFAULT ((0)),")
        sb.AppendLine("    [ProfileId] [nvarchar](50) NULL,")
        sb.AppendLine("    [CCReqType] [nvarchar](50) NULL,")
        sb.AppendLine("    [CCAccount] [nvarchar](50) NULL,")
        sb.AppendLine("    [CCRetref] [nvarchar](50) NULL,")
        sb.AppendLine("    [CCRespstat] [nvarchar](1) NULL,")
        sb.AppendLine("    [CCResptext] [nvarchar](50) NULL,")
        sb.AppendLine("    [CCJsonResp] [nvarchar](max) NULL,")
        sb.AppendLine("    [Recurring] [smallint] NOT NULL CONSTRAINT [DF_tblPayment_Recurring] DEFAULT ((0)),")
        sb.AppendLine("    [SaveProfileOnFile] [smallint] NOT NULL CONSTRAINT [DF_tblPayment_SaveProfileOnFile] DEFAULT ((0)),")
        sb.AppendLine("    [SaveProfileOnFileProcessedDate] [datetime] NULL,")
        sb.AppendLine("    [SaveProfileOnFileRespstat] [nvarchar](1) NULL,")
        sb.AppendLine("    [SaveProfileOnFileResptext] [nvarchar](50) NULL,")
        sb.AppendLine("    [SaveProfileOnFileJsonResp] [nvarchar](max) NULL,")
        sb.AppendLine("    [DepositItemAdded] [smallint] NOT NULL CONSTRAINT [DF_tblPayment_DepositItemAdded] DEFAULT ((0)),")
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' TEXTIMAGE_ON places the nvarchar(max) response columns on the same PRIMARY filegroup as
        ' the rows.
        sb.AppendLine("    CONSTRAINT [PK_tblPayment] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        ' Each GUID link column gets its own index, so a lookup or join on any single one of them
        ' can use an index.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPayment_CustomerId] ON [dbo].[tblPayment] ([CustomerId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPayment_ParentId] ON [dbo].[tblPayment] ([ParentId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPayment_HistoryId] ON [dbo].[tblPayment] ([HistoryId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPayment_BatchInvoiceId] ON [dbo].[tblPayment] ([BatchInvoiceId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPayment_ContractId] ON [dbo].[tblPayment] ([ContractId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPayment_ContractRecordId] ON [dbo].[tblPayment] ([ContractRecordId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPayment_AuthPaymentId] ON [dbo].[tblPayment] ([AuthPaymentId] ASC) ON [PRIMARY];")

        ' CustomerId is NOT NULL, so every payment has to reference an existing tblCustomer row.
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] WITH CHECK ADD CONSTRAINT [FK_tblPayment_CustomerId] FOREIGN KEY([CustomerId])")
        sb.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] CHECK CONSTRAINT [FK_tblPayment_CustomerId];")

        ' ParentId also references tblCustomer.CustomerId, so when it is set it has to be a
        ' customer key.
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] WITH CHECK ADD CONSTRAINT [FK_tblPayment_ParentId] FOREIGN KEY([ParentId])")
        sb.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] CHECK CONSTRAINT [FK_tblPayment_ParentId];")

        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] WITH CHECK ADD CONSTRAINT [FK_tblPayment_HistoryId] FOREIGN KEY([HistoryId])")
        sb.AppendLine("REFERENCES [dbo].[tblHistory]([HistoryId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] CHECK CONSTRAINT [FK_tblPayment_HistoryId];")

        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] WITH CHECK ADD CONSTRAINT [FK_tblPayment_BatchInvoiceId] FOREIGN KEY([BatchInvoiceId])")
        sb.AppendLine("REFERENCES [dbo].[tblBatchInvoice]([BatchInvoiceId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] CHECK CONSTRAINT [FK_tblPayment_BatchInvoiceId];")

        ' ContractRecordId is checked against tblContract.Id, while ContractId is checked against
        ' tblContractHistory in the separate key script.
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] WITH CHECK ADD CONSTRAINT [FK_tblPayment_ContractRecordId] FOREIGN KEY([ContractRecordId])")
        sb.AppendLine("REFERENCES [dbo].[tblContract]([Id]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] CHECK CONSTRAINT [FK_tblPayment_ContractRecordId];")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' The script holds only the ContractId foreign key and no other statement.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sb As New System.Text.StringBuilder

        ' If any existing ContractId has no matching tblContractHistory.Id, WITH CHECK makes this
        ' ADD CONSTRAINT fail.
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] WITH CHECK ADD CONSTRAINT [FK_tblPayment_ContractId] FOREIGN KEY([ContractId])")
        sb.AppendLine("REFERENCES [dbo].[tblContractHistory]([Id]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPayment] CHECK CONSTRAINT [FK_tblPayment_ContractId];")

        Return sb.ToString

    End Function


End Class
