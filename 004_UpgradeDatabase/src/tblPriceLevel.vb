' Creates the price level table in the target only, with nothing copied from the source. Each row
' pairs a QBName with an optional QBItem and a value. The unique index permits at most one row for
' each such pair.
Imports System.Text

Public Class tblPriceLevel
    Inherits TableBase

    Public Sub New(ByRef pSource As Database,
                   ByRef pTarget As Database)

        MyBase.New("tblPriceLevel", pSource, pTarget)

        IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder

        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblPriceLevel](")
        strSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPriceLevel_Id]  DEFAULT (newid()),")
        strSql.AppendLine("    [QBName] [nvarchar](50) NOT NULL,")
        strSql.AppendLine("    [QBType] [smallint] NOT NULL CONSTRAINT [DF_tblPriceLevel_QBType] DEFAULT ((0)),")
        strSql.AppendLine("    [QBItem] [nvarchar](255) NULL,")
        ' decimal(18, 8) keeps eight decimal places and up to ten integer digits.
        strSql.AppendLine("    [QBValue] [decimal](18, 8) NULL,")
        strSql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        strSql.AppendLine("    CONSTRAINT [PK_tblPriceLevel] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPriceLevel_QBName] ON [dbo].[tblPriceLevel] ([QBName] ASC) ON [PRIMARY];")
        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPriceLevel_QBItem] ON [dbo].[tblPriceLevel] ([QBItem] ASC) ON [PRIMARY];")
        ' SQL Server treats NULL as a single value in a unique index. Each QBName can therefore
        ' have only one row whose QBItem is NULL.
        strSql.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblPriceLevel_QBNameQBItem] ON [dbo].[tblPriceLevel] ([QBName] ASC, [QBItem] ASC) ON [PRIMARY];")

        Return strSql.ToString
    End Function


End Class
