''' <summary>
''' Builds the SQL script that creates a stored procedure returning the distinct job ids with time
''' activity or scheduling in a date range. The script is produced only when the checked version is
''' 1.0.141 or later. Inside the script, five queries fill a table variable with ids from
''' timestamps, unstamped scheduled jobs, custom dates and history. A final grouping then returns
''' each id once.
''' </summary>
Public Class uspGetTimeSheetsJobIds
    Inherits TableBase

    ''' <summary>
    ''' Passes the procedure name and both databases to the base, then flags the object as a
    ''' procedure.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetTimeSheetsJobIds", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' System.Version compares numerically by component, so "1.0.99" is below "1.0.141" even
        ' though it sorts higher as text. A string that is not valid version text makes the
        ' constructor throw.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.141") Then
            ' Runs only on the branch that produces a script, before the text is built.
            Drop_Object()
            ' The header embeds the current time and the checked version, so two calls never give
            ' identical text.
            sb.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            ' Both parameters default to null, and BETWEEN with a null bound matches nothing, so
            ' every insert below adds no rows unless both dates are supplied.
            sb.AppendLine("CREATE PROCEDURE [dbo].[uspGetTimeSheetsJobIds](@StartDate datetime = null, @EndDate datetime = null)")
            sb.AppendLine("AS")
            ' Each query may add the same id many times, for example one row per matching
            ' timestamp. Duplicates are removed only by the final GROUP BY.
            sb.AppendLine("DECLARE @temp table(")
            sb.AppendLine("    JobId uniqueidentifier null")
            sb.AppendLine(")")
            sb.AppendLine("")
            sb.AppendLine("SET NOCOUNT ON")
            sb.AppendLine("")
            sb.AppendLine("--Timestamps with matching job record that do not have both start and end timestamps")
            sb.AppendLine("INSERT INTO @temp")
            sb.AppendLine("SELECT     tblCustomer.CustomerId AS JobId")
            sb.AppendLine("FROM         tblCustomer INNER JOIN")
            sb.AppendLine("					  tblTimeStamps ON tblCustomer.CustomerId = tblTimeStamps.CustomerId INNER JOIN")
            sb.AppendLine("					  tblTimeStampEvents ON tblTimeStamps.TimeStampEventId = tblTimeStampEvents.Id INNER JOIN")
            sb.AppendLine("					  tblUser ON tblTimeStamps.EmployeeId = tblUser.UserId ")
            ' BETWEEN includes both ends. The OR lets a timestamp count when only its start or
            ' only its end falls in the range.
            sb.AppendLine("WHERE		 (tblTimeStamps.StartTime Between @StartDate AND @EndDate) OR (tblTimeStamps.EndTime Between @StartDate AND @EndDate)")
            sb.AppendLine("--Job records that do not timestamps")
            sb.AppendLine("INSERT INTO @temp")
            sb.AppendLine("SELECT     tblCustomer.CustomerId AS JobId")
            sb.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
            sb.AppendLine("					  tblTimeStamps ON tblCustomer.CustomerId = tblTimeStamps.CustomerId INNER JOIN")
            sb.AppendLine("					  tblUser ON tblCustomer.SchedUserId = tblUser.UserId ")
            ' The left join plus the null test keeps only jobs with no timestamp row, limited here
            ' to status 1, active -1 and not deleted.
            sb.AppendLine("WHERE		 (tblTimeStamps.Id IS NULL) AND (SchedDate BETWEEN @StartDate AND @EndDate) AND (tblCustomer.CJobStatus = 1) AND (tblCustomer.CIsActive = -1) AND (tblCustomer.Deleted = 0)")
            sb.AppendLine("--Timestamps with matching job custom date record that do not have both start and end timestamps")
            sb.AppendLine("INSERT INTO @temp")
            sb.AppendLine("SELECT     tblCustomer.CustomerId AS JobId")
            sb.AppendLine("FROM         tblCustomer INNER JOIN")
            sb.AppendLine("					  tblJobCustomDates ON tblCustomer.CustomerId = tblJobCustomDates.CustomerId INNER JOIN ")
            sb.AppendLine("					  tblTimeStamps ON tblJobCustomDates.Id = tblTimeStamps.CustomDateId INNER JOIN")
            sb.AppendLine("					  tblTimeStampEvents ON tblTimeStamps.TimeStampEventId = tblTimeStampEvents.Id INNER JOIN")
            sb.AppendLine("					  tblUser ON tblTimeStamps.EmployeeId = tblUser.UserId ")
            sb.AppendLine("WHERE		 (tblTimeStamps.StartTime Between @StartDate AND @EndDate) OR (tblTimeStamps.EndTime Between @StartDate AND @EndDate)")
            sb.AppendLine("--Job custom date records that do not timestamps")
            sb.AppendLine("INSERT INTO @temp")
            sb.AppendLine("SELECT     tblCustomer.CustomerId AS JobId")
            sb.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
            sb.AppendLine("					  tblJobCustomDates ON tblCustomer.CustomerId = tblJobCustomDates.CustomerId LEFT OUTER JOIN ")
            sb.AppendLine("					  tblTimeStamps ON tblJobCustomDates.Id = tblTimeStamps.CustomDateId INNER JOIN")
            sb.AppendLine("					  tblUser ON tblJobCustomDates.CustomUserId = tblUser.UserId ")
            ' Same pattern as the scheduled-job query, but keyed on custom date rows that have no
            ' timestamp.
            sb.AppendLine("WHERE		 (tblTimeStamps.Id IS NULL) AND (CustomDate BETWEEN @StartDate AND @EndDate) AND (tblCustomer.CJobStatus = 1) AND (tblCustomer.CIsActive = -1) AND (tblCustomer.Deleted = 0)")
            sb.AppendLine("--Timestamps with matching history record that do not have both start and end timestamps")
            sb.AppendLine("INSERT INTO @temp")
            ' History rows are mapped back to their customer id so they merge with the job ids
            ' above.
            sb.AppendLine("SELECT     tblHistory.CustomerId AS JobId")
            sb.AppendLine("FROM         tblHistory INNER JOIN")
            sb.AppendLine("					  tblTimeStamps ON tblHistory.HistoryId = tblTimeStamps.HistoryId INNER JOIN")
            sb.AppendLine("					  tblTimeStampEvents ON tblTimeStamps.TimeStampEventId = tblTimeStampEvents.Id INNER JOIN")
            sb.AppendLine("					  tblUser ON tblTimeStamps.EmployeeId = tblUser.UserId ")
            sb.AppendLine("WHERE		 (tblTimeStamps.StartTime Between @StartDate AND @EndDate) OR (tblTimeStamps.EndTime Between @StartDate AND @EndDate)")
            sb.AppendLine("")
            ' Collapses the duplicates gathered in the table variable.
            sb.AppendLine("SELECT JobId FROM @temp GROUP BY JobId")
        End If

        ' Returns an empty string when the version is below 1.0.141.
        Return sb.ToString

    End Function

End Class
