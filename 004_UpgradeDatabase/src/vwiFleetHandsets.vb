''' <summary>
''' Runs the CREATE VIEW for a schema-bound view over raldaVia_Handsets on the target at once. It
''' then returns a second script that sets the options an indexed view needs and builds a unique
''' clustered index on HandsetNumber.
''' </summary>
Public Class vwiFleetHandsets
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwiFleetHandsets", pSource, pTarget)
    Me.IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim sbSql As New System.Text.StringBuilder
    MyBase.Drop_Object()
    sbSql.AppendLine("CREATE VIEW [dbo].[vwiFleetHandsets] WITH SCHEMABINDING AS")
    sbSql.AppendLine("    SELECT HandsetNumber, RecordTimestamp")
    sbSql.AppendLine("    FROM dbo.raldaVia_Handsets")
    ' CREATE VIEW must be alone in its batch, so it runs here rather than in the returned script,
    ' and the view exists before its index is built.
    m_Target.Execute_Sql(sbSql.ToString)

    sbSql = New System.Text.StringBuilder
    sbSql.AppendLine("SET ARITHABORT ON;")
    sbSql.AppendLine("SET CONCAT_NULL_YIELDS_NULL ON;")
    sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sbSql.AppendLine("SET ANSI_NULLS ON;")
    sbSql.AppendLine("SET ANSI_PADDING ON;")
    sbSql.AppendLine("SET ANSI_WARNINGS ON;")
    sbSql.AppendLine("SET NUMERIC_ROUNDABORT OFF;")
    ' HandsetNumber must be unique across raldaVia_Handsets, or index creation fails.
    sbSql.AppendLine("CREATE UNIQUE CLUSTERED INDEX [idx_vwiFleetHandsets_HandsetNumber] ON [dbo].[vwiFleetHandsets] ([HandsetNumber] ASC) ON [PRIMARY];")
    Return sbSql.ToString
  End Function

End Class
