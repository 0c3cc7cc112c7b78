' Builds the CREATE VIEW script for vwPJProjects on every call. The view returns all tblPJItem
' rows with IType 0, plus IsTemplate, IsActive and CustomerId read from IExtraInfo through
' fnPJNamedValue.
Imports System.Text

Public Class vwPJProjects
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwPJProjects", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim l_sb As New StringBuilder

        Drop_Object()

        l_sb.AppendLine("CREATE VIEW [dbo].[vwPJProjects] AS ")
        l_sb.AppendLine("SELECT * ")
        ' These CASTs fail at query time if the returned text does not convert to bit or
        ' uniqueidentifier.
        l_sb.AppendLine("   ,CAST(dbo.fnPJNamedValue(IExtraInfo, 'ISTEMPLATE', '0') As bit) As [IsTemplate] ")
        l_sb.AppendLine("   ,CAST(dbo.fnPJNamedValue(IExtraInfo, 'ISACTIVE', '1') As bit) As [IsActive] ")
        l_sb.AppendLine("   ,CAST(dbo.fnPJNamedValue(IExtraInfo, 'CUSTOMERID', null) As uniqueidentifier) As [CustomerId] ")
        l_sb.AppendLine("FROM tblPJItem ")
        l_sb.AppendLine("WHERE IType = 0")


        Return l_sb.ToString
    End Function
End Class
