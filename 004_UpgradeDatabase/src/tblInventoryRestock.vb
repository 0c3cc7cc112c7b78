' Creates the restock table in the target only, with no copied data. Each row stores a reorder
' point for an item reference at an optional location. Its foreign key requires
' tblInventoryLocation to exist before this script is executed.
Imports System.Text

Public Class tblInventoryRestock
    Inherits TableBase

    Public Sub New(ByRef pSource As Database,
                   ByRef pTarget As Database)

        MyBase.New("tblInventoryRestock", pSource, pTarget)

        IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder

        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblInventoryRestock](")
        strSql.AppendLine("    [RestockID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblInventoryRestock_RestockID] DEFAULT (newid()),")
        ' This column is nullable, so a restock point can be stored without a location. The
        ' foreign key added below validates only non-NULL values.
        strSql.AppendLine("    [RestockLocationID] [uniqueidentifier] NULL,")
        strSql.AppendLine("    [RestockItemRef] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblInventoryRestock_RestockItemRef] DEFAULT (''),")
        ' RestockPoint is a float that defaults to 0 when an insert omits it.
        strSql.AppendLine("    [RestockPoint] [float] NOT NULL CONSTRAINT [DF_tblInventoryRestock_RestockPoint] DEFAULT ((0)),")
        strSql.AppendLine("    CONSTRAINT [PK_tblInventoryRestock] PRIMARY KEY CLUSTERED ([RestockID] ASC)) ON [PRIMARY];")

        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblInventoryRestock_RestockLocationID] ON [dbo].[tblInventoryRestock] ([RestockLocationID] Asc) ON [PRIMARY];")

        ' The foreign key points at InventoryLocationID, even though the column here has a
        ' different name, RestockLocationID.
        strSql.AppendLine("ALTER TABLE [dbo].[tblInventoryRestock]  WITH CHECK ADD  CONSTRAINT [FK_tblInventoryRestock_tblInventoryLocation] FOREIGN KEY([RestockLocationID])")
        strSql.AppendLine("    REFERENCES [dbo].[tblInventoryLocation]([InventoryLocationID]);")
        strSql.AppendLine("ALTER TABLE [dbo].[tblInventoryRestock] CHECK CONSTRAINT [FK_tblInventoryRestock_tblInventoryLocation];")

        Return strSql.ToString
    End Function

End Class
