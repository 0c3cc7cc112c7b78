''' <summary>
''' Builds the indexed view vwAssetsUsed, which counts tblAssetUsage rows per asset.
''' Create_Table_Sql calls Drop_Object and runs the schema-bound CREATE VIEW on m_Target itself. It
''' returns only the script for the unique clustered index, so the view must exist before that
''' returned script runs.
''' </summary>
Public Class vwAssetsUsed
   Inherits TableBase

   Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
      MyBase.New("vwAssetsUsed", pSource, pTarget)
      Me.IsView = True
   End Sub

   Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
      Dim sb As New Text.StringBuilder

      Drop_Object()
      sb.AppendLine("CREATE VIEW [dbo].[vwAssetsUsed] WITH SCHEMABINDING AS")
      ' COUNT_BIG(*) and two-part dbo names are what SQL Server requires of a schema-bound grouped
      ' view that is to be indexed.
      sb.AppendLine("SELECT dbo.tblAssets.AssetID, dbo.tblAssets.AName, dbo.tblAssets.ADescription, COUNT_BIG(*) AS CountOf")
      sb.AppendLine("FROM dbo.tblAssets INNER JOIN dbo.tblAssetUsage ON dbo.tblAssets.AssetID = dbo.tblAssetUsage.AssetID")
      sb.AppendLine("GROUP BY dbo.tblAssets.AssetID, dbo.tblAssets.AName, dbo.tblAssets.ADescription;")
      m_Target.Execute_Sql(sb.ToString)
      sb = New Text.StringBuilder
      sb.AppendLine("SET ARITHABORT ON;")
      sb.AppendLine("SET CONCAT_NULL_YIELDS_NULL ON;")
      sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
      sb.AppendLine("SET ANSI_NULLS ON;")
      sb.AppendLine("SET ANSI_PADDING ON;")
      sb.AppendLine("SET ANSI_WARNINGS ON;")
      sb.AppendLine("SET NUMERIC_ROUNDABORT OFF;")
      sb.AppendLine("CREATE UNIQUE CLUSTERED INDEX [idx_vwAssetsUsed_AssetID] ON [dbo].[vwAssetsUsed] ([AssetID] ASC) ON [PRIMARY];")
      Return sb.ToString
   End Function

End Class
