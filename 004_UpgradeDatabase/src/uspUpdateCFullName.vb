' Builds the T-SQL for a stored procedure that recomputes the colon-separated CFullName path of
' one customer in tblCustomer and then of every customer below it. Create_Table_Sql calls
' Drop_Object and emits the script only for version 1.0.193 or later; lower versions get an empty
' string.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class uspUpdateCFullName
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspUpdateCFullName", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.193") Then
            Drop_Object()
            ' The header embeds Date.Now, so two scripts generated for the same version differ in
            ' this line.
            sb.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("Create procedure [dbo].[uspUpdateCFullName](@CustomerId uniqueidentifier)")
            sb.AppendLine("as")
            sb.AppendLine("Begin")
            sb.AppendLine(vbTab & "--Get CFullName and update record")
            ' The first recursive CTE walks down from every root customer (ParentId NULL) and
            ' appends each CName to its parent's path. For example, root "A" with child "B" gives
            ' "A:B" at LevelNum 2. The UPDATE then keeps only the row for @CustomerId.
            sb.AppendLine(vbTab & ";WITH cte AS (")
            sb.AppendLine(vbTab & vbTab & "SELECT c1.CustomerId, c1.ParentId, CONVERT(NVARCHAR(4000), c1.CName) AS CFullName, 1 AS LevelNum")
            sb.AppendLine(vbTab & vbTab & "FROM tblCustomer c1")
            sb.AppendLine(vbTab & vbTab & "WHERE c1.ParentId Is Null")
            sb.AppendLine(vbTab & "UNION ALL")
            sb.AppendLine(vbTab & vbTab & "SELECT c2.CustomerId, c2.ParentId, CONVERT(NVARCHAR(4000), cte.CFullName + ':' + c2.CName) AS CFullName, cte.LevelNum + 1")
            sb.AppendLine(vbTab & vbTab & "FROM tblCustomer c2")
            sb.AppendLine(vbTab & vbTab & "INNER JOIN cte ON cte.CustomerId = c2.ParentId")
            sb.AppendLine(vbTab & ")")
            sb.AppendLine(vbTab & "UPDATE tblCustomer")
            sb.AppendLine(vbTab & "SET CFullName = cte.CFullName")
            sb.AppendLine(vbTab & "FROM cte INNER JOIN tblCustomer c ON c.CustomerId = cte.CustomerId")
            ' COALESCE makes a NULL stored CFullName count as different, so it gets filled, while
            ' rows that already hold the computed path are not rewritten.
            sb.AppendLine(vbTab & "WHERE cte.CustomerId = @CustomerId AND COALESCE(c.CFullName, '') <> cte.CFullName")
            sb.AppendLine("")
            sb.AppendLine(vbTab & "--Update CFullName for all child records")
            ' The second CTE starts from the target's stored CFullName, so it must run after the
            ' first UPDATE has written that value. Descendants then get that value plus their own
            ' names.
            sb.AppendLine(vbTab & ";WITH cte AS")
            sb.AppendLine(vbTab & "(")
            sb.AppendLine(vbTab & vbTab & "SELECT c1.CustomerId, c1.ParentId, CFullName")
            sb.AppendLine(vbTab & vbTab & "FROM dbo.tblCustomer c1")
            sb.AppendLine(vbTab & vbTab & "WHERE c1.CustomerId = @CustomerId")
            sb.AppendLine(vbTab & vbTab & "UNION ALL")
            sb.AppendLine(vbTab & vbTab & "SELECT c2.CustomerId, c2.ParentId, cte.CFullName + ':' + c2.CName")
            sb.AppendLine(vbTab & vbTab & "FROM dbo.tblCustomer c2 INNER JOIN cte ON cte.CustomerId = c2.ParentId")
            sb.AppendLine(vbTab & ")")
            sb.AppendLine(vbTab & "UPDATE tblCustomer")
            sb.AppendLine(vbTab & "SET CFullName = cte.CFullName")
            sb.AppendLine(vbTab & "FROM cte INNER JOIN tblCustomer c ON c.CustomerId = cte.CustomerId")
            ' The target row is excluded here because the first statement already set it.
            sb.AppendLine(vbTab & "WHERE cte.CustomerId <> @CustomerId AND COALESCE(c.CFullName, '') <> cte.CFullName")
            sb.AppendLine("End")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
