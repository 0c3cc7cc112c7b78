Public Class uspGetCustomerDocuments
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetCustomerDocuments", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Dim checkVer As New Version(pCheckVerision)

        If checkVer >= New Version("1.0.148") Then
            Drop_Object()
            strSql.AppendLine("CREATE PROCEDURE [dbo].[uspGetCustomerDocuments](@customerid uniqueidentifier, @startRowIndex int, @maximumRows int, @cname nvarchar(255) = null, @orderBy nvarchar(4000) = null)")
            strSql.AppendLine("AS")
            strSql.AppendLine("")
            strSql.AppendLine("SET NOCOUNT ON")
            strSql.AppendLine("")
            strSql.AppendLine("DECLARE @sql nvarchar(max)")
            strSql.AppendLine("DECLARE @maxRow int")
            strSql.AppendLine("SET @maxRow = (@startRowIndex + @maximumRows) - 1")
            strSql.AppendLine("SET @orderBy = COALESCE(@orderBy, 'i.Id')")
            strSql.AppendLine("IF REPLACE(REPLACE(@orderBy, '[', ''), ']', '') LIKE '%[^a-zA-Z0-9_., ]%'")
            strSql.AppendLine("BEGIN")
            strSql.AppendLine("	RAISERROR('Invalid sort expression.', 16, 1)")
            strSql.AppendLine("	RETURN")
            strSql.AppendLine("END")
            strSql.AppendLine("")
            strSql.AppendLine("SET ROWCOUNT @maximumRows")
            strSql.AppendLine(" ")
            strSql.AppendLine("SELECT @sql = ';WITH [Documents Ordered By RowId] AS ' + ")
            strSql.AppendLine("			  '(SELECT TOP(' + CONVERT(varchar(10), @maxRow) + ') (ROW_NUMBER() OVER (ORDER BY ' + @orderBy + ')) AS RowId, i.Id ' + ")
            strSql.AppendLine("			  ' FROM tblCustomer AS c INNER JOIN raldaVia_Image AS i ON c.CustomerId = i.CustomerId ' + ")
            strSql.AppendLine("			  ' WHERE (c.ParentId = ''' + dbo.fnAccessGuidStr(@customerid) + ''') AND (i.PDFFile IS NOT Null) AND ' + ")
            strSql.AppendLine("			  '(CHARINDEX('':'', i.PDFFile) = 0) AND (CHARINDEX(''\'', i.PDFFile) = 0) ' ")
            strSql.AppendLine("			  ")
            strSql.AppendLine("if @cname Is Not Null")
            strSql.AppendLine("	SELECT @sql = @sql + 'AND (c.CName = @cname) ' ")
            strSql.AppendLine("	")
            strSql.AppendLine("SELECT @sql = @sql + ' ORDER BY ' + @orderBy + ')' +")
            strSql.AppendLine("			  ' SELECT [Documents Ordered By RowId].*, i.CustomerId, c.CName, ' + ")
            strSql.AppendLine("			  '   i.TemplateName, i.SchedDate, COALESCE(u.UInitial, ''(N/A)'') As UInitial, ' + ")
            strSql.AppendLine("			  '   dbo.fnFormatTimeToDateTime(c.SchedStart) AS [Start], dbo.fnFormatTimeToDateTime(c.SchedEnd) AS [End], ' + ")
            strSql.AppendLine("			  '   i.ActivityTimestamp, i.PDFFile, i.SignedBy, c.CListID ' + ")
            strSql.AppendLine("			  ' FROM [Documents Ordered By RowId] INNER JOIN ' + ")
            strSql.AppendLine("			  '   raldaVia_Image AS i ON [Documents Ordered By RowId].Id = i.Id LEFT JOIN ' + ")
            strSql.AppendLine("			  '   tblCustomer AS c ON i.CustomerId = c.CustomerId LEFT JOIN ' + ")
            strSql.AppendLine("			  '   tblUser AS u ON i.UserId = u.UserId ' + ")
            strSql.AppendLine("			  ' WHERE (RowId >= ' + CONVERT(varchar(10), @startRowIndex) + ') ' + ")
            strSql.AppendLine("			  ' ORDER BY RowId'")
            strSql.AppendLine("")
            strSql.AppendLine("EXEC sp_executesql @sql, N'@cname nvarchar(255)', @cname = @cname")
            strSql.AppendLine("")
            strSql.AppendLine("SET ROWCOUNT 0")
        End If

        Return strSql.ToString
    End Function

End Class
