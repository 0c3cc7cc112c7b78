''' <summary>
''' Defines a view of item-list FullName values, leaving out rows whose ListType is 4.
''' </summary>
Public Class vwListItems
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwListItems", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        Drop_Object()

        sql.AppendLine("CREATE VIEW [dbo].[vwListItems] AS")
        sql.AppendLine("SELECT FullName")
        sql.AppendLine("FROM dbo.tblItemList")
        sql.AppendLine("WHERE (ListType <> 4)")
        ' GROUP BY with no aggregate acts as DISTINCT, so a FullName shared by several rows
        ' appears once.
        sql.AppendLine("GROUP BY FullName")

        Return sql.ToString()
    End Function

End Class
