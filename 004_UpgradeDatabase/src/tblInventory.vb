' Builds the inventory table in the target only. IsNewTable marks it as having no source data to
' bring over. Each row is a named quantity that can point to a tblInventoryLocation row, so that
' table must exist before this script runs.
Imports System.Text

Public Class tblInventory
    Inherits TableBase

    Public Sub New(ByRef pSource As Database,
                   ByRef pTarget As Database)

        MyBase.New("tblInventory", pSource, pTarget)

        IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder

        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblInventory](")
        strSql.AppendLine("    [InventoryID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblInventory_InventoryID] DEFAULT (newid()),")
        ' The column is nullable, so an inventory row may exist without a location. The foreign
        ' key checks only values that are not NULL.
        strSql.AppendLine("    [InventoryLocationID] [uniqueidentifier] NULL,")
        strSql.AppendLine("    [InventoryName] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblInventory_InventoryName] DEFAULT (''),")
        strSql.AppendLine("    [InventoryQty] [float] NOT NULL CONSTRAINT [DF_tblInventory_InventoryQty] DEFAULT ((0)),")
        strSql.AppendLine("    CONSTRAINT [PK_tblInventory] PRIMARY KEY CLUSTERED ([InventoryID] ASC)) ON [PRIMARY];")

        ' Indexed because it is the foreign key column used to look up inventory by location.
        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblInventory_InventoryLocationID] ON [dbo].[tblInventory] ([InventoryLocationID] Asc) ON [PRIMARY];")

        strSql.AppendLine("ALTER TABLE [dbo].[tblInventory]  WITH CHECK ADD  CONSTRAINT [FK_tblInventory_tblInventoryLocation] FOREIGN KEY([InventoryLocationID])")
        strSql.AppendLine("    REFERENCES [dbo].[tblInventoryLocation]([InventoryLocationID]);")
        strSql.AppendLine("ALTER TABLE [dbo].[tblInventory] CHECK CONSTRAINT [FK_tblInventory_tblInventoryLocation];")

        Return strSql.ToString
    End Function

End Class
