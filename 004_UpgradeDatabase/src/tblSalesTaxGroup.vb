' Builds the CREATE TABLE script for tblSalesTaxGroup, whose rows pair a CItemSalesTaxGroupRef
' with a CItemSalesTaxRef under a generated Id. Create_Table_Sql ignores pCheckVerision and calls
' Drop_Object before returning the text.
Imports System.Text

Public Class tblSalesTaxGroup
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblSalesTaxGroup", pSource, pTarget)
        ' trgtblSalesTaxGroup watches CItemSalesTaxGroupRef, CItemTaxDescription and
        ' CItemSalesTaxRef on update. An update that changes only the two ListId columns is not
        ' logged.
        Me.DependentTriggers.Add("trgtblSalesTaxGroup")
        IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        Drop_Object()
        x.AppendLine("SET ANSI_NULLS ON;")
        x.AppendLine("SET QUOTED_IDENTIFIER ON;")
        x.AppendLine("CREATE TABLE [dbo].[tblSalesTaxGroup](")
        x.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSalesTaxGroup_Id] DEFAULT (newid()),")
        x.AppendLine("[CItemSalesTaxGroupRef] [nvarchar](255) NOT NULL,")
        x.AppendLine("[CItemTaxDescription] [nvarchar](50) NULL,")
        x.AppendLine("[CItemSalesTaxRef] [nvarchar](255) NOT NULL,")
        x.AppendLine("TaxGroupListId nvarchar(50) null,")
        x.AppendLine("TaxItemListId nvarchar(50) null,")
        x.AppendLine("CONSTRAINT [PK_tblSalesTaxGroup] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        Return x.ToString
    End Function

End Class
