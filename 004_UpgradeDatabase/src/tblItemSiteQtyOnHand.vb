' Builds the SQL Server script for the per-site quantity-on-hand table, keyed by a GUID, with the
' item identity in ListID and FullName, site and bin references, and a set of float quantity
' columns that default to zero. The constructor also sets the inherited IsNewTable flag.
' Create_Table_Sql calls Drop_Object and returns the CREATE TABLE statement followed by two lookup
' indexes.
Imports System.Text

Public Class tblItemSiteQtyOnHand
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblItemSiteQtyOnHand", pSource, pTarget)
        ' This runs after the base constructor has stored the name and the databases, so the flag
        ' is already True before any other member of the object can be called.
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblItemSiteQtyOnHand](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_Id] DEFAULT (newid()),")
        ' ListID and FullName are NOT NULL but default to an empty string, so an insert that
        ' leaves them out still succeeds.
        sb.AppendLine("    [ListID] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_ListID] DEFAULT (''),")
        sb.AppendLine("    [FullName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_FullName] DEFAULT (''),")
        sb.AppendLine("    [Site] [nvarchar](50) NULL,")
        sb.AppendLine("    [SiteListID] [nvarchar](50) NULL,")
        sb.AppendLine("    [Bin] [nvarchar](50) NULL,")
        sb.AppendLine("    [BinListID] [nvarchar](50) NULL,")
        ' The quantity columns are float, an approximate type, so a sum such as 0.1 + 0.2 may not
        ' compare exactly equal to 0.3.
        sb.AppendLine("    [ReorderLevel] [float] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_ReorderLevel] DEFAULT ((0)),")
        sb.AppendLine("    [QuantityOnHand] [float] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_QuantityOnHand] DEFAULT ((0)),")
        sb.AppendLine("    [QuantityOnPurchaseOrders] [float] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_QuantityOnPurchaseOrders] DEFAULT ((0)),")
        sb.AppendLine("    [QuantityOnSalesOrders] [float] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_QuantityOnSalesOrders] DEFAULT ((0)),")
        sb.AppendLine("    [QuantityToBeBuiltByPendingBuildTxns] [float] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_QuantityToBeBuiltByPendingBuildTxns] DEFAULT ((0)),")
        sb.AppendLine("    [QuantityRequiredByPendingBuildTxns] [float] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_QuantityRequiredByPendingBuildTxns] DEFAULT ((0)),")
        sb.AppendLine("    [QuantityOnPendingTransfers] [float] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_QuantityOnPendingTransfers] DEFAULT ((0)),")
        sb.AppendLine("    [AssemblyBuildPoint] [float] NOT NULL CONSTRAINT [DF_tblItemSiteQtyOnHand_AssemblyBuildPoint] DEFAULT ((0)),")
        sb.AppendLine("    [TimeModified] [datetime] NULL,")
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblItemSiteQtyOnHand] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' ListID and FullName get separate single-column indexes, so a lookup by either column can
        ' use an index.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblItemSiteQtyOnHand_ListID] ON [dbo].[tblItemSiteQtyOnHand] ([ListID] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblItemSiteQtyOnHand_FullName] ON [dbo].[tblItemSiteQtyOnHand] ([FullName] ASC) ON [PRIMARY];")


        Return sb.ToString
    End Function

End Class
