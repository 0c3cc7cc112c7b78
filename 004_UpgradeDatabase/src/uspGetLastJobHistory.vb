''' <summary>
''' Generates the script for uspGetLastJobHistory, which returns at most one row for a customer: the
''' most recent history entry with its completing user, effective date and total production time
''' string. At 1.0.150 or later Create_Table_Sql calls Drop_Object and returns the text with a
''' header comment. Below that version it returns an empty string.
''' </summary>
Public Class uspGetLastJobHistory
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetLastJobHistory", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Dim checkVer As New Version(pCheckVerision)

        If checkVer >= New Version("1.0.150") Then
            Drop_Object()
            strSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            strSql.AppendLine("CREATE Procedure [dbo].[uspGetLastJobHistory](@CustomerID uniqueidentifier)")
            strSql.AppendLine("As")
            ' The table variable fixes the result column names and types. It receives at most one
            ' row from TOP (1), so the final SELECT returns zero or one row.
            strSql.AppendLine("declare @Temp TABLE(")
            strSql.AppendLine("	[HistoryId] [uniqueidentifier] NOT NULL,")
            strSql.AppendLine("	[CompleteUser] [nvarchar](50) NULL,")
            strSql.AppendLine("	[CompleteDate] [datetime] NULL,")
            strSql.AppendLine("	[TotalProductionTime] [nvarchar](50) NULL)")
            strSql.AppendLine("")
            strSql.AppendLine("set nocount on")
            strSql.AppendLine("insert into @Temp")
            ' COALESCE falls back to ScheduledStart when CompleteDate is NULL, and the same
            ' expression drives the ORDER BY. An uncompleted job with a later scheduled start
            ' therefore outranks an earlier completed one.
            strSql.AppendLine("	SELECT     TOP (1) tblHistory.HistoryId, tblHistory.CompleteUser, COALESCE (tblHistory.CompleteDate, tblHistory.ScheduledStart) AS CompleteDate, ")
            strSql.AppendLine("						  vwTimestampTotal.TotalString AS TotalProductionTime")
            strSql.AppendLine("	FROM         tblHistory LEFT OUTER JOIN")
            strSql.AppendLine("						  vwTimestampTotal ON tblHistory.HistoryId = vwTimestampTotal.HistoryId")
            ' A history qualifies only if a view row has TimestampEventId 4, or if the LEFT JOIN
            ' found no view row at all. A history whose view rows all carry other event ids is
            ' excluded.
            strSql.AppendLine("	WHERE     (tblHistory.CustomerId = @CustomerID AND vwTimestampTotal.TimestampEventId = 4) OR")
            strSql.AppendLine("			  (tblHistory.CustomerId = @CustomerID AND vwTimestampTotal.TimestampEventId Is Null)")
            strSql.AppendLine("	ORDER BY COALESCE (tblHistory.CompleteDate, tblHistory.ScheduledStart) DESC")
            strSql.AppendLine("")
            strSql.AppendLine("Select * from @Temp")
        End If

        Return strSql.ToString
    End Function

End Class
