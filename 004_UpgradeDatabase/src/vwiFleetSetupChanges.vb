''' <summary>
''' Runs the CREATE VIEW for a schema-bound view over raldaVia_SetupChanges on the target
''' immediately. It then returns a separate script that sets the session options required for
''' indexing a view and creates a unique clustered index on ChangeType.
''' </summary>
Public Class vwiFleetSetupChanges
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwiFleetSetupChanges", pSource, pTarget)
    Me.IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim sbSql As New System.Text.StringBuilder
    MyBase.Drop_Object()
    sbSql.AppendLine("CREATE VIEW [dbo].[vwiFleetSetupChanges] WITH SCHEMABINDING AS")
    sbSql.AppendLine("    SELECT ChangeType, ChangeTimestamp")
    sbSql.AppendLine("    FROM dbo.raldaVia_SetupChanges")
    ' The view has to exist before the returned index script runs, and CREATE VIEW cannot share a
    ' batch with the SET statements.
    m_Target.Execute_Sql(sbSql.ToString)

    sbSql = New System.Text.StringBuilder
    ' These are the session settings SQL Server requires when an index is created on a view.
    sbSql.AppendLine("SET ARITHABORT ON;")
    sbSql.AppendLine("SET CONCAT_NULL_YIELDS_NULL ON;")
    sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sbSql.AppendLine("SET ANSI_NULLS ON;")
    sbSql.AppendLine("SET ANSI_PADDING ON;")
    sbSql.AppendLine("SET ANSI_WARNINGS ON;")
    sbSql.AppendLine("SET NUMERIC_ROUNDABORT OFF;")
    ' The unique index fails to build if ChangeType repeats in raldaVia_SetupChanges.
    sbSql.AppendLine("CREATE UNIQUE CLUSTERED INDEX [idx_vwiFleetSetupChanges_ChangeType] ON [dbo].[vwiFleetSetupChanges] ([ChangeType] ASC) ON [PRIMARY];")
    Return sbSql.ToString
  End Function

End Class
