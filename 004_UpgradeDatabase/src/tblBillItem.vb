' Defines the target schema for bill line items, tying each line to its bill and, optionally, to
' an inventory location. The constructor marks the table as new. Create_Table_Sql returns one
' script that creates the table, its two lookup indexes and both foreign keys, so tblBill and
' tblInventoryLocation must already exist on the target when the script runs.
Imports MiroRia
Imports System.Text

Public Class tblBillItem
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblBillItem", pSource, pTarget)

        Me.IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSection As New StringBuilder

        Drop_Object()

        vSection.AppendLine("SET ANSI_NULLS ON;")
        vSection.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSection.AppendLine("CREATE TABLE [dbo].[tblBillItem](")
        vSection.AppendLine("    [BItemID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblBillItem_BItemID] DEFAULT (newid()),")
        vSection.AppendLine("    [TxnID] [nvarchar](255) NULL,")
        vSection.AppendLine("    [TxnLineID] [nvarchar](255) NULL,")
        ' BillID is NOT NULL with no default, so once the foreign key below is in place every line
        ' must name an existing bill.
        vSection.AppendLine("    [BillID] [uniqueidentifier] NOT NULL,")
        vSection.AppendLine("    [BItemRef] [nvarchar](255) NULL,")
        vSection.AppendLine("    [BItemDesc] [nvarchar](max) NULL,")
        vSection.AppendLine("    [BItemClass] [nvarchar](255) NULL,")
        vSection.AppendLine("    [BItemQuantity] [float] NOT NULL CONSTRAINT [DF_tblBillItem_BItemQuantity] DEFAULT ((0)),")
        ' Rate keeps seven decimal places and amount four, so a rate of 1.23456789 is stored
        ' rounded to 1.2345679. Nothing here derives the amount from rate and quantity.
        vSection.AppendLine("    [BItemRate] [decimal](18,7) NOT NULL CONSTRAINT [DF_tblBillItem_BItemRate] DEFAULT ((0)),")
        vSection.AppendLine("    [BItemAmount] [decimal](18,4) NOT NULL CONSTRAINT [DF_tblBillItem_BItemAmount] DEFAULT ((0)),")
        vSection.AppendLine("    BItemSalesTaxCode nvarchar(25) NULL,")
        ' InventoryLocationID may be null, and the foreign key added below only checks non-null
        ' values.
        vSection.AppendLine("    [InventoryLocationID] [uniqueidentifier] NULL,")
        vSection.AppendLine("    [LinkToTxnID] [nvarchar](255) NULL,")
        vSection.AppendLine("    [LinkToTxnLineID] [nvarchar](255) NULL,")
        vSection.AppendLine("    [CustomerRef] [nvarchar](255) NULL,")
        vSection.AppendLine("    [InventorySiteRef] [nvarchar](50) NULL,")
        vSection.AppendLine("    [InventoryBinRef] [nvarchar](50) NULL,")
        vSection.AppendLine("    [CListID] [nvarchar](255) NULL,")
        vSection.AppendLine("    [SortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblBillItem_SortOrder] DEFAULT ((0)),")
        vSection.AppendLine("    [BillableStatus] [smallint] NOT NULL CONSTRAINT [DF_tblBillItem_BillableStatus] DEFAULT ((0)),")
        vSection.AppendLine("    CONSTRAINT [PK_tblBillItem] PRIMARY KEY CLUSTERED ([BItemID] ASC)) ON [PRIMARY];")
        ' Both indexes cover foreign key columns, so lookups from a bill or a location to its
        ' lines can seek instead of scanning.
        vSection.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblBillItem_BillID] ON [dbo].[tblBillItem] ([BillID] Asc) ON [PRIMARY];")
        vSection.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblBillItem_InventoryLocationID] ON [dbo].[tblBillItem] ([InventoryLocationID] Asc) ON [PRIMARY];")
        ' WITH CHECK validates rows already present, and the following CHECK CONSTRAINT keeps the
        ' key enforced for later inserts and updates.
        vSection.AppendLine("ALTER TABLE [dbo].[tblBillItem]  WITH CHECK ADD  CONSTRAINT [FK_tblBillItem_tblBill] FOREIGN KEY([BillID])")
        vSection.AppendLine("    REFERENCES [dbo].[tblBill]([BillID]);")
        vSection.AppendLine("ALTER TABLE [dbo].[tblBillItem] CHECK CONSTRAINT [FK_tblBillItem_tblBill];")
        vSection.AppendLine("ALTER TABLE [dbo].[tblBillItem]  WITH CHECK ADD  CONSTRAINT [FK_tblBillItem_tblInventoryLocation] FOREIGN KEY([InventoryLocationID])")
        vSection.AppendLine("    REFERENCES [dbo].[tblInventoryLocation]([InventoryLocationID]);")
        vSection.AppendLine("ALTER TABLE [dbo].[tblBillItem] CHECK CONSTRAINT [FK_tblBillItem_tblInventoryLocation];")

        Return vSection.ToString

    End Function

End Class
