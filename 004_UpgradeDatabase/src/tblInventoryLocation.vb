' Creates the location table in the target only, with no data copied. tblInventory and
' tblInventoryRestock both declare foreign keys to InventoryLocationID here, so this table has to
' be created before them.
Imports System.Text

Public Class tblInventoryLocation
    Inherits TableBase

    Public Sub New(ByRef pSource As Database,
                   ByRef pTarget As Database)

        MyBase.New("tblInventoryLocation", pSource, pTarget)

        IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder

        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblInventoryLocation](")
        strSql.AppendLine("    [InventoryLocationID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblInventoryLocation_InventoryLocationID] DEFAULT (newid()),")
        ' The name cannot be NULL and defaults to an empty string when an insert leaves it out.
        strSql.AppendLine("    [InventoryLocationName] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblInventoryLocation_InventoryLocationName] DEFAULT (''),")
        strSql.AppendLine("    [InventoryLocationType] [nvarchar](50) NULL,")
        strSql.AppendLine("    [UserId] [int] NULL,")
        strSql.AppendLine("    CONSTRAINT [PK_tblInventoryLocation] PRIMARY KEY CLUSTERED ([InventoryLocationID] ASC)) ON [PRIMARY];")

        Return strSql.ToString
    End Function

End Class
