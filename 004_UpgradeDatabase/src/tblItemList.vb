''' <summary>
''' Defines how the upgrade builds an item list table that the constructor marks as new with
''' IsNewTable and ties to one dependent view and two dependent triggers. Create_Table_Sql calls
''' Drop_Object before it builds any text, so asking for the SQL also has that effect. It then
''' returns a T-SQL batch with a Guid Id that defaults to newid() as the clustered primary key,
''' named defaults for every NOT NULL column except the timestamp RowVer, and nonclustered indexes
''' on FullName and ListType. No field mapping, row selection or post-insert step is overridden
''' here, so those come from TableBase.
''' </summary>
Public Class tblItemList
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblItemList", pSource, pTarget)

        ' this is a newly added table in v11
        Me.IsNewTable = True

        Me.DependentViews.Add("vwListItems")

        Me.DependentTriggers.Add("trigger1_tblItemList_raldaVia")
        Me.DependentTriggers.Add("trigger2_tblItemList_raldaVia")

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim crtTable As New Text.StringBuilder

        Drop_Object()

        ' create the table.
        crtTable.AppendLine("SET ANSI_NULLS ON;")
        crtTable.AppendLine("SET QUOTED_IDENTIFIER ON;")
        crtTable.AppendLine("CREATE TABLE [dbo].[tblItemList](")
        crtTable.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblItemList_Id] DEFAULT (newid()),")
        crtTable.AppendLine("    [FullName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblItemList_FullName] DEFAULT (''),")
        crtTable.AppendLine("    [Desc] [nvarchar](max) NULL,")
        crtTable.AppendLine("    [Price] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblItemList_Price] DEFAULT ((0)),")
        crtTable.AppendLine("    [SalesTaxCodeRef] [nvarchar](50) NULL,")
        crtTable.AppendLine("    [ListType] [smallint] NOT NULL CONSTRAINT [DF_tblItemList_ListType] DEFAULT ((0)),")
        crtTable.AppendLine("    [ListId] nvarchar(50) NULL,")
        crtTable.AppendLine("    [Class] nvarchar(255) NULL,")
        crtTable.AppendLine("    [GroupItemListId] nvarchar(50) NULL,")
        crtTable.AppendLine("    [DiscountPercent] [decimal](12, 7) NOT NULL CONSTRAINT [DF_tblItemList_DiscountPercent] DEFAULT ((0)),")
        crtTable.AppendLine("    [GroupItem] [nvarchar](255) NULL,")
        crtTable.AppendLine("    [GroupItemQty] [float] NOT NULL CONSTRAINT [DF_tblItemList_GroupItemQty] DEFAULT ((0)),")
        crtTable.AppendLine("    [GroupItemOrder] [smallint] NOT NULL CONSTRAINT [DF_tblItemList_GroupItemOrder] DEFAULT ((0)),")
        crtTable.AppendLine("    [PrintItemInGroup] [smallint] NOT NULL CONSTRAINT [DF_tblItemList_PrintItemInGroup] DEFAULT ((0)),")
        crtTable.AppendLine("    [OnHand] [float] NOT NULL CONSTRAINT [DF_tblItemList_OnHand] DEFAULT ((0)),")
        crtTable.AppendLine("    [PurchaseCost] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblItemList_PurchaseCost] DEFAULT ((0)),")
        crtTable.AppendLine("    [PurchaseDesc] [nvarchar](max) NULL,")
        crtTable.AppendLine("    [ManufacturerPartNumber] nvarchar(255) NULL,")
        crtTable.AppendLine("    [PreferredVendor] nvarchar(255) NULL,")
        crtTable.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        crtTable.AppendLine("    CONSTRAINT [PK_tblItemList] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        crtTable.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblItemList_FullName] ON [dbo].[tblItemList] ([FullName] ASC) ON [PRIMARY];")
        crtTable.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblItemList_ListType] ON [dbo].[tblItemList] ([ListType] ASC) ON [PRIMARY];")

        Return crtTable.ToString

    End Function

End Class
