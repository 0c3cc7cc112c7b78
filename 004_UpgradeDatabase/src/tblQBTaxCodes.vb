''' <summary>
''' Describes the tblQBTaxCodes table to the upgrade: the constructor names the table, marks it new
''' and records the view vwJobTotals and trigger trgQBTaxCodes in the base class's dependent lists.
''' Create_Table_Sql drops any existing copy, then returns the script that sets the session options
''' and creates the table.
''' </summary>
Public Class tblQBTaxCodes
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQBTaxCodes", pSource, pTarget)
        Me.IsNewTable = True
        ' The view and trigger are recorded by name only, so these strings need to match the
        ' object names in the database.
        Me.DependentViews.Add("vwJobTotals")
        Me.DependentTriggers.Add("trgQBTaxCodes")
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim strSql As New System.Text.StringBuilder

        ' Drop it because it is a new table in this version. It may exist from some testing.
        Me.Drop_Object()

        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblQBTaxCodes](")
        ' TaxCode holds at most three characters and is the clustered primary key, so each code
        ' can appear only once.
        strSql.AppendLine("[TaxCode] [nvarchar](3) NOT NULL,")
        ' The three list ID columns are nullable, so a tax code row can exist before any of them
        ' is known.
        strSql.AppendLine("ListId nvarchar(50) null,")
        strSql.AppendLine("SalesTaxListId nvarchar(50) null,")
        strSql.AppendLine("PurchaseTaxListId nvarchar(50) null,")
        ' When an insert omits them, Description becomes an empty string, and IsTaxable and
        ' ShowInList become 0.
        strSql.AppendLine("[Description] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblQBTaxCodes_Description]  DEFAULT (''),")
        strSql.AppendLine("[IsTaxable] [smallint] NOT NULL CONSTRAINT [DF_tblQBTaxCodes_IsTaxable]  DEFAULT ((0)),")
        strSql.AppendLine("[ShowInList] [smallint] NOT NULL CONSTRAINT [DF_tblQBTaxCodes_ShowInList]  DEFAULT ((0)),")
        strSql.AppendLine("CONSTRAINT [PK_tblQBTaxCodes] PRIMARY KEY CLUSTERED ([TaxCode] ASC)) ON [PRIMARY];")

        Return strSql.ToString

    End Function

End Class
