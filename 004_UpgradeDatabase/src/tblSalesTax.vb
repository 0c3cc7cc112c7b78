''' <summary>
''' Builds the script that creates the sales tax table as a new table keyed on the sales tax
''' reference, and registers trgSalesTax as a dependent trigger. Create_Table_Sql calls Drop_Object
''' as soon as it is called and only then assembles the CREATE text, so the old object is already
''' gone before any caller runs that text.
''' </summary>
Public Class tblSalesTax
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblSalesTax", pSource, pTarget)
        Me.DependentTriggers.Add("trgSalesTax", Nothing, Nothing, Nothing)
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder()

        Me.Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        '
        sql.AppendLine("CREATE TABLE [dbo].[tblSalesTax](")

        sql.AppendLine("[CItemSalesTaxRef] [nvarchar](255) NOT NULL,")
        sql.AppendLine("ListId nvarchar(50) null,")
        ' decimal(9, 7) keeps 7 digits after the point and 2 before it, so values run up to
        ' 99.9999999; a rate of 8.25 is stored as 8.2500000.
        sql.AppendLine("[CItemSalesTaxPercent] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblSalesTax_CItemSalesTaxPercent] DEFAULT ((0)),")
        sql.AppendLine("[CItemTaxDescription] [nvarchar](50) NULL,")
        sql.AppendLine("[CItemTaxGroup] [smallint] NOT NULL CONSTRAINT [DF_tblSalesTax_CItemTaxGroup] DEFAULT ((0)),")
        sql.AppendLine("[CItemTaxRate1] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblSalesTax_CItemTaxRate1] DEFAULT ((0)),")
        sql.AppendLine("[CItemTaxRate2] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblSalesTax_CItemTaxRate2] DEFAULT ((0)),")
        sql.AppendLine("[CItemTaxPiggy] [smallint] NOT NULL CONSTRAINT [DF_tblSalesTax_CItemTaxPiggy] DEFAULT ((0)),")
        sql.AppendLine("[CQboComponentTax] [smallint] NOT NULL CONSTRAINT [DF_tblSalesTax_CQboComponentTax] DEFAULT ((0)),")
        sql.AppendLine("[CQboTaxRefId] [nvarchar](50) NULL,")
        sql.AppendLine("[QboDupPref] [bit] NULL,")
        sql.AppendLine("IsUserDefined smallint not null constraint DF_tblSalesTax_IsUserDefined default (0),")
        ' timestamp is the server-maintained row version type: it changes on every update of the
        ' row, and an insert cannot supply a value for it.
        sql.AppendLine("[RowVer] [timestamp] NOT NULL,")
        sql.AppendLine("CONSTRAINT [PK_tblSalesTax] PRIMARY KEY CLUSTERED ([CItemSalesTaxRef] ASC)) ON [PRIMARY];")
        '
        Return (sql.ToString)
    End Function

End Class
