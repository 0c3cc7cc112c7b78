' Generates the CREATE PROCEDURE script for uspSmartFindAvailableSlots. The procedure proposes
' open slots of @slotminutes length placed directly before and after each scheduled job
' occurrence, on either the job's main date or its tblJobCustomDates entries, within @numofdays of
' @startdate. Candidates go into a table variable. Any that overlap other work of the same
' employee (own jobs, custom dates, or jobs shared through tblJobAssigns) are flagged and deleted.
' The rest are then filtered by employee, department, working hours and current time. Optionally
' each slot gets a straight-line distance to @customerid. Each slot is linked to its neighbouring
' job and returned with the employee's initials.
Imports SSDatabaseUpgradeHelper

Public Class uspSmartFindAvailableSlots
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("uspSmartFindAvailableSlots", pSource, pTarget)
    Me.IsProc = True
  End Sub

  ''' <summary>
  ''' Returns an empty string when pCheckVerision is below 1.0.73. The System.Version constructor
  ''' throws for text that is not a version string, such as "abc".
  ''' </summary>
  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim SQL As New Text.StringBuilder()

    Dim V As New System.Version(pCheckVerision)

    ' Versions compare component by component, so "1.0.100" counts as newer than "1.0.73", unlike
    ' a plain string compare.
    If V >= New System.Version("1.0.73") Then
      ' Drop_Object is called only on this branch, so older versions get the empty result with no
      ' call made.
      Drop_Object()

      SQL.AppendLine("CREATE PROCEDURE dbo.uspSmartFindAvailableSlots")
      SQL.AppendLine("(")
      SQL.AppendLine("    @customerid uniqueidentifier,")
      SQL.AppendLine("    @slotminutes int,")
      SQL.AppendLine("    @numofdays int,")
      SQL.AppendLine("    @empid int,")
      SQL.AppendLine("    @department nvarchar(50),")
      SQL.AppendLine("    @startdate datetime,")
      SQL.AppendLine("    @getdistance bit")
      SQL.AppendLine(")")
      SQL.AppendLine("AS")
      SQL.AppendLine("BEGIN")
      SQL.AppendLine("")
      SQL.AppendLine("    SET NOCOUNT ON;")
      SQL.AppendLine("")
      SQL.AppendLine("    -- initialize")
      SQL.AppendLine("    declare @today datetime")
      SQL.AppendLine("    declare @daystart int")
      SQL.AppendLine("    declare @dayend int")
      SQL.AppendLine("    declare @mindatetime datetime")
      SQL.AppendLine("")
      SQL.AppendLine("    set @today = @startdate")
      ' Times are treated as minutes after midnight of the row's date (see the DATEADD filter
      ' further down). @mindatetime is therefore now minus one slot length: with @slotminutes 60
      ' at 10:00 it is 09:00.
      SQL.AppendLine("    set @mindatetime = DATEADD(minute, -@slotminutes, GETDATE())")
      ' TOP 1 without ORDER BY takes whichever row comes first. If tblSetupScheduler is empty,
      ' both variables stay NULL and the day-start and day-end deletes remove nothing, because
      ' comparisons with NULL are never true.
      SQL.AppendLine("    select top 1 @daystart = DSchedBegin from tblSetupScheduler")
      SQL.AppendLine("    select top 1 @dayend = DSchedEnd from tblSetupScheduler")
      SQL.AppendLine("")
      SQL.AppendLine("    -- table to hold the list of jobs")
      ' @tmpJobsList holds every active job occurrence in the window. It is read only by the
      ' neighbour-job updates near the end.
      SQL.AppendLine("    declare @tmpJobsList table (CustomerId uniqueidentifier, SchedDate datetime, SchedStart int, SchedEnd int, SchedEmployeeId int, Address nvarchar(255), City nvarchar(255), State nvarchar(255), Zip nvarchar(255))")
      SQL.AppendLine("")
      SQL.AppendLine("    -- get job list")
      SQL.AppendLine("	   -- tblCustomer")
      SQL.AppendLine("    INSERT INTO @tmpJobsList ( CustomerId, SchedDate, SchedStart, SchedEnd, SchedEmployeeId, Address, City, State, Zip )")
      ' The address is CSAddr2 when IsNumeric accepts its first character, such as '1' in '12 Main
      ' St', and CSAddr3 otherwise. The same expression repeats in every insert below.
      SQL.AppendLine("    SELECT CustomerId, SchedDate, SchedStart, SchedEnd, SchedUserId, case IsNumeric(Left(CSAddr2, 1)) when 1 then CSAddr2 else CSAddr3 end, CSCity, CSState, CSPostalCode")
      SQL.AppendLine("    FROM tblCustomer")
      ' BETWEEN is inclusive at both ends, so @numofdays 7 spans @startdate through seven days
      ' later.
      SQL.AppendLine("    WHERE CJobStatus=1 AND SchedDate Between @today And dateadd(day, @numofdays, @today)")
      SQL.AppendLine("        AND (RecordType = 2 OR RecordType = 12)")
      SQL.AppendLine("        AND Deleted = 0 AND CIsActive <> 0")
      SQL.AppendLine("")
      SQL.AppendLine("	   -- get job list")
      SQL.AppendLine("	   -- tblJobCustomDates")
      ' Each tblJobCustomDates entry adds a row beside the customer's main-date row, so one
      ' CustomerId can appear several times.
      SQL.AppendLine("    INSERT INTO @tmpJobsList ( CustomerId, SchedDate, SchedStart, SchedEnd, SchedEmployeeId, Address, City, State, Zip )")
      SQL.AppendLine("    SELECT c.CustomerId, d.CustomDate, d.CustomStart, d.CustomEnd, d.CustomUserId, case IsNumeric(Left(c.CSAddr2, 1)) when 1 then c.CSAddr2 else c.CSAddr3 end, c.CSCity, c.CSState, c.CSPostalCode")
      SQL.AppendLine("    FROM tblCustomer AS c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId")
      SQL.AppendLine("    WHERE c.CJobStatus=1 AND d.CustomDate Between @today And dateadd(day, @numofdays, @today)")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0")
      SQL.AppendLine("    -- table to hold the results")
      ' AvailDelete lets every overlap check run before a single delete pass.
      SQL.AppendLine("    declare @tmp table (AvailCustomerId uniqueidentifier, AvailSchedDate datetime, AvailSchedStart int, AvailSchedEnd int, AvailSchedEmployeeId int, AvailFromTargetAddress nvarchar(255), AvailFromTargetCity nvarchar(255), AvailFromTargetState nvarchar(255), AvailFromTargetZip nvarchar(255), AvailDelete bit, AvailMilesToTarget decimal(9,4), NextCustomerId uniqueidentifier, NextAddress nvarchar(255), NextCity nvarchar(255), NextState nvarchar(255), NextZip nvarchar(255), NextMilesToTarget decimal(9,4), SlotType nvarchar(50), JobStartTime int)")
      SQL.AppendLine("")
      SQL.AppendLine("    -- slots before stops")
      SQL.AppendLine("	INSERT INTO @tmp ( AvailCustomerId, AvailSchedDate, AvailSchedStart, AvailSchedEnd, AvailSchedEmployeeId, AvailFromTargetAddress, AvailFromTargetCity, AvailFromTargetState, AvailFromTargetZip, SlotType, JobStartTime )")
      ' A Before Stop slot ends exactly at the job start: a job at 540-600 with @slotminutes 60
      ' gives 480-540. JobStartTime keeps the job's own start for both slot types, so the
      ' neighbour lookups can find adjacent jobs.
      SQL.AppendLine("    SELECT c.CustomerId, c.SchedDate, c.SchedStart - @slotminutes, c.SchedStart, c.SchedUserId, case IsNumeric(Left(c.CSAddr2, 1)) when 1 then c.CSAddr2 else c.CSAddr3 end, c.CSCity, c.CSState, c.CSPostalCode, 'Before Stop', c.SchedStart")
      SQL.AppendLine("	FROM tblCustomer as c")
      SQL.AppendLine("    WHERE c.CJobStatus=1 AND c.SchedDate Between @today And dateadd(day, @numofdays, @today)")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0")
      SQL.AppendLine("")
      SQL.AppendLine("    INSERT INTO @tmp ( AvailCustomerId, AvailSchedDate, AvailSchedStart, AvailSchedEnd, AvailSchedEmployeeId, AvailFromTargetAddress, AvailFromTargetCity, AvailFromTargetState, AvailFromTargetZip, SlotType, JobStartTime )")
      SQL.AppendLine("    SELECT c.CustomerId, d.CustomDate, d.CustomStart - @slotminutes, d.CustomStart, d.CustomUserId, case IsNumeric(Left(c.CSAddr2, 1)) when 1 then c.CSAddr2 else c.CSAddr3 end, c.CSCity, c.CSState, c.CSPostalCode, 'Before Stop', d.CustomStart")
      SQL.AppendLine("    FROM tblCustomer AS c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId")
      SQL.AppendLine("    WHERE c.CJobStatus=1 AND d.CustomDate Between @today And dateadd(day, @numofdays, @today)")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0")
      SQL.AppendLine("")
      SQL.AppendLine("    -- slots after stops")
      SQL.AppendLine("	INSERT INTO @tmp ( AvailCustomerId, AvailSchedDate, AvailSchedStart, AvailSchedEnd, AvailSchedEmployeeId, AvailFromTargetAddress, AvailFromTargetCity, AvailFromTargetState, AvailFromTargetZip, SlotType, JobStartTime )")
      ' An After Stop slot starts at the job end, so the same 540-600 job gives 600-660.
      SQL.AppendLine("    SELECT c.CustomerId, c.SchedDate, c.SchedEnd, c.SchedEnd + @slotminutes, c.SchedUserId, case IsNumeric(Left(c.CSAddr2, 1)) when 1 then c.CSAddr2 else c.CSAddr3 end, c.CSCity, c.CSState, c.CSPostalCode, 'After Stop', c.SchedStart")
      SQL.AppendLine("    FROM tblCustomer as c")
      SQL.AppendLine("    WHERE c.CJobStatus=1 AND c.SchedDate Between @today And dateadd(day, @numofdays, @today)")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0")
      SQL.AppendLine("")
      SQL.AppendLine("    INSERT INTO @tmp ( AvailCustomerId, AvailSchedDate, AvailSchedStart, AvailSchedEnd, AvailSchedEmployeeId, AvailFromTargetAddress, AvailFromTargetCity, AvailFromTargetState, AvailFromTargetZip, SlotType, JobStartTime )")
      SQL.AppendLine("    SELECT c.CustomerId, d.CustomDate, d.CustomEnd, d.CustomEnd + @slotminutes, d.CustomUserId, case IsNumeric(Left(c.CSAddr2, 1)) when 1 then c.CSAddr2 else c.CSAddr3 end, c.CSCity, c.CSState, c.CSPostalCode, 'After Stop', d.CustomStart")
      SQL.AppendLine("    FROM tblCustomer AS c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId")
      SQL.AppendLine("    WHERE c.CJobStatus=1 AND d.CustomDate Between @today And dateadd(day, @numofdays, @today)")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0")
      SQL.AppendLine("")
      SQL.AppendLine("    -- remove taken slots")
      ' A slot is flagged when another job's start plus one minute, or its end minus one minute,
      ' lies inside it. The one-minute shift lets a job touch a slot edge. The 480-540 slot is not
      ' flagged by its own job, since 541 and 599 fall outside, but a job running 500-560 flags it
      ' because 501 is inside.
      SQL.AppendLine("    UPDATE @tmp SET AvailDelete = 1")
      SQL.AppendLine("    FROM @tmp as tmp INNER JOIN tblCustomer as c ON (tmp.AvailSchedEmployeeId = c.SchedUserId) AND (tmp.AvailSchedDate = c.SchedDate)")
      SQL.AppendLine("    WHERE (c.SchedStart+1) Between tmp.AvailSchedStart And tmp.AvailSchedEnd")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0 AND c.CJobStatus = 1")
      SQL.AppendLine("")
      SQL.AppendLine("    UPDATE @tmp SET AvailDelete = 1")
      SQL.AppendLine("    FROM @tmp as tmp INNER JOIN tblCustomer as c ON (tmp.AvailSchedEmployeeId = c.SchedUserId) AND (tmp.AvailSchedDate = c.SchedDate)")
      SQL.AppendLine("    WHERE (c.SchedEnd-1) Between tmp.AvailSchedStart And tmp.AvailSchedEnd")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0 AND c.CJobStatus = 1")
      SQL.AppendLine("")
      SQL.AppendLine("    -- remove taken slots for custom dates")
      ' The same start and end tests run against custom-date occurrences, matching the employee
      ' through CustomUserId and the day through CustomDate.
      SQL.AppendLine("    UPDATE @tmp SET AvailDelete = 1")
      SQL.AppendLine("    FROM @tmp as tmp INNER JOIN tblJobCustomDates as d ON (tmp.AvailSchedEmployeeId = d.CustomUserId) AND (tmp.AvailSchedDate = d.CustomDate)")
      SQL.AppendLine("		   INNER JOIN tblCustomer as c ON (c.CustomerId = d.CustomerId)")
      SQL.AppendLine("    WHERE (d.CustomStart+1) Between tmp.AvailSchedStart And tmp.AvailSchedEnd")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0 AND c.CJobStatus = 1")
      SQL.AppendLine("")
      SQL.AppendLine("    UPDATE @tmp SET AvailDelete = 1")
      SQL.AppendLine("    FROM @tmp as tmp INNER JOIN tblJobCustomDates as d ON (tmp.AvailSchedEmployeeId = d.CustomUserId) AND (tmp.AvailSchedDate = d.CustomDate)")
      SQL.AppendLine("		   INNER JOIN tblCustomer as c ON (c.CustomerId = d.CustomerId)")
      SQL.AppendLine("    WHERE (d.CustomEnd-1) Between tmp.AvailSchedStart And tmp.AvailSchedEnd")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0 AND c.CJobStatus = 1")
      SQL.AppendLine("")
      SQL.AppendLine("    -- remove taken slots for additional employees")
      ' Jobs where the employee appears in tblJobAssigns also block that employee's slots. These
      ' two updates use the job's main date; the next two use its custom dates.
      SQL.AppendLine("    UPDATE @tmp SET AvailDelete = 1")
      SQL.AppendLine("    FROM @tmp as tmp INNER JOIN tblJobAssigns as a ON (tmp.AvailSchedEmployeeId = a.UserId)")
      SQL.AppendLine("		   INNER JOIN tblCustomer as c ON (c.CustomerId = a.CustomerId) AND (tmp.AvailSchedDate = c.SchedDate)")
      SQL.AppendLine("    WHERE (c.SchedStart+1) Between tmp.AvailSchedStart And tmp.AvailSchedEnd")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0 AND c.CJobStatus = 1")
      SQL.AppendLine("")
      SQL.AppendLine("    UPDATE @tmp SET AvailDelete = 1")
      SQL.AppendLine("    FROM @tmp as tmp INNER JOIN tblJobAssigns as a ON (tmp.AvailSchedEmployeeId = a.UserId)")
      SQL.AppendLine("		   INNER JOIN tblCustomer as c ON (c.CustomerId = a.CustomerId) AND (tmp.AvailSchedDate = c.SchedDate)")
      SQL.AppendLine("    WHERE (c.SchedEnd-1) Between tmp.AvailSchedStart And tmp.AvailSchedEnd")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0 AND c.CJobStatus = 1")
      SQL.AppendLine("")
      SQL.AppendLine("    -- remove taken slots for additional employee custom dates")
      SQL.AppendLine("    UPDATE @tmp SET AvailDelete = 1")
      SQL.AppendLine("    FROM @tmp as tmp INNER JOIN tblJobAssigns as a ON (tmp.AvailSchedEmployeeId = a.UserId)")
      SQL.AppendLine("		   INNER JOIN tblCustomer as c ON (c.CustomerId = a.CustomerId)")
      SQL.AppendLine("		   INNER JOIN tblJobCustomDates as d ON (c.CustomerId = d.CustomerId) AND (tmp.AvailSchedDate = d.CustomDate)")
      SQL.AppendLine("    WHERE (d.CustomStart+1) Between tmp.AvailSchedStart And tmp.AvailSchedEnd")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0 AND c.CJobStatus = 1")
      SQL.AppendLine("")
      SQL.AppendLine("    UPDATE @tmp SET AvailDelete = 1")
      SQL.AppendLine("    FROM @tmp as tmp INNER JOIN tblJobAssigns as a ON (tmp.AvailSchedEmployeeId = a.UserId)")
      SQL.AppendLine("		   INNER JOIN tblCustomer as c ON (c.CustomerId = a.CustomerId)")
      SQL.AppendLine("		   INNER JOIN tblJobCustomDates as d ON (c.CustomerId = d.CustomerId) AND (tmp.AvailSchedDate = d.CustomDate)")
      SQL.AppendLine("    WHERE (d.CustomEnd-1) Between tmp.AvailSchedStart And tmp.AvailSchedEnd")
      SQL.AppendLine("        AND (c.RecordType = 2 OR c.RecordType = 12)")
      SQL.AppendLine("        AND c.Deleted = 0 AND c.CIsActive <> 0 AND c.CJobStatus = 1")
      SQL.AppendLine("")
      ' Slots overlapping several jobs may be flagged more than once but are removed here in one
      ' pass.
      SQL.AppendLine("    delete from @tmp where AvailDelete = 1")
      SQL.AppendLine("")
      SQL.AppendLine("    -- if a single employee selected, remove other employees")
      ' @empid 0 keeps every employee; any other value keeps only that employee's slots.
      SQL.AppendLine("    if (@empid <> 0) begin")
      SQL.AppendLine("        DELETE FROM @tmp WHERE AvailSchedEmployeeId <> @empid")
      SQL.AppendLine("    end")
      SQL.AppendLine("")
      SQL.AppendLine("    -- if a department is selected, remove other departments")
      ' A NULL @department keeps all slots. Otherwise only slots whose employee has a tblUser row
      ' in that department survive.
      SQL.AppendLine("    if (@department is not null) begin")
      SQL.AppendLine("        DELETE FROM @tmp")
      SQL.AppendLine("        WHERE AvailSchedEmployeeId NOT IN (SELECT UserID FROM tblUser WHERE UDepartment = @department)")
      SQL.AppendLine("    end")
      SQL.AppendLine("")
      SQL.AppendLine("    -- remove slots before day start and after day end and also whose end time is in the past")
      ' With @daystart 480 and @dayend 1020, a 450-510 slot and a 1000-1060 slot are both removed.
      SQL.AppendLine("    DELETE FROM @tmp WHERE AvailSchedStart < @daystart")
      SQL.AppendLine("    DELETE FROM @tmp WHERE AvailSchedEnd > @dayend")
      ' A slot survives only if it starts after @mindatetime. At 10:00 with 60-minute slots, one
      ' starting at 09:00 is removed, while one starting at 09:30 stays because it still ends in
      ' the future.
      SQL.AppendLine("    DELETE FROM @tmp WHERE DATEADD(minute, AvailSchedStart, AvailSchedDate) <= @mindatetime")
      SQL.AppendLine("")
      SQL.AppendLine("    -- if getting straight line distance ...")
      SQL.AppendLine("    if (@getdistance <> 0) begin")
      SQL.AppendLine("")
      SQL.AppendLine("        declare @startlat decimal(18,15)")
      SQL.AppendLine("        declare @startlon decimal(18,15)")
      SQL.AppendLine("")
      ' If @customerid has no geo row, both variables stay NULL and no distances are computed.
      SQL.AppendLine("        select @startlat = Latitude, @startlon = Longitude from tblCustomerGeoData where CustomerId = @customerid")
      SQL.AppendLine("")
      SQL.AppendLine("        if ((@startlat is not null) and (@startlon is not null)) begin")
      SQL.AppendLine("")
      ' Only slots whose own job customer has a tblCustomerGeoData row get a value from
      ' dbo.fnGpsDistanceBetweenPoints; the others keep NULL.
      SQL.AppendLine("            update @tmp set AvailMilesToTarget = dbo.fnGpsDistanceBetweenPoints(@startlat, @startlon, geo.Latitude, geo.Longitude)")
      SQL.AppendLine("            from @tmp as tmp inner join tblCustomerGeoData as geo on tmp.AvailCustomerId = geo.CustomerId")
      SQL.AppendLine("")
      SQL.AppendLine("        end")
      SQL.AppendLine("    end")
      SQL.AppendLine("")
      SQL.AppendLine("	-- update the next job CustomerId field")
      ' For a Before Stop slot, this picks the same-employee, same-day job with the latest start
      ' earlier than the slot's own job. With jobs at 480, 540 and 660, the slot before 540 gets
      ' the 480 job's customer. If nothing matches, the value is NULL.
      SQL.AppendLine("	UPDATE @tmp SET NextCustomerId = (SELECT TOP 1 j.CustomerId FROM @tmpJobsList as j WHERE (t.AvailSchedEmployeeId = j.SchedEmployeeId) AND (t.AvailSchedDate = j.SchedDate) AND (t.JobStartTime > j.SchedStart) Order by j.SchedDate desc, j.SchedStart desc)")
      SQL.AppendLine("	FROM @tmp as t ")
      SQL.AppendLine("    WHERE t.SlotType = 'Before Stop'")
      SQL.AppendLine("")
      SQL.AppendLine("	-- update the next job CustomerId field")
      ' For an After Stop slot, this picks the job with the earliest start later than the slot's
      ' own job, so the slot after 540 gets the 660 job's customer.
      SQL.AppendLine("	UPDATE @tmp SET NextCustomerId = (SELECT TOP 1 j.CustomerId FROM @tmpJobsList as j WHERE (t.AvailSchedEmployeeId = j.SchedEmployeeId) AND (t.AvailSchedDate = j.SchedDate) AND (t.JobStartTime < j.SchedStart) Order by j.SchedDate asc, j.SchedStart asc)")
      SQL.AppendLine("	FROM @tmp as t ")
      SQL.AppendLine("    WHERE t.SlotType = 'After Stop'")
      SQL.AppendLine("")
      SQL.AppendLine("	-- update the next job address")
      ' Address fields come from @tmpJobsList rows for that customer. Slots without a neighbouring
      ' job keep NULL address columns.
      SQL.AppendLine("	UPDATE @tmp SET t.NextAddress = j.Address, t.NextCity = j.City, t.NextState = j.State, t.NextZip = j.Zip")
      SQL.AppendLine("    FROM @tmp as t JOIN @tmpJobsList as j on t.NextCustomerId = j.CustomerId")
      SQL.AppendLine("	WHERE t.NextCustomerId is not null")
      SQL.AppendLine("")
      SQL.AppendLine("    -- return the results")
      ' The LEFT JOIN keeps slots whose employee has no tblUser row; those return NULL for
      ' UInitial.
      SQL.AppendLine("    select tmp.*, usr.UInitial")
      SQL.AppendLine("    from @tmp as tmp left join tblUser as usr on tmp.AvailSchedEmployeeId = usr.UserId")
      SQL.AppendLine("")
      SQL.AppendLine("END")
    End If

    Return SQL.ToString
  End Function

End Class
