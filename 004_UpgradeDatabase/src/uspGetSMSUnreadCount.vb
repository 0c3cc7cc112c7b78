''' <summary>
''' Generates the script for uspGetSMSUnreadCount, which builds one summary row per SMS number:
''' latest message text, a display name and a count of unreviewed inbound messages, then filters and
''' sorts the rows. The procedure fills a table variable in stages. It inserts from a ranked CTE,
''' resolves the name from customers and then users, adds the counts, and selects. From 1.0.201
''' Create_Table_Sql calls Drop_Object and returns the text; earlier versions get an empty string.
''' </summary>
Public Class uspGetSMSUnreadCount
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetSMSUnreadCount", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Dim checkVer As New Version(pCheckVerision)

        If checkVer >= New Version("1.0.201") Then
            Drop_Object()
            strSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            strSql.AppendLine("CREATE PROCEDURE [dbo].[uspGetSMSUnreadCount](@SortBy int, @DispositionChangedBy int, @DateFilter int)")
            strSql.AppendLine("AS")
            strSql.AppendLine("")
            strSql.AppendLine("SET NOCOUNT ON")
            strSql.AppendLine("")
            strSql.AppendLine("DECLARE @UnreadTable TABLE")
            strSql.AppendLine("(")
            strSql.AppendLine("	SMSNumber char(14),")
            strSql.AppendLine("	CName nvarchar(255),")
            strSql.AppendLine("	DateUpdated datetime,")
            strSql.AppendLine("	LastMessageReceived nvarchar(4000),")
            strSql.AppendLine("	DispositionChangedBy int,")
            strSql.AppendLine("	UnreadMessages int")
            strSql.AppendLine(")")
            strSql.AppendLine("")
            strSql.AppendLine(";WITH cte as")
            strSql.AppendLine("(")
            strSql.AppendLine("    SELECT SMSNumber, DateUpdated, Body, DispositionChangedBy, Direction,")
            ' ROW_NUMBER restarts for each SMSNumber with the newest DateSent first, and RowNum =
            ' 1 below keeps one row per number. The WHERE filters apply before numbering, so the
            ' kept row is the newest undispositioned message in the date window. For example, with
            ' rows sent at 09:00 and 10:00, the 10:00 row wins.
            strSql.AppendLine("           ROW_NUMBER() OVER(PARTITION BY SMSNumber ORDER BY DateSent DESC) as RowNum")
            strSql.AppendLine("    FROM tblMessage")
            strSql.AppendLine("    WHERE Disposition is null")
            ' @DateFilter 0 takes all dates, 1 the last 30 days and 2 the last 7 days, measured on
            ' DateUpdated. Any other value matches no rows, which leaves the result empty.
            strSql.AppendLine("    AND (@DateFilter = 0 ")
            strSql.AppendLine("         OR (@DateFilter = 1 AND DateUpdated >= DATEADD(day, -30, GETDATE()))")
            strSql.AppendLine("         OR (@DateFilter = 2 AND DateUpdated >= DATEADD(day, -7, GETDATE())))")
            strSql.AppendLine(")")
            strSql.AppendLine("INSERT INTO @UnreadTable (SMSNumber, DateUpdated, LastMessageReceived, DispositionChangedBy)")
            ' When Direction is 0, the body is prefixed with the initials of the
            ' DispositionChangedBy user, for example "AB: text". Other directions keep the bare
            ' body.
            strSql.AppendLine("SELECT SMSNumber, DateUpdated, CASE WHEN Direction = 0 THEN u.UInitial + ': ' + Body ELSE Body END, DispositionChangedBy")
            strSql.AppendLine("FROM cte LEFT OUTER JOIN tblUser u ON cte.DispositionChangedBy = u.UserId")
            strSql.AppendLine("WHERE cte.RowNum = 1")
            strSql.AppendLine("")
            strSql.AppendLine("--Get job name")
            strSql.AppendLine("UPDATE @UnreadTable")
            strSql.AppendLine("SET CName = c.CName")
            strSql.AppendLine("FROM @UnreadTable u INNER JOIN ")
            ' MIN picks the alphabetically first CName when several customers share a number. This
            ' gives exactly one value per SMSNumber for the UPDATE join.
            strSql.AppendLine("	(SELECT u.SMSNumber, MIN(c.CName) AS CName")
            strSql.AppendLine("	 FROM @UnreadTable u INNER JOIN")
            strSql.AppendLine("	      tblCustomer c ON u.SMSNumber = c.SMSNumber")
            strSql.AppendLine("	 GROUP BY u.SMSNumber) AS c ON u.SMSNumber = c.SMSNumber")
            strSql.AppendLine("")
            strSql.AppendLine("--Get employee's name")
            strSql.AppendLine("UPDATE @UnreadTable")
            strSql.AppendLine("SET CName = c.CName")
            strSql.AppendLine("FROM @UnreadTable u INNER JOIN ")
            strSql.AppendLine("	(SELECT u.SMSNumber, MIN(c.UInitial) AS CName")
            strSql.AppendLine("	 FROM @UnreadTable u INNER JOIN")
            strSql.AppendLine("	      tblUser c ON u.SMSNumber = c.USMSNumber")
            strSql.AppendLine("	 GROUP BY u.SMSNumber) AS c ON u.SMSNumber = c.SMSNumber")
            ' Only rows still without a customer name fall back to a user's initials, so a
            ' customer match takes precedence over a user match.
            strSql.AppendLine("WHERE u.CName IS NULL")
            strSql.AppendLine("")
            strSql.AppendLine("UPDATE @UnreadTable")
            strSql.AppendLine("SET UnreadMessages = c.UnreadMessages")
            strSql.AppendLine("FROM @UnreadTable u INNER JOIN ")
            ' The count covers every row for the number with Reviewed 0 and Direction 1 across
            ' tblMessage; the Disposition and date filters do not apply. Numbers with no such rows
            ' keep UnreadMessages NULL, which sorts last under DESC.
            strSql.AppendLine("	(SELECT SMSNumber, COUNT(Id) AS UnreadMessages")
            strSql.AppendLine("     FROM tblMessage ")
            strSql.AppendLine("     WHERE (Reviewed = 0) AND (Direction = 1)")
            strSql.AppendLine("     GROUP BY SMSNumber) AS c ON u.SMSNumber = c.SMSNumber")
            strSql.AppendLine("")
            ' A NULL @DispositionChangedBy returns every row. A value keeps only rows whose latest
            ' message has that DispositionChangedBy. @SortBy 0 orders by DateUpdated; any other
            ' value orders by unread count, then DateUpdated.
            strSql.AppendLine("IF @DispositionChangedBy IS NULL")
            strSql.AppendLine("	IF @SortBy = 0")
            strSql.AppendLine("		SELECT * FROM @UnreadTable ORDER BY DateUpdated DESC")
            strSql.AppendLine("	ELSE")
            strSql.AppendLine("		SELECT * FROM @UnreadTable ORDER BY UnreadMessages DESC, DateUpdated DESC")
            strSql.AppendLine("ELSE")
            strSql.AppendLine("	IF @SortBy = 0")
            strSql.AppendLine("		SELECT * FROM @UnreadTable WHERE DispositionChangedBy = @DispositionChangedBy ORDER BY DateUpdated DESC")
            strSql.AppendLine("	ELSE")
            strSql.AppendLine("		SELECT * FROM @UnreadTable WHERE DispositionChangedBy = @DispositionChangedBy ORDER BY UnreadMessages DESC, DateUpdated DESC")
        End If

        Return strSql.ToString
    End Function

End Class
