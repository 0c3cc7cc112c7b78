''' <summary>
''' Defines a contract table that the constructor flags through IsNewTable, with a uniqueidentifier
''' key, per-customer billing and renewal settings, and indexes on customer, expiry and renewal
''' date. The constructor also lists vwJobAvailableContracts in DependentViews, and Create_Table_Sql
''' supplies the table and index DDL.
''' </summary>
Public Class tblContract
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblContract", pSource, pTarget)

        Me.DependentViews.Add("vwJobAvailableContracts")

        '--- Adjust the various flags so that this table is created and treated correctly.
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        ' Drop_Object is called while the script is being built, not from the returned SQL, so it
        ' takes effect before that script runs.
        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblContract](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContract_Id]  DEFAULT (newid()),")
        ' CustomerId has no default, so every insert must supply a customer.
        sb.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
        ' ContractName is NOT NULL but defaults to an empty string, so an insert that leaves it
        ' out still succeeds.
        sb.AppendLine("    [ContractName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblContract_ContractName]  DEFAULT (''),")
        sb.AppendLine("    [ContractType] [nvarchar](255) NULL,")
        sb.AppendLine("    [InceptionDate] [datetime] NULL,")
        sb.AppendLine("    [ContractExpiry] [datetime] NULL,")
        sb.AppendLine("    [WarrantyExpiry] [datetime] NULL,")
        sb.AppendLine("    [LastRenewed] [datetime] NULL,")
        sb.AppendLine("    [Status] [tinyint] NOT NULL CONSTRAINT [DF_Table_1_Status]  DEFAULT ((0)),")
        ' MonthsBetweenBills starts at 1 and ContractLengthMonths starts at 12 when an insert does
        ' not supply them.
        sb.AppendLine("    [MonthsBetweenBills] [smallint] NOT NULL CONSTRAINT [DF_tblContract_MonthsBetweenBills]  DEFAULT ((1)),")
        sb.AppendLine("    [ContractLengthMonths] [smallint] NOT NULL CONSTRAINT [DF_tblContract_ContractLengthMonths]  DEFAULT ((12)),")
        ' Money columns use decimal(18, 4), which allows up to 14 digits before the point and 4
        ' after, so 1234.5 is stored as 1234.5000.
        sb.AppendLine("    [ContractAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContract_ContractAmount]  DEFAULT ((0)),")
        sb.AppendLine("    [BillAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContract_BillAmount]  DEFAULT ((0)),")
        sb.AppendLine("    [MinAmountForInvoice] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContract_MinAmountForInvoice]  DEFAULT ((0)),")
        sb.AppendLine("    [LastInvoice] [datetime] NULL,")
        sb.AppendLine("    [RenewalAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContract_RenewalAmount]  DEFAULT ((0)),")
        ' decimal(9, 7) leaves 2 digits before the point and 7 after, so values must stay below
        ' 100; 0.05 is stored as 0.0500000.
        sb.AppendLine("    [EarlyDiscount] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblContract_EarlyDiscount]  DEFAULT ((0)),")
        sb.AppendLine("    [Notes] [nvarchar](max) NULL,")
        sb.AppendLine("    [Salesperson] [nvarchar](5) NULL,")
        sb.AppendLine("    [QBLineItem] [nvarchar](50) NULL,")
        sb.AppendLine("    [ContractPO] [nvarchar](50) NULL,")
        sb.AppendLine("    [AutoBill] [smallint] NOT NULL CONSTRAINT [DF_tblContract_AutoBill] DEFAULT ((0)),")
        sb.AppendLine("    [ProfileId] [nvarchar](50) NULL,")
        sb.AppendLine("    [NextBillDate] [datetime] NULL,")
        sb.AppendLine("    [SchedRecurOpt1] [smallint] NOT NULL CONSTRAINT [DF_tblContract_SchedRecurOpt1] DEFAULT ((1)),")
        sb.AppendLine("    [SchedRecurOpt2] [nvarchar](255) NULL,")
        sb.AppendLine("    [SchedRecurDesc] [nvarchar](255) NULL,")
        ' CreateDate is filled from getdate() when an insert leaves it out, while LastUpdated has
        ' no default and stays null until it is set.
        sb.AppendLine("    [CreateDate] [datetime] NOT NULL CONSTRAINT [DF_tblContract_CreateDate]  DEFAULT (getdate()),")
        sb.AppendLine("    [CreatedBy] [nvarchar](50) NULL,")
        sb.AppendLine("    [LastUpdated] [datetime] NULL,")
        sb.AppendLine("    [LastUpdatedBy] [nvarchar](50) NULL,")
        ' TEXTIMAGE_ON places large-value data, such as the nvarchar(max) Notes column, on the
        ' PRIMARY filegroup.
        sb.AppendLine("    CONSTRAINT [PK_tblContract] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        ' These date indexes and the CustomerId index below serve lookups on those columns; no
        ' foreign key is created for this table.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContract_ContractExpiry] ON [dbo].[tblContract] ([ContractExpiry] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContract_CustomerId] ON [dbo].[tblContract] ([CustomerId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContract_LastRenewed] ON [dbo].[tblContract] ([LastRenewed] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function
End Class
