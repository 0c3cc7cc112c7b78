' Builds the scripts for tblQBTransaction, the parent table that tblQBTransactionItem and
' tblQBTransactionLinkedTxn reference by QBTransactionId. Create_Table_Sql returns the table with
' a GUID key and zero defaults on its money columns. Indexes_And_Foreign_Keys returns five
' single-column indexes as a separate text. Both child tables point their foreign keys at this
' key, so this table must exist before their second scripts run.
Imports SSSettings
Imports ObraVan

Public Class tblQBTransaction
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQBTransaction",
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
        bSql.AppendLine("CREATE TABLE [dbo].[tblQBTransaction](")
        ' The key defaults to newid(), so an insert that leaves it out gets a new GUID; the child
        ' tables store this value in their own QBTransactionId column.
        bSql.AppendLine("    [QBTransactionId] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblQBTransaction_QBTransactionId] DEFAULT (newid()),")
        bSql.AppendLine("    [TxnID] [nvarchar](255) NULL,")
        bSql.AppendLine("    [TimeCreated] [datetime] NULL,")
        bSql.AppendLine("    [TimeModified] [datetime] NULL,")
        bSql.AppendLine("    [EditSequence] [nvarchar](50) NULL,")
        bSql.AppendLine("    [TxnType] [nvarchar](25) NULL,")
        bSql.AppendLine("    [CListID] [nvarchar](50) NULL,")
        bSql.AppendLine("    [CFullName] [nvarchar](4000) NULL,")
        bSql.AppendLine("    [ARAccount] [nvarchar](255) NULL,")
        bSql.AppendLine("    [TxnDate] [datetime] NULL,")
        bSql.AppendLine("    [DueDate] [datetime] NULL,")
        bSql.AppendLine("    [RefNumber] [nvarchar](25) NULL,")
        ' decimal(18, 2) keeps two decimal places and up to 16 digits before the point, so 12.345
        ' is stored as 12.35 after rounding.
        bSql.AppendLine("    [TotalAmount] decimal(18, 2) NOT NULL CONSTRAINT DF_tblQBTransaction_TotalAmount DEFAULT ((0)),")
        bSql.AppendLine("    [ItemSalesTaxRef] [nvarchar](255) NULL,")
        ' The percentage keeps five decimal places, so a rate of 8.125 is held exactly as 8.12500.
        bSql.AppendLine("    [SalesTaxPercentage] decimal(18, 5) NOT NULL CONSTRAINT DF_tblQBTransaction_SalesTaxPercentage DEFAULT ((0)),")
        bSql.AppendLine("    [SalesTaxTotal] decimal(18, 2) NOT NULL CONSTRAINT DF_tblQBTransaction_SalesTaxTotal DEFAULT ((0)),")
        bSql.AppendLine("    [RemainingAmount] decimal(18, 2) NOT NULL CONSTRAINT DF_tblQBTransaction_RemainingAmount DEFAULT ((0)),")
        bSql.AppendLine("    [Memo] [nvarchar](max) NULL,")
        ' RowVer is a rowversion that the server changes on each update, so comparing it with a
        ' value read earlier shows whether the row changed since then.
        bSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        bSql.AppendLine("    CONSTRAINT [PK_tblQBTransaction] PRIMARY KEY CLUSTERED ([QBTransactionId] ASC)) ON [PRIMARY];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

    ''' <summary>
    ''' Only indexes are returned here; the foreign keys to this table come from the child tables'
    ''' own overrides.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBTransaction_TimeModified] ON [dbo].[tblQBTransaction] ([TimeModified] ASC) ON [PRIMARY];")
        ' An index key has a byte limit well below the 8000 bytes an nvarchar(4000) can hold, so
        ' once this index exists a very long CFullName can make an insert fail.
        bSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBTransaction_CFullName] ON [dbo].[tblQBTransaction] ([CFullName] ASC) ON [PRIMARY];")
        bSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBTransaction_ARAccount] ON [dbo].[tblQBTransaction] ([ARAccount] ASC) ON [PRIMARY];")
        bSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBTransaction_TxnDate] ON [dbo].[tblQBTransaction] ([TxnDate] ASC) ON [PRIMARY];")
        bSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBTransaction_DueDate] ON [dbo].[tblQBTransaction] ([DueDate] ASC) ON [PRIMARY];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
