' Builds the SQL Server script that creates the contract history table with its column defaults,
' its clustered primary key and four secondary indexes. The constructor passes the table name and
' both databases to TableBase and then sets IsNewTable. Create_Table_Sql calls Drop_Object and
' returns every statement in one string, separated by semicolons, for the caller to run. No
' foreign keys are declared, so ContractId and CustomerId are not checked against any other table.
Imports MiroRia
Imports System.Text

Public Class tblContractHistory

    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblContractHistory", pSource, pTarget)

        ' Set after the base constructor has run, so this value replaces whatever default
        ' TableBase gives the flag.
        Me.IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim lsb As New StringBuilder()
        ' Drop_Object is called before any text is built. Whatever it does happens when the script
        ' is generated, even if the returned SQL is never run.
        Me.Drop_Object()

        ' Both session options are fixed ahead of the CREATE, so the table does not depend on the
        ' defaults of the connection that runs the script.
        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE [dbo].[tblContractHistory](")
        lsb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContractHistory_Id]  DEFAULT (newid()),")
        lsb.AppendLine("    [ContractId] [uniqueidentifier] NOT NULL,")
        lsb.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
        ' ContractName cannot be NULL, but an insert that leaves it out stores an empty string
        ' instead of failing.
        lsb.AppendLine("    [ContractName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblContractHistory_ContractName]  DEFAULT (''),")
        lsb.AppendLine("    [ContractType] [nvarchar](255) NULL,")
        lsb.AppendLine("    [InceptionDate] [datetime] NULL,")
        lsb.AppendLine("    [ContractExpiry] [datetime] NULL,")
        lsb.AppendLine("    [WarrantyExpiry] [datetime] NULL,")
        lsb.AppendLine("    [LastRenewed] [datetime] NULL,")
        lsb.AppendLine("    [Status] [tinyint] NOT NULL CONSTRAINT [DF_tblContractHistory_Status]  DEFAULT ((0)),")
        ' The defaults of 1 and 12 let inserts omit the billing interval and the contract length.
        ' Because the columns are smallint, each value is capped at 32767.
        lsb.AppendLine("    [MonthsBetweenBills] [smallint] NOT NULL CONSTRAINT [DF_tblContractHistory_MonthsBetweenBills]  DEFAULT ((1)),")
        lsb.AppendLine("    [ContractLengthMonths] [smallint] NOT NULL CONSTRAINT [DF_tblContractHistory_ContractLengthMonths]  DEFAULT ((12)),")
        ' The money columns use decimal(18,4), which allows 14 digits before the point and 4
        ' after. For example, 1234.5 is stored as 1234.5000, and a fifth fraction digit is rounded
        ' off.
        lsb.AppendLine("    [ContractAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractHistory_ContractAmount]  DEFAULT ((0)),")
        lsb.AppendLine("    [MinAmountForInvoice] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractHistory_MinAmountForInvoice]  DEFAULT ((0)),")
        lsb.AppendLine("    [LastInvoice] [datetime] NULL,")
        lsb.AppendLine("    [RenewalAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractHistory_RenewalAmount]  DEFAULT ((0)),")
        ' EarlyDiscount keeps 7 of its 9 digits after the point, leaving 2 before it. Values from
        ' -99.9999999 to 99.9999999 fit, and 100 raises an overflow error.
        lsb.AppendLine("    [EarlyDiscount] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblContractHistory_EarlyDiscount]  DEFAULT ((0)),")
        lsb.AppendLine("    [Notes] [nvarchar](max) NULL,")
        lsb.AppendLine("    [Salesperson] [nvarchar](5) NULL,")
        lsb.AppendLine("    [QBLineItem] [nvarchar](255) NULL,")
        lsb.AppendLine("    [ContractPO] [nvarchar](50) NULL,")
        lsb.AppendLine("    [CBAddr1] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CBAddr2] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CBAddr3] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CBAddr4] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CBCity] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CBState] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CBPostalCode] [nvarchar](30) NULL,")
        lsb.AppendLine("    [CSAddr1] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CSAddr2] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CSAddr3] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CSAddr4] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CSCity] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CSState] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CSPostalCode] [nvarchar](30) NULL,")
        lsb.AppendLine("    [CClass] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CTermsRef] [nvarchar](255) NULL,")
        ' The 'None' default is 4 characters, within the 6-character limit. A value longer than 6
        ' characters fails on insert.
        lsb.AppendLine("    [CPreferredSendMethod] [nvarchar](6) NOT NULL CONSTRAINT [DF_tblContractHistory_CPreferredSendMethod] DEFAULT (('None')),")
        lsb.AppendLine("    [CSalesTaxCodeRef] [nvarchar](3) NULL,")
        lsb.AppendLine("    [CItemSalesTaxRef] [nvarchar](255) NULL,")
        lsb.AppendLine("    [TxnId] [nvarchar](50) NULL,")
        lsb.AppendLine("    [TxnType] [nvarchar](50) NULL,")
        lsb.AppendLine("    [TxnNumber] [nvarchar](50) NULL,")
        lsb.AppendLine("    [TxnDate] [datetime] NULL,")
        lsb.AppendLine("    [TxnDueDate] [datetime] NULL,")
        lsb.AppendLine("    [TxnSubtotal] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractHistory_TxnSubtotal]  DEFAULT ((0)),")
        lsb.AppendLine("    [TxnSalesTaxTotal] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractHistory_TxnSalesTaxTotal]  DEFAULT ((0)),")
        lsb.AppendLine("    TxnIsPending smallint NOT NULL CONSTRAINT DF_tblContractHistory_TxnIsPending DEFAULT ((0)),")
        lsb.AppendLine("    TxnBalanceRemaining decimal(18, 4) NOT NULL CONSTRAINT DF_tblContractHistory_TxnBalanceRemaining DEFAULT ((0)),")
        lsb.AppendLine("    TxnAppliedAmount decimal(18, 4) NOT NULL CONSTRAINT DF_tblContractHistory_TxnAppliedAmount DEFAULT ((0)),")
        lsb.AppendLine("    TxnNotFound smallint NOT NULL CONSTRAINT DF_tblContractHistory_TxnNotFound DEFAULT ((0)),")
        lsb.AppendLine("    CARAccount nvarchar(255) NULL,")
        lsb.AppendLine("    [CreateDate] [datetime] NOT NULL CONSTRAINT [DF_tblContractHistory_CreateDate]  DEFAULT (getdate()),")
        lsb.AppendLine("    [CreatedBy] [nvarchar](50) NULL,")
        ' A timestamp (rowversion) column is set by the server on every insert and update and
        ' cannot be written directly. SQL Server allows only one such column per table.
        lsb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' TEXTIMAGE_ON is accepted here only because Notes is nvarchar(max). SQL Server rejects it
        ' on a table that has no large-value column.
        lsb.AppendLine("    CONSTRAINT [PK_tblContractHistory] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        ' The four indexes sit in the same string as the CREATE TABLE, so they need the table
        ' statement above to succeed first. They support lookups by expiry, contract, customer and
        ' renewal date.
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistory_ContractExpiry] ON [dbo].[tblContractHistory] ([ContractExpiry] ASC) ON [PRIMARY];")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistory_ContractId] ON [dbo].[tblContractHistory] ([ContractId] ASC) ON [PRIMARY];")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistory_CustomerId] ON [dbo].[tblContractHistory] ([CustomerId] ASC) ON [PRIMARY];")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistory_LastRenewed] ON [dbo].[tblContractHistory] ([LastRenewed] ASC) ON [PRIMARY];")

        Return lsb.ToString()

    End Function

End Class
