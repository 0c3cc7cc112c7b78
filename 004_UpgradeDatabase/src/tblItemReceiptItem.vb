' Creates the receipt line table in a single script. Unlike the classes that override
' Indexes_And_Foreign_Keys, Create_Table_Sql here emits the table, two indexes and both foreign
' keys. tblItemReceipt and tblInventoryLocation must therefore exist when this script runs,
' because each FOREIGN KEY statement fails if its referenced table is absent. Drop_Object is
' called before the text is built.
Imports MiroRia
Imports System.Text

Public Class tblItemReceiptItem
    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblItemReceiptItem", pSource, pTarget)
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lsb As New StringBuilder()
        Me.Drop_Object()

        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE [dbo].[tblItemReceiptItem](")
        lsb.AppendLine("    [ItemReceiptItemID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblItemReceiptItem_ItemReceiptItemID] DEFAULT (newid()),")
        lsb.AppendLine("    [TxnID] [nvarchar](255) NULL,")
        lsb.AppendLine("    [TxnLineID] [nvarchar](255) NULL,")
        ' ItemReceiptID is the only required link, so every line must name a receipt header.
        lsb.AppendLine("    [ItemReceiptID] [uniqueidentifier] NOT NULL,")
        lsb.AppendLine("    [ItemReceiptItemRef] [nvarchar](255) NULL,")
        lsb.AppendLine("    [ItemReceiptItemDesc] [nvarchar](max) NULL,")
        lsb.AppendLine("    [ItemReceiptItemClass] [nvarchar](255) NULL,")
        ' Quantity is float, while the rate keeps 7 decimal places and the amount keeps 4, the
        ' same types as the contract history item columns.
        lsb.AppendLine("    [ItemReceiptItemQuantity] [float] NOT NULL CONSTRAINT [DF_tblItemReceiptItem_ItemReceiptItemQuantity] DEFAULT ((0)),")
        lsb.AppendLine("    [ItemReceiptItemRate] [decimal](18,7) NOT NULL CONSTRAINT [DF_tblItemReceiptItem_ItemReceiptItemRate] DEFAULT ((0)),")
        lsb.AppendLine("    [ItemReceiptItemAmount] [decimal](18,4) NOT NULL CONSTRAINT [DF_tblItemReceiptItem_ItemReceiptItemAmount] DEFAULT ((0)),")
        ' InventoryLocationID is nullable, and a foreign key does not check NULL values, so a line
        ' with no location passes the constraint below.
        lsb.AppendLine("    [InventoryLocationID] [uniqueidentifier] NULL,")
        lsb.AppendLine("    [LinkToTxnID] [nvarchar](255) NULL,")
        lsb.AppendLine("    [LinkToTxnLineID] [nvarchar](255) NULL,")
        lsb.AppendLine("    [CustomerRef] [nvarchar](255) NULL,")
        lsb.AppendLine("    [InventorySiteRef] [nvarchar](50) NULL,")
        lsb.AppendLine("    [InventoryBinRef] [nvarchar](50) NULL,")
        lsb.AppendLine("    [CListID] [nvarchar](255) NULL,")
        lsb.AppendLine("    [SortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblItemReceiptItem_SortOrder] DEFAULT ((0)),")
        lsb.AppendLine("    [BillableStatus] [smallint] NOT NULL CONSTRAINT [DF_tblItemReceiptItem_BillableStatus] DEFAULT ((0)),")
        lsb.AppendLine("    CONSTRAINT [PK_tblItemReceiptItem] PRIMARY KEY CLUSTERED ([ItemReceiptItemID] ASC)) ON [PRIMARY];")
        ' Both indexes cover the foreign-key columns, so joins to the header and to locations can
        ' seek instead of scanning.
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblItemReceiptItem_ItemReceiptID] ON [dbo].[tblItemReceiptItem] ([ItemReceiptID] Asc) ON [PRIMARY];")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblItemReceiptItem_InventoryLocationID] ON [dbo].[tblItemReceiptItem] ([InventoryLocationID] Asc) ON [PRIMARY];")

        ' WITH CHECK tests the rows already in the table. Right after the CREATE TABLE above the
        ' table holds no rows, so this step cannot fail because of data.
        lsb.AppendLine("ALTER TABLE [dbo].[tblItemReceiptItem]  WITH CHECK ADD  CONSTRAINT [FK_tblItemReceiptItem_tblItemReceipt] FOREIGN KEY([ItemReceiptID])")
        lsb.AppendLine("    REFERENCES [dbo].[tblItemReceipt]([ItemReceiptID]);")
        lsb.AppendLine("ALTER TABLE [dbo].[tblItemReceiptItem] CHECK CONSTRAINT [FK_tblItemReceiptItem_tblItemReceipt];")

        ' This key references tblInventoryLocation.InventoryLocationID. From this point on, an
        ' insert whose non-NULL location id is missing from that table is rejected.
        lsb.AppendLine("ALTER TABLE [dbo].[tblItemReceiptItem]  WITH CHECK ADD  CONSTRAINT [FK_tblItemReceiptItem_tblInventoryLocation] FOREIGN KEY([InventoryLocationID])")
        lsb.AppendLine("    REFERENCES [dbo].[tblInventoryLocation]([InventoryLocationID]);")
        lsb.AppendLine("ALTER TABLE [dbo].[tblItemReceiptItem] CHECK CONSTRAINT [FK_tblItemReceiptItem_tblInventoryLocation];")

        Return lsb.ToString()
    End Function

End Class
