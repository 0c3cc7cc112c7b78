' Builds the CREATE VIEW script for vwPMDueDate, which lists each active Weekly, Monthly or Yearly
' maintenance schedule whose next date has arrived, with its asset and assignee. Drop_Object is
' called first, and the text is returned unexecuted.
Imports System.Text
Imports BriveNia.Utils
Imports BriveNia.MiroRia

Public Class vwPMDueDate
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwPMDueDate", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lSql As New StringBuilder

        Drop_Object()

        lSql.AppendLine("CREATE VIEW [dbo].[vwPMDueDate] AS")
        lSql.AppendLine("SELECT dbo.tblAssetPM.Id AS PMID, dbo.tblAssets.AssetID, dbo.tblAssetPM.PMAssigned")
        lSql.AppendLine("FROM dbo.tblAssets INNER JOIN dbo.tblAssetPM ON dbo.tblAssets.AssetID = dbo.tblAssetPM.AssetID")
        lSql.AppendLine("WHERE dbo.tblAssetPM.PMStatus = 'Active'")
        lSql.AppendLine("    AND (dbo.tblAssetPM.PMPeriod = 'Weekly' OR dbo.tblAssetPM.PMPeriod = 'Monthly' OR dbo.tblAssetPM.PMPeriod = 'Yearly')")
        ' GETDATE() includes the time of day, so a PMNextDate of midnight today is already due.
        ' The inner join drops PM rows with no matching asset.
        lSql.AppendLine("    AND dbo.tblAssetPM.PMNextDate <= GETDATE();")

        Return lSql.ToString

    End Function

End Class
