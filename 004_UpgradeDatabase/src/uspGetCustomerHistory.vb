Public Class uspGetCustomerHistory
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetCustomerHistory", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Dim checkVer As New Version(pCheckVerision)

        If checkVer >= New Version("1.0.154") Then
            Drop_Object()
            strSql.AppendLine("CREATE PROCEDURE [dbo].[uspGetCustomerHistory](@customerid uniqueidentifier, @startRowIndex int, @maximumRows int, @cname nvarchar(255) = null, @orderBy nvarchar(4000) = null)")
            strSql.AppendLine("AS")
            strSql.AppendLine("")
            strSql.AppendLine("SET NOCOUNT ON")
            strSql.AppendLine("")
            strSql.AppendLine("DECLARE @sql nvarchar(max)")
            strSql.AppendLine("DECLARE @maxRow int")
            strSql.AppendLine("SET @maxRow = (@startRowIndex + @maximumRows) - 1")
            strSql.AppendLine("")
            strSql.AppendLine("SET ROWCOUNT @maximumRows")
            strSql.AppendLine("")
            strSql.AppendLine("SELECT @sql = ';WITH [History Ordered By RowId] AS ' +")
            strSql.AppendLine("			  '(SELECT TOP(' + CONVERT(varchar(10), @maxRow) + ') (ROW_NUMBER() OVER (ORDER BY ' + @orderBy + ')) AS RowId, HistoryId ' + ")
            strSql.AppendLine("			  ' FROM tblHistory ' + ")
            strSql.AppendLine("			  ' WHERE (CustomerId = ''' + dbo.fnAccessGuidStr(@customerid) + ''' OR ParentId = ''' + dbo.fnAccessGuidStr(@customerid) + ''') ' ")
            strSql.AppendLine("			  ")
            strSql.AppendLine("if @cname Is Not Null")
            strSql.AppendLine("	SELECT @sql = @sql + 'AND (CName = @cname)'")
            strSql.AppendLine("	")
            strSql.AppendLine("SELECT @sql = @sql + ' ORDER BY ' + @orderBy + ')' +")
            strSql.AppendLine("			  ' SELECT [History Ordered By RowId].*, h.CustomerId, h.CName, ' + ")
            strSql.AppendLine("			  '   h.ScheduledStart, h.ScheduledEnd, ' + ")
            strSql.AppendLine("			  '   dbo.fnJobStatusToString(h.CJobStatus) AS Status, ' + ")
            strSql.AppendLine("			  '   h.CompleteDate, t.TotalString, ' + ")
            strSql.AppendLine("			  '   h.CompleteUser, h.CJobDesc, h.CJobTypeRef, h.CSalesRepRef, h.CClass, ' + ")
            strSql.AppendLine("			  '   v.Total AS Amount, h.CJobCustPO, h.CJobPO, h.CJobInvoice, h.TxnDate, ' + ")
            strSql.AppendLine("			  '   h.JUDF1, h.JUDF2, h.JUDF3, h.JUDF4, h.JUDF5, h.JUDF6, ' + ")
            strSql.AppendLine("			  '   h.JUDF7, h.JUDF8, h.JUDF9, h.JUDF10, h.JUDF11, h.JUDF12 ' + ")
            strSql.AppendLine("			  ' FROM [History Ordered By RowId] INNER JOIN ' + ")
            strSql.AppendLine("			  '   tblHistory AS h ON [History Ordered By RowId].HistoryId = h.HistoryId LEFT JOIN ' + ")
            strSql.AppendLine("			  '   vwGetHistoryItemTotals AS v ON [History Ordered By RowId].HistoryId = v.HistoryId LEFT JOIN ' + ")
            strSql.AppendLine("			  '   (SELECT HistoryId, TimestampEventId, TotalMins, TotalString FROM vwTimestampTotal WHERE TimestampEventId = 4) AS t ON [History Ordered By RowId].HistoryId = t.HistoryId ' + ")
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
