''' <summary>
''' Builds the script for a new table with one row per batch invoice, keyed by a GUID. Each row
''' holds a customer reference and full name, two sets of address columns, totals and tax amounts,
''' and transaction fields. Unlike tblBatchInvoiceHistory, it defines its indexes in the create
''' script and has no Indexes_And_Foreign_Keys override. tblBatchInvoiceHistory's foreign key
''' references this table's primary key, so this table must exist first.
''' </summary>
Public Class tblBatchInvoice
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblBatchInvoice", pSource, pTarget)
        Me.IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        ' Drop_Object runs before the script is built; the returned text itself contains no DROP.
        Drop_Object()

        ' SQL Server records both settings with the table when it is created.
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblBatchInvoice](")
        ' newid() fills the key when an insert omits it, so random GUIDs land at random points in
        ' the clustered index.
        strSql.AppendLine("    [BatchInvoiceId] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblBatchInvoice_BatchInvoiceId]  DEFAULT (newid()),")
        strSql.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
        strSql.AppendLine("    [CFullName] [nvarchar](4000) NULL,")
        strSql.AppendLine("    [CPreferredSendMethod] [nvarchar](50) NULL,")
        strSql.AppendLine("    [FirstJob] [datetime] NULL,")
        strSql.AppendLine("    [LastJob] [datetime] NULL,")
        ' Like the totals and amounts that follow, this NOT NULL column has no default, so every
        ' insert must supply it.
        strSql.AppendLine("    [CJobBillType] [int] NOT NULL,")
        strSql.AppendLine("    [TotalWithTax] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [Total] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [CountOf] [int] NOT NULL,")
        strSql.AppendLine("    [TaxableAmount] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [NonTaxableAmount] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [SalesTaxPercent] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [SalesTaxAmount] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [TaxableDiscountPortion] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [NonTaxableDiscountPortion] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [TaxableGross] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [NonTaxableGross] [decimal](38, 4) NOT NULL,")
        strSql.AppendLine("    [CJobTypeRef] [nvarchar](255) NULL,")
        strSql.AppendLine("    [Recurrence] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CBAddr1] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CBAddr2] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CBAddr3] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CBAddr4] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CBCity] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CBState] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CBPostalCode] [nvarchar](30) NULL,")
        strSql.AppendLine("    [CSAddr1] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CSAddr2] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CSAddr3] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CSAddr4] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CSCity] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CSState] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CSPostalCode] [nvarchar](30) NULL,")
        strSql.AppendLine("    [CClass] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CTermsRef] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CJobCustPO] [nvarchar](50) NULL,")
        strSql.AppendLine("    [CSalesRepRef] [nvarchar](5) NULL,")
        strSql.AppendLine("    [CSalesTaxCodeRef] [nvarchar](3) NULL,")
        strSql.AppendLine("    [CItemSalesTaxRef] [nvarchar](255) NULL,")
        strSql.AppendLine("    [TxnId] [nvarchar](50) NULL,")
        strSql.AppendLine("    [TxnType] [nvarchar](50) NULL,")
        strSql.AppendLine("    [TxnNumber] [nvarchar](50) NULL,")
        strSql.AppendLine("    [TxnDate] [datetime] NULL,")
        strSql.AppendLine("    [TxnDueDate] [datetime] NULL,")
        ' The Txn status and amount columns all default to 0, so an insert can leave them out; the
        ' two amounts are decimal(18, 4), narrower than the decimal(38, 4) totals above.
        strSql.AppendLine("    [TxnModified] [smallint] NOT NULL CONSTRAINT [DF_tblBatchInvoice_TxnModified] DEFAULT ((0)),")
        strSql.AppendLine("    TxnIsPending smallint NOT NULL CONSTRAINT DF_tblBatchInvoice_TxnIsPending DEFAULT ((0)),")
        strSql.AppendLine("    TxnBalanceRemaining decimal(18, 4) NOT NULL CONSTRAINT DF_tblBatchInvoice_TxnBalanceRemaining DEFAULT ((0)),")
        strSql.AppendLine("    TxnAppliedAmount decimal(18, 4) NOT NULL CONSTRAINT DF_tblBatchInvoice_TxnAppliedAmount DEFAULT ((0)),")
        strSql.AppendLine("    TxnNotFound smallint NOT NULL CONSTRAINT DF_tblBatchInvoice_TxnNotFound DEFAULT ((0)),")
        strSql.AppendLine("    CARAccount nvarchar(255) NULL,")
        ' getdate() stores the server's local time, not UTC.
        strSql.AppendLine("    [CreateDate] [datetime] NOT NULL CONSTRAINT [DF_tblBatchInvoice_CreateDate]  DEFAULT (getdate()),")
        strSql.AppendLine("    [CreatedBy] [nvarchar](50) NULL,")
        ' timestamp is the server-generated row version, changed on each insert and update and
        ' never written by callers.
        strSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        strSql.AppendLine("    CONSTRAINT [PK_tblBatchInvoice] PRIMARY KEY CLUSTERED ([BatchInvoiceId] ASC)) ON [PRIMARY];")
        ' Separate indexes on FirstJob and LastJob let queries filter or sort on either date
        ' without scanning the whole table.
        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblBatchInvoice_FirstJob] ON [dbo].[tblBatchInvoice] ([FirstJob] ASC) ON [PRIMARY];")
        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblBatchInvoice_LastJob] ON [dbo].[tblBatchInvoice] ([LastJob] ASC) ON [PRIMARY];")

        Return strSql.ToString
    End Function

End Class
