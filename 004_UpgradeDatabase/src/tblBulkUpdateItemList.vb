''' <summary>
''' Produces the T-SQL that creates the item-list table used for bulk updates, with one Id-keyed row
''' per item. The constructor hands the table name and the source and target databases to TableBase.
''' Create_Table_Sql calls Drop_Object first, then builds and returns the CREATE TABLE text.
''' </summary>
Public Class tblBulkUpdateItemList
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblBulkUpdateItemList", pSource, pTarget)
        ' This runs after MyBase.New, so it replaces any IsNewTable value the base constructor
        ' set.
        IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lRet As New Text.StringBuilder
        ' This runs on every call, before any text is built, even if the returned script is never
        ' executed.
        Drop_Object()
        lRet.AppendLine("CREATE TABLE [dbo].[tblBulkUpdateItemList](")
        ' Inserts may omit Id and PrintItemInGroup, which default to newid() and 0.
        lRet.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblBulkUpdateItemList_Id] DEFAULT (newid()),")
        lRet.AppendLine("[FullName] [nvarchar](255) NOT NULL,")
        lRet.AppendLine("[Desc] [nvarchar](max) NULL,")
        ' Price, ListType, DiscountPercent, GroupItemQty, GroupItemOrder, OnHand, PurchaseCost and
        ' IsActive are NOT NULL with no default, so every insert must supply them. Price keeps
        ' seven decimals: 12.34567891 is stored as 12.3456789.
        lRet.AppendLine("[Price] [decimal](18, 7) NOT NULL,")
        lRet.AppendLine("[SalesTaxCodeRef] [nvarchar](50) NULL,")
        lRet.AppendLine("[ListType] [smallint] NOT NULL,")

        lRet.AppendLine("[ListId] nvarchar(50) NULL,")
        lRet.AppendLine("[Class] nvarchar(255) NULL,")

        lRet.AppendLine("[GroupItemListId] nvarchar(50) NULL,")
        ' decimal(12, 7) leaves five digits before the point, so the largest value is
        ' 99999.9999999.
        lRet.AppendLine("[DiscountPercent] [decimal](12, 7) NOT NULL,")
        lRet.AppendLine("[GroupItem] [nvarchar](255) NULL,")
        lRet.AppendLine("[GroupItemQty] [float] NOT NULL,")
        lRet.AppendLine("[GroupItemOrder] [smallint] NOT NULL,")
        lRet.AppendLine("[PrintItemInGroup] [smallint] NOT NULL CONSTRAINT [DF_tblBulkUpdateItemList_PrintItemInGroup] DEFAULT ((0)),")
        lRet.AppendLine("[OnHand] [float] NOT NULL,")
        lRet.AppendLine("[PurchaseCost] [decimal](18, 7) NOT NULL,")
        lRet.AppendLine("[PurchaseDesc] [nvarchar](max) NULL,")
        lRet.AppendLine("[ManufacturerPartNumber] nvarchar(255) NULL,")
        lRet.AppendLine("[PreferredVendor] nvarchar(255) NULL,")
        lRet.AppendLine("[IsActive] [bit] NOT NULL,")
        ' The primary key on Id rejects duplicate Id values. This line also closes the column
        ' list.
        lRet.AppendLine("CONSTRAINT [PK_tblBulkUpdateItemList] PRIMARY KEY CLUSTERED ([Id] ASC) ON [PRIMARY])")

        Return lRet.ToString
    End Function

End Class
