''' <summary>
''' Builds a view that returns every tblAssets column for each row of
''' vwtmpCustomWorkOrderAssetUsage, plus that row's CustomerID and SchedDate. With no DISTINCT, an
''' asset in several usage rows appears once per usage row.
''' </summary>
Public Class vwtmpCustomWorkOrderAssets
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpCustomWorkOrderAssets", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwtmpCustomWorkOrderAssets] ")
        b.AppendLine("as")
        ' a.* is expanded when the view is created, so columns added to tblAssets later appear
        ' only after a rebuild.
        b.AppendLine(" SELECT  a.*,tmp.CustomerID,tmp.SchedDate ")
        b.AppendLine("        FROM vwtmpCustomWorkOrderAssetUsage AS tmp  JOIN tblAssets AS a ON tmp.AssetId = a.AssetId")
        Return b.ToString()
    End Function
End Class
