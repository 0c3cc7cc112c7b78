' Builds the CREATE VIEW script for vwPMDueHours, which lists active hour-based maintenance on
' Equipment assets whose recorded hours have reached the next interval. Drop_Object runs first,
' and the script is returned unexecuted.
Imports System.Text
Imports BriveNia.Utils
Imports BriveNia.MiroRia

Public Class vwPMDueHours
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwPMDueHours", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lSql As New StringBuilder

        Drop_Object()

        lSql.AppendLine("CREATE VIEW [dbo].[vwPMDueHours] AS")
        lSql.AppendLine("SELECT dbo.tblAssetPM.Id AS PMID, dbo.tblAssets.AssetID, dbo.tblAssetPM.PMAssigned")
        lSql.AppendLine("FROM dbo.tblAssets INNER JOIN dbo.tblAssetPM ON dbo.tblAssets.AssetID = dbo.tblAssetPM.AssetID ")
        lSql.AppendLine("    INNER JOIN dbo.tblAssetMileageHrs ON dbo.tblAssets.AssetID = dbo.tblAssetMileageHrs.AssetID ")
        ' An asset can have several hour readings, and each reading at or above PMNextInterval
        ' matches. For example, interval 500 with readings 450, 510 and 520 matches twice, and the
        ' GROUP BY below folds those into one row per PM.
        lSql.AppendLine("        AND dbo.tblAssetPM.PMNextInterval <= dbo.tblAssetMileageHrs.MHours")
        lSql.AppendLine("WHERE dbo.tblAssets.AType = 'Equipment' AND dbo.tblAssetPM.PMPeriod = 'Hours' AND dbo.tblAssetPM.PMStatus = 'Active'")
        lSql.AppendLine("GROUP BY dbo.tblAssetPM.Id, dbo.tblAssets.AssetID, dbo.tblAssetPM.PMAssigned")

        Return lSql.ToString

    End Function

End Class
