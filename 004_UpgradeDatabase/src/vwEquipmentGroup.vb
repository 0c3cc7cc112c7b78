''' <summary>
''' Defines a view that expands the equipment group tree from its root groups down, giving each
''' group a colon-joined path from its root and its depth. Example: root Building with child Floor1
''' gives FullName Building:Floor1 at LevelNum 2. The SQL is produced only for version 1.0.155 or
''' later.
''' </summary>
Public Class vwEquipmentGroup
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwEquipmentGroup", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version(1, 0, 155) Then
            Drop_Object()
            b.AppendLine("CREATE VIEW [dbo].[vwEquipmentGroup] AS")
            b.AppendLine("WITH CTE AS (")
            ' Both parts convert FullName to NVARCHAR(255) because a recursive CTE needs matching
            ' column types; longer paths are cut to 255 characters.
            b.AppendLine(vbTab & "SELECT Id, ParentId, CustomerId, GroupName, CONVERT(NVARCHAR(255), GroupName) AS FullName, IsActive, 1 AS LevelNum")
            b.AppendLine(vbTab & "FROM tblEquipmentGroup")
            b.AppendLine(vbTab & "WHERE ParentId Is Null")
            b.AppendLine("UNION ALL")
            b.AppendLine(vbTab & "SELECT g.Id, g.ParentId, g.CustomerId, g.GroupName, CONVERT(NVARCHAR(255), c.FullName + ':' + g.GroupName) AS FullName, g.IsActive, c.LevelNum + 1")
            b.AppendLine(vbTab & "FROM tblEquipmentGroup g")
            b.AppendLine(vbTab & "INNER JOIN CTE c ON c.Id = g.ParentId")
            b.AppendLine(")")
            b.AppendLine("SELECT Id, ParentId, CustomerId, GroupName, FullName, IsActive, LevelNum")
            b.AppendLine("FROM CTE;")
            b.AppendLine("")
        End If
        Return b.ToString
    End Function
End Class
