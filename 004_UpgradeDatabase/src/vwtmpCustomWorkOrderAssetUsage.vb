''' <summary>
''' Builds a view that pairs each row of vwtmpCustomWorkOrders with the tblAssetUsage rows of the
''' same customer and the asset each usage refers to. The FirstOf aliases name the usage and asset
''' columns, and CustomerId and SchedDate carry the work-order keys. vwtmpCustomWorkOrderAssets
''' selects from this view, so this one must exist before that one is created.
''' </summary>
Public Class vwtmpCustomWorkOrderAssetUsage
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpCustomWorkOrderAssetUsage", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwtmpCustomWorkOrderAssetUsage] ")
        b.AppendLine("as")
        ' DISTINCT removes only rows that agree in every selected column, including CListID and
        ' SchedDate.
        b.AppendLine("	SELECT distinct au.Id AS UCounter, tmp.CListID, au.AssetId, a.AName AS FirstOfAssetID, au.ULocation AS FirstOfULocation, ")
        b.AppendLine("           au.UServiced AS FirstOfUServiced, ")
        b.AppendLine("          au.AUUDF1 AS FirstOfAUUDF1, au.AUUDF2 AS FirstOfAUUDF2, au.AUUDF3 AS FirstOfAUUDF3, ")
        b.AppendLine("          au.AUUDF4 AS FirstOfAUUDF4, au.AUUDF5 AS FirstOfAUUDF5, au.AUUDF6 AS FirstOfAUUDF6, ")
        b.AppendLine("          au.AUUDF7 AS FirstOfAUUDF7, au.AUUDF8 AS FirstOfAUUDF8, au.AUUDF9 AS FirstOfAUUDF9, ")
        b.AppendLine("          au.AUUDF10 AS FirstOfAUUDF10, au.AUUDF11 AS FirstOfAUUDF11, au.AUUDF12 AS FirstOfAUUDF12,tmp.CustomerId,tmp.SchedDate  ")
        ' The inner joins drop usage rows whose AssetId has no tblAssets row and customers with no
        ' usage rows.
        b.AppendLine("        FROM (vwtmpCustomWorkOrders AS tmp INNER JOIN tblAssetUsage AS au ON tmp.CustomerId = au.CustomerId) ")
        b.AppendLine("          INNER JOIN tblAssets AS a ON au.AssetId = a.AssetId ")
        Return b.ToString()
    End Function
End Class
