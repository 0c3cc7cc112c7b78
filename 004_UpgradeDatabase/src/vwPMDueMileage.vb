' Builds the CREATE VIEW script for vwPMDueMileage, which lists active mileage-based maintenance
' on Vehicle assets whose recorded ending mileage has reached the next interval. Drop_Object runs
' first, and the script is returned unexecuted.
Imports System.Text
Imports BriveNia.Utils
Imports BriveNia.MiroRia

Public Class vwPMDueMileage
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwPMDueMileage", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lSql As New StringBuilder

        Drop_Object()

        lSql.AppendLine("CREATE VIEW [dbo].[vwPMDueMileage] AS")
        lSql.AppendLine("SELECT dbo.tblAssetPM.Id AS PMID, dbo.tblAssets.AssetID, dbo.tblAssetPM.PMAssigned")
        lSql.AppendLine("FROM dbo.tblAssets INNER JOIN dbo.tblAssetPM ON dbo.tblAssets.AssetID = dbo.tblAssetPM.AssetID ")
        lSql.AppendLine("    INNER JOIN dbo.tblAssetMileageHrs ON dbo.tblAssets.AssetID = dbo.tblAssetMileageHrs.AssetID ")
        ' Each reading whose MEnd is at or past PMNextInterval joins once. For example, interval
        ' 30000 with readings ending at 29000, 30500 and 31000 gives two matches, which the GROUP
        ' BY reduces to one row per PM.
        lSql.AppendLine("        AND dbo.tblAssetPM.PMNextInterval <= dbo.tblAssetMileageHrs.MEnd")
        lSql.AppendLine("WHERE dbo.tblAssets.AType = 'Vehicle' AND dbo.tblAssetPM.PMPeriod = 'Miles' AND dbo.tblAssetPM.PMStatus = 'Active'")
        lSql.AppendLine("GROUP BY dbo.tblAssetPM.Id, dbo.tblAssets.AssetID, dbo.tblAssetPM.PMAssigned")

        Return lSql.ToString

    End Function

End Class
