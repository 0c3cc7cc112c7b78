' Builds the SQL Server script for the purchase-order line table, its clustered primary key, an
' index on PurchaseOrderID and a foreign key to tblPurchaseOrder. The constructor hands the object
' name and both databases to TableBase and sets IsNewTable. Create_Table_Sql calls the inherited
' Drop_Object before returning the script, whatever version string it is given.
Imports SSSettings.Common

Public Class tblPurchaseOrderItem
    Inherits TableBase


    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblPurchaseOrderItem", pSource, pTarget)
        Me.IsNewTable = True
    End Sub

    ''' <summary>
    ''' The version argument is not read, so the same script comes back for any version string;
    ''' Drop_Object runs when the script is built, before anything executes it.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim strSql As New Text.StringBuilder
        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblPurchaseOrderItem](")
        ' The key fills itself with newid() when an insert omits it, so callers need not supply
        ' POItemID.
        strSql.AppendLine("    [POItemID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_POItemID] DEFAULT (newid()),")
        strSql.AppendLine("    [TxnID] [nvarchar](255) NULL,")
        strSql.AppendLine("    [TxnLineID] [nvarchar](255) NULL,")
        strSql.AppendLine("    [PurchaseOrderID] [uniqueidentifier] NOT NULL,")
        strSql.AppendLine("    [POItemRef] [nvarchar](255) NULL,")
        strSql.AppendLine("    [POItemDesc] [nvarchar](max) NULL,")
        strSql.AppendLine("    [POItemQuantity] [float] NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_POItemQuantity] DEFAULT ((0)),")
        ' Rate keeps seven decimal places and amount four, so a rate of 1.2345678 is stored as
        ' given while an amount of 10.12345 rounds to 10.1235.
        strSql.AppendLine("    [POItemRate] [decimal](18,7) NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_POItemRate] DEFAULT ((0)),")
        strSql.AppendLine("    [POItemAmount] [decimal](18,4) NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_POItemAmount] DEFAULT ((0)),")
        strSql.AppendLine("    POItemSalesTaxCode nvarchar(25) NULL,")
        strSql.AppendLine("    [POItemReceivedQty] [float] NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_POItemReceivedQty] DEFAULT ((0)),")
        strSql.AppendLine("    [CustomerRef] [nvarchar](255) NULL,")
        strSql.AppendLine("    [CListID] [nvarchar](255) NULL,")
        strSql.AppendLine("    [InventoryLocationID] [uniqueidentifier] NULL,")
        strSql.AppendLine("    [InventorySiteRef] [nvarchar](50) NULL,")
        strSql.AppendLine("    [InventoryBinRef] [nvarchar](50) NULL,")
        strSql.AppendLine("    [IsManuallyClosed] [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_IsManuallyClosed] DEFAULT ((0)),")
        strSql.AppendLine("    [POItemClass] [nvarchar](255) NULL,")
        strSql.AppendLine("    [SortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_SortOrder] DEFAULT ((0)),")
        strSql.AppendLine("    [raldaViaReceived] [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrderItem_raldaViaReceived] DEFAULT ((0)),")
        strSql.AppendLine("    CONSTRAINT [PK_tblPurchaseOrderItem] PRIMARY KEY CLUSTERED ([POItemID] ASC)) ON [PRIMARY];")
        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPurchaseOrderItem_PurchaseOrderID] ON [dbo].[tblPurchaseOrderItem] ([PurchaseOrderID] Asc) ON [PRIMARY];")
        ' The foreign key needs tblPurchaseOrder and its PurchaseOrderID column to exist before
        ' this script runs, so the parent table must be created first.
        strSql.AppendLine("ALTER TABLE [dbo].[tblPurchaseOrderItem]  WITH CHECK ADD  CONSTRAINT [FK_tblPurchaseOrderItem_tblPurchaseOrder] FOREIGN KEY([PurchaseOrderID])")
        strSql.AppendLine("    REFERENCES [dbo].[tblPurchaseOrder]([PurchaseOrderID]);")
        strSql.AppendLine("ALTER TABLE [dbo].[tblPurchaseOrderItem] CHECK CONSTRAINT [FK_tblPurchaseOrderItem_tblPurchaseOrder];")
        Return (strSql.ToString)
    End Function


End Class
