' Returns the T-SQL that creates tblRtzDeviceSetup, a table of handset numbers keyed by a
' generated uniqueidentifier, after calling Drop_Object. The constructor lists tblRtzDeviceAssign
' as a dependent table, because that table's foreign key points at this one. It also adds many
' triggers and one function to TableBase's dependency lists.
Imports SSSQL.Database

Public Class tblRtzDeviceSetup
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzDeviceSetup", pSource, pTarget)
        Me.DependentTables.Add("tblRtzDeviceAssign")
        Me.DependentTriggers.Add("trgCustomerBeldara_Update")
        Me.DependentTriggers.Add("trgItemListBeldara_InsertUpdateDelete")
        Me.DependentTriggers.Add("trgCorrespondenceBeldara_InsertUpdateDelete")
        Me.DependentTriggers.Add("trgJobItemBeldara_Update")
        Me.DependentTriggers.Add("trgMarketing")
        Me.DependentTriggers.Add("trgRtzDeviceAssign_InsertUpdate")
        Me.DependentTriggers.Add("trgRtzDeviceSetup_InsertUpdate")
        Me.DependentTriggers.Add("trgSalesTax")
        Me.DependentTriggers.Add("trgSetupBeldara_InsertUpdate")
        Me.DependentTriggers.Add("trgSetupUDF")
        Me.DependentTriggers.Add("trgtblSalesTaxGroup")
        Me.DependentTriggers.Add("trgQBTaxCodes")
        Me.DependentFunctions.Add("fnIsBeldaraCustomer")
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblRtzDeviceSetup](")
        ' Id defaults to newid(), so inserts may leave it out. HandsetNumber has no unique
        ' constraint here, so the same number can appear on more than one row.
        sb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblRtzDeviceSetup_Id]  DEFAULT (newid()),")
        sb.AppendLine("[HandsetNumber] [nvarchar](255) NOT NULL,")
        sb.AppendLine("[RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("CONSTRAINT [PK_tblRtzDeviceSetup] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return sb.ToString
    End Function

End Class
