''' <summary>
''' Generates the CREATE PROCEDURE script for uspGetCorrespondences, which lists one customer's
''' correspondence rows with the assigned user's initials, optionally filtered by type and sorted by
''' a chosen key. Create_Table_Sql checks the version, calls Drop_Object, and returns the T-SQL
''' built line by line. Below 1.0.198 it calls nothing and returns an empty string.
''' </summary>
Public Class uspGetCorrespondences
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetCorrespondences", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        ' Version compares each component as a number, so "1.0.1000" passes the 1.0.198 gate where
        ' a string compare would not. A malformed version string makes the constructor throw.
        Dim checkVer As New Version(pCheckVerision)

        If checkVer >= New Version("1.0.198") Then
            Drop_Object()
            strSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            strSql.AppendLine("CREATE PROCEDURE [dbo].[uspGetCorrespondences](@customerid uniqueidentifier, @typeid int, @orderby nvarchar(5))")
            strSql.AppendLine("AS")
            strSql.AppendLine("")
            strSql.AppendLine("SET NOCOUNT ON")
            strSql.AppendLine("")
            strSql.AppendLine("DECLARE @script nvarchar(max), @sqlwhere nvarchar(255), @sqlorderby nvarchar(50), @crlf nvarchar(2)")
            ' XDueDate Desc stays the order when @orderby matches none of 'Type', 'Date' or
            ' 'Desc', for example when it is NULL or empty.
            strSql.AppendLine("SELECT @crlf = CHAR(13) + CHAR(10), @sqlorderby = 'XDueDate Desc'")
            strSql.AppendLine("")
            strSql.AppendLine("SELECT @sqlwhere = 'CustomerId = ''' + dbo.fnAccessGuidStr(@customerid) + ''''")
            strSql.AppendLine("")
            ' A @typeid of 0 means every type. Any other value appends an XType equality, for
            ' example 3 gives " AND c.XType = 3".
            strSql.AppendLine("IF @typeid <> 0")
            strSql.AppendLine("	SET @sqlwhere = @sqlwhere + ' AND c.XType = ' + CONVERT(nvarchar(2), @typeid)")
            strSql.AppendLine("	")
            strSql.AppendLine("IF @orderby = 'Type'")
            strSql.AppendLine("	SET @sqlorderby = 'XType Asc, XDueDate Desc'")
            strSql.AppendLine("IF @orderby = 'Date' ")
            strSql.AppendLine("	SET @sqlorderby = 'XDueDate Desc'")
            strSql.AppendLine("IF @orderby = 'Desc' ")
            strSql.AppendLine("	SET @sqlorderby = 'XDescription ASC, XDueDate Desc'")
            strSql.AppendLine("")
            strSql.AppendLine("set @script = ")
            ' @crlf ends each fragment so the assembled statement spans separate lines. The LEFT
            ' OUTER JOIN keeps correspondences with no matching user, and their UInitial comes
            ' back NULL.
            strSql.AppendLine("N'SELECT dbo.fnCorrespondenceTypeIconText(c.XType) AS TypeIconText, c.Id, c.CustomerId, c.XType, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes, u.UInitial' + @crlf")
            strSql.AppendLine("+ N'FROM tblCorrespondence AS c LEFT OUTER JOIN' + @crlf")
            strSql.AppendLine("+ N'	 tblUser AS u ON c.XAssignedTo = u.UserId' + @crlf")
            strSql.AppendLine("+ N'WHERE ' + @sqlwhere + @crlf")
            strSql.AppendLine("+ N'ORDER BY ' + @sqlorderby + @crlf")
            strSql.AppendLine("exec sp_executesql @script")
        End If

        Return strSql.ToString
    End Function

End Class
