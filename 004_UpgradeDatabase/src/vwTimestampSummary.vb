' Builds the SQL that drops and recreates a per-user, per-day time summary view, but only when the
' version passed in is at least 1.0.92; for older versions it returns an empty string. An inner
' query unions job, custom-date, assignment and additional-time rows and sums them by date and
' user. Unlinked "Other" time, clock in/out minutes and lunch are then left-joined onto those sums
' by date and initials. Clocked minutes less lunch are compared with the accounted time, and the
' rest is reported as unaccounted minutes.
Option Strict Off
Imports System.Text


''' <summary>
''' Supplies the view definition to the shared TableBase handling, which gets the object name and
''' both databases from the constructor.
''' </summary>
Public Class vwTimestampSummary
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwTimestampSummary", pSource, pTarget)
        ' Marks the object as a view for TableBase rather than a table.
        IsView = True
    End Sub

    ''' <summary>
    ''' Returns the full CREATE VIEW text, or "" when the version is below 1.0.92, in which case
    ''' Drop_Object is not called either.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim str As New StringBuilder

        ' Compares the parts of the version as numbers, so "1.0.100" counts as newer than "1.0.92"
        ' even though a plain string compare would rank it lower. A string that Version cannot
        ' parse throws here.
        If New Version(pCheckVerision) >= New Version("1.0.92") Then
            ' Runs before the view text is built, so the drop takes place as a side effect of
            ' building the SQL, not when that SQL is executed.
            Drop_Object()
            str.AppendLine("CREATE VIEW [dbo].[vwTimestampSummary]  AS")
            str.AppendLine("")
            ' COALESCE turns a missing clock, lunch or unlinked-Other row from the LEFT JOINs into
            ' 0, so those parts do not make the whole expression NULL.
            str.AppendLine("SELECT t.SchedDate AS TmDate, t.UserId, t.UInitial, COALESCE(c.TmClockMins, 0) - COALESCE(l.TmLunchMins, 0) AS TmClockMins, t.TmTravelMins, COALESCE(t.TmOtherMins, 0) + COALESCE(a.TmOtherMins, 0) AS TmOtherMins, t.TmJobMins, ")
            ' Example: clocked 08:00 to 17:00 is 1020 - 480 = 540, less 30 lunch gives 510. With
            ' travel 60, other 20 + 10 and job 390, the unaccounted time is 510 - 60 - 30 - 390 =
            ' 30.
            str.AppendLine("	COALESCE(c.TmClockMins, 0) - COALESCE(l.TmLunchMins, 0) - t.TmTravelMins - (COALESCE(t.TmOtherMins, 0) + COALESCE(a.TmOtherMins, 0)) - t.TmJobMins AS TmUnaccountedMins, ")
            str.AppendLine("	t.QBEmployee, t.ServiceItem, t.PayrollItem")
            str.AppendLine("FROM (")
            str.AppendLine("")
            str.AppendLine("	--All job timestamps")
            str.AppendLine("	SELECT r.SchedDate, r.UserId, r.UInitial, SUM(r.TmTravelMins) AS TmTravelMins, SUM(r.TmOtherMins) AS TmOtherMins, SUM(r.TmJobMins) AS TmJobMins, ")
            ' Each group holds a single UserId, so MIN just returns that user's one value for
            ' these fields.
            str.AppendLine("		MIN(u.QBEmployee) AS QBEmployee, MIN(u.OtherServiceItem) AS ServiceItem, MIN(u.OtherPayrollItem) AS PayrollItem")
            str.AppendLine("	FROM (")
            str.AppendLine("")
            str.AppendLine("	--Scheduled jobs")
            str.AppendLine("	SELECT     c.SchedDate, u.UserId, u.UInitial, c.TmTravelMins, c.TmOtherMins, ")
            ' A recorded TmJobStart or TmJobEnd is turned into minutes past midnight; 09:15 to
            ' 11:45 gives 705 - 555 = 150. When a recorded time is missing, the scheduled value is
            ' used as it stands.
            str.AppendLine("	(CASE WHEN c.TmJobEnd is null THEN c.SchedEnd ELSE (DATEPART(hour, c.TmJobEnd) * 60) + (DATEPART(minute, c.TmJobEnd)) END) - ")
            str.AppendLine("	(CASE WHEN c.TmJobStart is null THEN c.SchedStart ELSE (DATEPART(hour, c.TmJobStart) * 60) + (DATEPART(minute, c.TmJobStart)) END) AS TmJobMins")
            str.AppendLine("	FROM tblCustomer c INNER JOIN tblUser u ON c.SchedUserId = u.UserId")
            ' The same job filter is repeated in every branch, so only non-deleted jobs that have
            ' a SchedDate and match the active flag, job status and record type are counted.
            str.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
            str.AppendLine("")
            str.AppendLine("	UNION ALL")
            str.AppendLine("")
            str.AppendLine("	--Custom dates")
            str.AppendLine("	SELECT     d.CustomDate AS SchedDate, u.UserId, u.UInitial, d.TmTravelMins, d.TmOtherMins, ")
            str.AppendLine("	(CASE WHEN d.TmJobEnd is null THEN d.CustomEnd ELSE (DATEPART(hour, d.TmJobEnd) * 60) + (DATEPART(minute, d.TmJobEnd)) END) - ")
            str.AppendLine("	(CASE WHEN d.TmJobStart is null THEN d.CustomStart ELSE (DATEPART(hour, d.TmJobStart) * 60) + (DATEPART(minute, d.TmJobStart)) END) AS TmJobMins")
            ' The custom-date row's own date, user and times replace the job's schedule, and the
            ' user comes from CustomUserId.
            str.AppendLine("	FROM (dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
            str.AppendLine("		INNER JOIN dbo.tblUser u ON d.CustomUserId = u.UserId")
            str.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
            str.AppendLine("")
            str.AppendLine("	UNION ALL")
            str.AppendLine("")
            str.AppendLine("	--Job assigns")
            str.AppendLine("	SELECT     c.SchedDate, u.UserId, u.UInitial, c.TmTravelMins, c.TmOtherMins, ")
            str.AppendLine("	(CASE WHEN c.TmJobEnd is null THEN c.SchedEnd ELSE (DATEPART(hour, c.TmJobEnd) * 60) + (DATEPART(minute, c.TmJobEnd)) END) - ")
            str.AppendLine("	(CASE WHEN c.TmJobStart is null THEN c.SchedStart ELSE (DATEPART(hour, c.TmJobStart) * 60) + (DATEPART(minute, c.TmJobStart)) END) AS TmJobMins")
            ' Each tblJobAssigns row gives the job's scheduled time to a further user, so one job
            ' can add minutes for several users.
            str.AppendLine("	FROM (dbo.tblCustomer c INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
            str.AppendLine("		INNER JOIN dbo.tblUser u ON a.UserId = u.UserId")
            str.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
            str.AppendLine("")
            str.AppendLine("	UNION ALL")
            str.AppendLine("")
            str.AppendLine("	--Job assigns custom dates")
            str.AppendLine("	SELECT     d.CustomDate AS SchedDate, u.UserId, u.UInitial, d.TmTravelMins, d.TmOtherMins, ")
            str.AppendLine("	(CASE WHEN d.TmJobEnd is null THEN d.CustomEnd ELSE (DATEPART(hour, d.TmJobEnd) * 60) + (DATEPART(minute, d.TmJobEnd)) END) - ")
            str.AppendLine("	(CASE WHEN d.TmJobStart is null THEN d.CustomStart ELSE (DATEPART(hour, d.TmJobStart) * 60) + (DATEPART(minute, d.TmJobStart)) END) AS TmJobMins")
            ' Joins custom dates and assignments on CustomerId only, so each custom date is paired
            ' with each assigned user of the same job.
            str.AppendLine("	FROM ((dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
            str.AppendLine("		INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
            str.AppendLine("		INNER JOIN dbo.tblUser u ON  a.UserId = u.UserId")
            str.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
            str.AppendLine("	")
            str.AppendLine("	UNION ALL")
            str.AppendLine("")
            str.AppendLine("	--Additional time - Travel")
            ' Each additional-time row fills just one of the three minute columns, chosen by
            ' AddTmType, and sets the other two to 0 so the branches line up for UNION ALL.
            str.AppendLine("	SELECT     t.AddTmDate, u.UserId, u.UInitial, t.AddTmMins AS TmTravelMins, 0 AS TmOtherMins, 0 AS TmJobMins")
            str.AppendLine("	FROM dbo.tblCustomer c INNER JOIN tblJobAdditionalTime AS t ON c.CustomerId = t.CustomerId")
            str.AppendLine("		INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
            str.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
            str.AppendLine("		AND (t.AddTmType = 'Travel')")
            str.AppendLine("		")
            str.AppendLine("	UNION ALL")
            str.AppendLine("		")
            str.AppendLine("	--Additional time - Other")
            str.AppendLine("	SELECT     t.AddTmDate, u.UserId, u.UInitial, 0 AS TmTravelMins, t.AddTmMins AS TmOtherMins, 0 AS TmJobMins")
            str.AppendLine("	FROM dbo.tblCustomer c INNER JOIN tblJobAdditionalTime AS t ON c.CustomerId = t.CustomerId")
            str.AppendLine("		INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
            str.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
            str.AppendLine("		AND (t.AddTmType = 'Other')")
            str.AppendLine("		")
            str.AppendLine("	UNION ALL")
            str.AppendLine("	")
            str.AppendLine("	--Additional time - Travel")
            str.AppendLine("	SELECT     t.AddTmDate, u.UserId, u.UInitial, 0 AS TmTravelMins, 0 AS TmOtherMins, t.AddTmMins AS TmJobMins")
            str.AppendLine("	FROM dbo.tblCustomer c INNER JOIN tblJobAdditionalTime AS t ON c.CustomerId = t.CustomerId")
            str.AppendLine("		INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
            str.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
            str.AppendLine("		AND (t.AddTmType = 'Production')")
            str.AppendLine("")
            ' UNION ALL keeps duplicate rows, so the SUMs add every branch's minutes for the same
            ' date and user.
            str.AppendLine("	) AS r INNER JOIN tblUser u ON r.UserId = u.UserId ")
            str.AppendLine("	GROUP BY r.SchedDate, r.UserId, r.UInitial")
            str.AppendLine("")
            str.AppendLine(") AS t")
            str.AppendLine("")
            str.AppendLine("LEFT JOIN (")
            str.AppendLine("	--Additional time - Other - Unaccounted")
            str.AppendLine("	SELECT     t.AddTmDate, u.UserId, u.UInitial, SUM(t.AddTmMins) AS TmOtherMins")
            str.AppendLine("	FROM tblJobAdditionalTime AS t INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
            ' Only additional time not linked to a job (CustomerId IS NULL) is taken here, so it
            ' is not counted twice with the job-linked "Other" branch above.
            str.AppendLine("	WHERE     (t.CustomerId IS NULL) AND (t.AddTmType = 'Other')")
            str.AppendLine("	GROUP BY t.AddTmDate, u.UserId, u.UInitial")
            ' This join and those below match on date and UInitial rather than UserId, so users
            ' who share initials would pick up each other's rows.
            str.AppendLine(") AS a ON t.SchedDate = a.AddTmDate AND t.UInitial = a.UInitial")
            str.AppendLine("")
            str.AppendLine("LEFT JOIN (")
            str.AppendLine("	--Clock in/out time")
            str.AppendLine("	SELECT f.ActivityTimestamp, u.UserId, u.UInitial,")
            ' Gives 0 clocked minutes unless both clock-in and clock-out are present, so a
            ' half-finished day does not produce a negative or partial figure.
            str.AppendLine("		CASE WHEN (f.ClockInStartDay is null) OR (f.ClockOutEndDay is null) THEN 0 ELSE ")
            str.AppendLine("			(CASE WHEN f.ClockOutEndDay is null THEN 0 ELSE (DATEPART(hour, f.ClockOutEndDay) * 60) + (DATEPART(minute, f.ClockOutEndDay)) END) - ")
            str.AppendLine("			(CASE WHEN f.ClockInStartDay is null THEN 0 ELSE (DATEPART(hour, f.ClockInStartDay) * 60) + (DATEPART(minute, f.ClockInStartDay)) END) END AS TmClockMins")
            str.AppendLine("	FROM dbo.tblUser u JOIN dbo.raldaVia_WorkForce f ON u.UserId = f.Userid")
            ' Users without an raldaViaDevice get no clock row, so their clocked minutes fall back
            ' to 0.
            str.AppendLine("	WHERE u.raldaViaDevice is not null ")
            ' Needs an exact match between ActivityTimestamp and SchedDate to pair a clock row
            ' with a day.
            str.AppendLine(") AS c ON t.SchedDate = c.ActivityTimestamp AND t.UInitial = c.UInitial")
            str.AppendLine("")
            str.AppendLine("LEFT JOIN (")
            str.AppendLine("	--Lunch")
            str.AppendLine("	SELECT     t.AddTmDate, u.UserId, u.UInitial, SUM(t.AddTmMins) AS TmLunchMins")
            str.AppendLine("	FROM tblJobAdditionalTime AS t INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
            ' Lunch is summed whether or not it is linked to a job, and it is then subtracted from
            ' the clocked minutes.
            str.AppendLine("	WHERE     t.AddTmType = 'Lunch'")
            str.AppendLine("	GROUP By  t.AddTmDate, u.UserId, u.UInitial")
            str.AppendLine(") AS l ON t.SchedDate = l.AddTmDate AND t.UInitial = l.UInitial")

        End If

        ' Returns "" when the version check failed, because nothing was appended.
        Return str.ToString()
    End Function

End Class
