' Creates the line-item table for contract history in two parts. Create_Table_Sql emits the table
' alone, and Indexes_And_Foreign_Keys returns the index and the foreign key to tblContractHistory
' separately. Because the key references tblContractHistory.Id, that table must exist when the
' second part runs. Every ContractHistoryId already stored must also match one of its Ids by then.
' Both methods only return text.
Imports MiroRia
Imports System.Text

Public Class tblContractHistoryItem

    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblContractHistoryItem", pSource, pTarget)

        Me.IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim lsb As New StringBuilder()
        Me.Drop_Object()

        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE [dbo].[tblContractHistoryItem](")
        lsb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContractHistoryItem_Id] DEFAULT (newid()),")
        lsb.AppendLine("    [ContractHistoryId] [uniqueidentifier] NOT NULL,")
        lsb.AppendLine("    [JItemRef] [nvarchar](255) NULL,")
        lsb.AppendLine("    [JItemDesc] [nvarchar](max) NULL,")
        ' JItemQuantity is float, so quantities are approximate. Rate and cost keep 7 decimal
        ' places and the amount columns keep 4. For example, a rate of 0.1234567 times a quantity
        ' of 3 is 0.3703701, which an amount column would store as 0.3704.
        lsb.AppendLine("    [JItemQuantity] [float] NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemQuantity] DEFAULT ((0)),")
        lsb.AppendLine("    [JItemRate] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemRate] DEFAULT ((0)),")
        lsb.AppendLine("    [JItemAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemAmount] DEFAULT ((0)),")
        lsb.AppendLine("    [JItemSalesTaxCode] [nvarchar](3) NULL,")
        lsb.AppendLine("    [JItemSortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemSortOrder] DEFAULT ((0)),")
        ' These smallint flags default to 0 and cannot be NULL, so an insert that omits them
        ' stores 0.
        lsb.AppendLine("    [JItemPrintOnWO] [smallint] NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemPrintOnWO] DEFAULT ((0)),")
        lsb.AppendLine("    [JItemOneTime] [smallint] NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemOneTime] DEFAULT ((0)),")
        lsb.AppendLine("    [JItemClass] [nvarchar](255) NULL,")
        lsb.AppendLine("    [JItemSite] [nvarchar](50) NULL,")
        lsb.AppendLine("    [JItemBin] [nvarchar](50) NULL,")
        lsb.AppendLine("    [JItemChecklistCompleted] [smallint] NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemChecklistCompleted] DEFAULT ((0)),")
        lsb.AppendLine("    [JItemGroupType] [nvarchar](50) NULL,")
        lsb.AppendLine("    [JItemGroup] [uniqueidentifier] NULL,")
        lsb.AppendLine("    [JItemGroupPrint] [smallint] NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemGroupPrint] DEFAULT ((0)),")
        lsb.AppendLine("    [JItemCost] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemCost] DEFAULT ((0)),")
        lsb.AppendLine("    [JItemTotalCost] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractHistoryItem_JItemTotalCost] DEFAULT ((0)),")
        lsb.AppendLine("    [UpdateOrder] [float] NULL,")
        lsb.AppendLine("    [TxnLineId] [nvarchar](50) NULL,")
        lsb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' TEXTIMAGE_ON is valid here because JItemDesc is nvarchar(max).
        lsb.AppendLine("    CONSTRAINT [PK_tblContractHistoryItem] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        Return lsb.ToString()

    End Function

    ''' <summary>
    ''' Overrides the TableBase member to return the index and foreign-key statements for this
    ''' table, kept apart from the CREATE TABLE text.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim lsb As New StringBuilder()
        ' ContractHistoryId is restated as NOT NULL before the index is built, because SQL Server
        ' refuses to alter a column that an index depends on.
        lsb.AppendLine("alter table tblContractHistoryItem alter column ContractHistoryId [uniqueidentifier] NOT NULL;")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistoryItem_ContractHistoryId] ON [dbo].[tblContractHistoryItem] ([ContractHistoryId] ASC) ON [PRIMARY];")
        ' WITH CHECK validates every existing row, so a single ContractHistoryId with no matching
        ' tblContractHistory.Id makes the statement fail. After that, inserts and updates are
        ' checked the same way.
        lsb.AppendLine("ALTER TABLE [dbo].[tblContractHistoryItem]  WITH CHECK ADD  CONSTRAINT [FK_tblContractHistoryItem_tblContractHistory] FOREIGN KEY([ContractHistoryId])")
        lsb.AppendLine("REFERENCES [dbo].[tblContractHistory]([Id]);")
        ' Enables the constraint just added, so it is enforced whatever state it was created in.
        lsb.AppendLine("ALTER TABLE [dbo].[tblContractHistoryItem] CHECK CONSTRAINT [FK_tblContractHistoryItem_tblContractHistory];")
        Return lsb.ToString()
    End Function

End Class
