' Builds the CREATE script for tblQBTerms. The table is keyed by the terms name and has four
' smallint fields that default to zero. The constructor marks it as new, and no index or foreign
' key script is given.
Imports SSSettings
Imports ObraVan

Public Class tblQBTerms
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQBTerms",
                   pSource, pTarget)
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        Drop_Object()
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("SET ANSI_NULLS ON;")
        bSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        bSql.AppendLine("CREATE TABLE [dbo].[tblQBTerms](")
        ' TermsName is the clustered primary key, so a second row with the same name fails to
        ' insert.
        bSql.AppendLine("[TermsName] [nvarchar](50) NOT NULL,")
        bSql.AppendLine("[ListId] [nvarchar](50) null,")
        ' smallint holds -32,768 to 32,767, so a DueDays of 40,000 would overflow on insert. A
        ' value left out becomes 0.
        bSql.AppendLine("[TermsType] [smallint] NOT NULL CONSTRAINT [DF_tblQBTerms_TermsType]  DEFAULT (0),")
        bSql.AppendLine("[DueDays] [smallint] NOT NULL CONSTRAINT [DF_tblQBTerms_DueDays]  DEFAULT (0),")
        bSql.AppendLine("[DayOfMonthDue] [smallint] NOT NULL CONSTRAINT [DF_tblQBTerms_DayOfMonthDue]  DEFAULT (0),")
        bSql.AppendLine("[DueNextMonthDays] [smallint] NOT NULL CONSTRAINT [DF_tblQBTerms_DueNextMonthDays]  DEFAULT (0),")
        bSql.AppendLine("CONSTRAINT [PK_tblQBTerms] PRIMARY KEY CLUSTERED ([TermsName] ASC)) ON [PRIMARY];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
