' Builds the CREATE script for uspSchedAssets, which returns asset IDs and names ordered by name.
' Either all assets are returned, or only those whose IDs appear in a comma-separated list.
Imports SSSQL
Imports SSMsgBox

Public Class uspSchedAssets
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspSchedAssets", pSource, pTarget)
        Me.IsProc = True
    End Sub
    ''' <summary>
    ''' Drop_Object is called unconditionally, with no version check.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
        b.AppendLine("Create procedure [dbo].[uspSchedAssets](@AssetIDs nvarchar(max) = null)")
        b.AppendLine("as")
        ' Both a null and an empty @AssetIDs return every asset.
        b.AppendLine("if @AssetIDs is null or len(@AssetIDs) = 0")
        b.AppendLine("	SELECT AssetID, AName FROM tblAssets")
        b.AppendLine("           ORDER BY AName;")
        b.AppendLine("else")
        b.AppendLine("begin")
        b.AppendLine("	Declare @T Table(id uniqueidentifier)")
        ' Each element must convert to uniqueidentifier, and IDs with no matching asset are
        ' ignored.
        b.AppendLine("	insert into @T Select convert(uniqueidentifier,txt_value) from dbo.fnParseText2Table(@AssetIDs,',')")
        b.AppendLine("	SELECT AssetID, AName FROM tblAssets")
        b.AppendLine("		where AssetID in (Select id from @T)")
        b.AppendLine("           ORDER BY AName;")
        b.AppendLine("end          ")


        Return b.ToString
    End Function

End Class
