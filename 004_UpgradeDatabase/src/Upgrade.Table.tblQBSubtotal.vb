' Produces two scripts for tblQBSubtotal. Create_Table_Sql returns the table with inline defaults
' for Id and IsActive. Indexes_And_Foreign_Keys returns its one secondary index as a separate
' text, so the ListID index exists only after that second script runs. The constructor also sets
' the inherited IsNewTable flag.
Imports SSSettings
Imports ObraVan

Public Class tblQBSubtotal
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQBSubtotal",
                   pSource, pTarget)
        ' IsNewTable is set only here, in the constructor; tblMassUpdates, tblMessageMedia and the
        ' two key tables do not set it.
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        Drop_Object()
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("SET ANSI_NULLS ON;")
        bSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        bSql.AppendLine("CREATE TABLE [dbo].[tblQBSubtotal](")
        bSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblQBSubtotal_Id]  DEFAULT (newid()),")
        bSql.AppendLine("    [Name] [nvarchar](255) NOT NULL,")
        ' Desc is in brackets because DESC is a T-SQL keyword; without the brackets the CREATE
        ' would fail to parse.
        bSql.AppendLine("    [Desc] [nvarchar](max) NULL,")
        bSql.AppendLine("    [ListID] [nvarchar](50) NOT NULL,")
        ' IsActive is a smallint that defaults to 0, so a row inserted without it is inactive by
        ' value.
        bSql.AppendLine("    [IsActive] [smallint] NOT NULL CONSTRAINT [DF_tblQBSubtotal_IsActive] DEFAULT ((0)),")
        bSql.AppendLine("    CONSTRAINT [PK_tblQBSubtotal] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBSubtotal_ListID] ON [dbo].[tblQBSubtotal] ([ListID] ASC) ON [PRIMARY];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
