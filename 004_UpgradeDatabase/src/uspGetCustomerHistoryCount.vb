''' <summary>
''' Generates the script for uspGetCustomerHistoryCount, which counts history rows for a customer,
''' optionally limited to one CName. It follows the same version gate, Drop_Object call and
''' empty-string result below 1.0.140 as uspGetCustomerDocumentsCount.
''' </summary>
Public Class uspGetCustomerHistoryCount
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetCustomerHistoryCount", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Dim checkVer As New Version(pCheckVerision)

        If checkVer >= New Version("1.0.140") Then
            Drop_Object()
            strSql.AppendLine("CREATE PROCEDURE [dbo].[uspGetCustomerHistoryCount](@customerid uniqueidentifier, @cname nvarchar(255) = null)")
            strSql.AppendLine("AS")
            strSql.AppendLine("")
            strSql.AppendLine("SET NOCOUNT ON")
            strSql.AppendLine("")
            strSql.AppendLine("DECLARE @sql nvarchar(max)")
            strSql.AppendLine("")
            strSql.AppendLine("SELECT @sql = 'SELECT COUNT(1) ' + ")
            strSql.AppendLine("			  'FROM tblHistory ' +")
            ' A row matches when the id is either its CustomerId or its ParentId, so the count
            ' covers the customer's own rows plus rows whose parent is that customer.
            strSql.AppendLine("			  'WHERE (CustomerId = ''' + dbo.fnAccessGuidStr(@customerid) + ''' OR ParentId = ''' + dbo.fnAccessGuidStr(@customerid) + ''') ' ")
            strSql.AppendLine("			  ")
            strSql.AppendLine("if @cname Is Not Null")
            ' The trailing space at the end of the WHERE text above keeps "AND" separated from it.
            ' @cname is bound through sp_executesql, not concatenated.
            strSql.AppendLine("	SELECT @sql = @sql + 'AND (CName = @cname)'")
            strSql.AppendLine("")
            strSql.AppendLine("EXEC sp_executesql @sql, N'@cname nvarchar(255)', @cname = @cname")
            strSql.AppendLine("")
        End If

        Return strSql.ToString
    End Function

End Class
