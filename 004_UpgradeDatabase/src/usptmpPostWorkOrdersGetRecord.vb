''' <summary>
''' For versions 1.0.195 and later, Create_Table_Sql builds a procedure that refills a caller-named
''' work-order table with scheduled jobs and then fills in their totals. The generated procedure
''' first empties the table and builds a WHERE clause, either for one customer or for a filtered
''' date range. It then inserts one row per matching tblCustomer record and runs three UPDATE
''' passes: job total, payment total and production time. Each statement is written against the
''' placeholder tmpPostWorkOrders and rewritten to the bracketed real name before it runs, so the
''' target needs the columns that usptmpPostWorkOrders creates. The payment pass reads
''' vwJobPaymentTotals, which uspCreateJobPaymentTotalsView builds.
''' </summary>
Public Class usptmpPostWorkOrdersGetRecord
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("usptmpPostWorkOrdersGetRecord", pSource, pTarget)
        Me.IsProc = True
    End Sub

    ''' <summary>
    ''' Below 1.0.195 nothing is generated and an empty string is returned, the same as the other
    ''' builders.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim script As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.195") Then

            Drop_Object()
            script.AppendLine("CREATE procedure dbo.usptmpPostWorkOrdersGetRecord(@tmpTable nvarchar(1024), @CustomerId nvarchar(50), @EmployeeUserId int, @StartDate datetime, @EndDate datetime, @FilterDatesBy int, @JobTypeRef nvarchar(255)) as")
            script.AppendLine("begin try")
            script.AppendLine("")
            script.AppendLine("set nocount on; ")
            script.AppendLine("declare @script nvarchar(max), @where nvarchar(max), @singleJob bit, @crlf nvarchar(2)")
            script.AppendLine("select @crlf = CHAR(13) + CHAR(10)")
            script.AppendLine("")
            ' A null @CustomerId makes this comparison unknown. @singleJob then stays null, just
            ' as for an empty string, and the range filter is used.
            script.AppendLine("if @CustomerId <> ''")
            script.AppendLine("	set @singleJob = 1")
            script.AppendLine("	")
            script.AppendLine("declare @pCustomerId nvarchar(50), @pEmployeeUserId nvarchar(50), @pStartDate nvarchar(50), @pEndDate nvarchar(50)")
            script.AppendLine("set @pCustomerId = @CustomerId ")
            script.AppendLine("set @pEmployeeUserId = convert(nvarchar(50), @EmployeeUserId)")
            ' Dates are converted to text in the default convert style so they can be spliced into
            ' the dynamic WHERE clause as quoted literals.
            script.AppendLine("set @pStartDate = convert(nvarchar(50), @StartDate)")
            script.AppendLine("set @pEndDate = convert(nvarchar(50), @EndDate)")
            script.AppendLine("")
            script.AppendLine("set @script = ")
            script.AppendLine("	  N'DELETE FROM tmpPostWorkOrders'")
            script.AppendLine("")
            ' All rows are cleared first, so each call replaces the table's contents rather than
            ' adding to them.
            script.AppendLine("set @script = replace(@script, N'tmpPostWorkOrders', quotename(@tmpTable))")
            script.AppendLine("exec sp_executesql @script")
            script.AppendLine("")
            script.AppendLine("if @singleJob = 1")
            script.AppendLine("begin")
            ' Single quotes in the customer id are doubled, so an id of a'b is embedded as 'a''b'
            ' and remains one literal.
            script.AppendLine("	set @where = ' where c.CustomerId = ''' + replace(@pCustomerId, '''', '''''') + ''''")
            script.AppendLine("end else begin")
            ' Any @FilterDatesBy other than 1, including null, filters on SchedDate instead.
            ' BETWEEN includes both endpoints.
            script.AppendLine("    if @FilterDatesBy = 1 ")
            script.AppendLine("    begin")
            script.AppendLine("        --Filter by complete date")
            script.AppendLine("        set @where = ' where c.CJobStatus = 1 AND c.RecordType = 2 AND (c.CompletedDate between ''' + @pStartDate + ''' and ''' + @pEndDate + ''') '")
            script.AppendLine("        ")
            ' A zero, negative or null employee id adds no SchedUserId condition, so jobs for
            ' every scheduled user qualify.
            script.AppendLine("        if @EmployeeUserId > 0 ")
            script.AppendLine("			set @where = @where + ' AND c.SchedUserId = ' + @pEmployeeUserId + ' '")
            script.AppendLine("        set @where = @where + ' AND c.Deleted = 0 '")
            script.AppendLine("        set @where = @where + ' AND c.CIsActive <> 0 '")
            script.AppendLine("    end else begin")
            script.AppendLine("        --Filter by schedule date")
            script.AppendLine("        set @where = ' where c.CJobStatus = 1 AND c.RecordType = 2 AND (c.SchedDate between ''' + @pStartDate + ''' and ''' + @pEndDate + ''') '")
            script.AppendLine("        ")
            script.AppendLine("        if @EmployeeUserId > 0 ")
            script.AppendLine("			set @where = @where + ' AND c.SchedUserId = ' + @pEmployeeUserId + ' '")
            script.AppendLine("        set @where = @where + ' AND c.Deleted = 0 '")
            script.AppendLine("        set @where = @where + ' AND c.CIsActive <> 0 '")
            script.AppendLine("    end")
            ' The job-type filter applies only in the range branch; a single-customer lookup
            ' ignores @JobTypeRef.
            script.AppendLine("    if @JobTypeRef <> ''")
            script.AppendLine("    	set @where = @where + ' AND c.CJobTypeRef = ''' + replace(@JobTypeRef, '''', '''''') + ''' '")
            script.AppendLine("end")
            script.AppendLine("")
            script.AppendLine("set @script = ")
            script.AppendLine("	  N'INSERT INTO tmpPostWorkOrders' + @crlf")
            script.AppendLine("	+ N'  (CustomerId, CName, CJobTypeRef, JobException, JobStatus, SchedDate, StartTime, EndTime, JobTotal, PaymentTotal, Balance, ")
            script.AppendLine("        NextDate, UInitial, CustomerName, ItemsUnlocked, CompletedDate, NextCustomDate, RecurringPattern) ' + @crlf")
            script.AppendLine("set @script = @script + ")
            ' Each inserted row starts with JobStatus 4 and zero totals. The passes below
            ' overwrite JobTotal, PaymentTotal and ProductionTime, but Balance is never updated
            ' here and stays 0.
            script.AppendLine("	  N'SELECT c.CustomerId, c.CName, c.CJobTypeRef, e.JobException, 4, c.SchedDate, ' + @crlf")
            script.AppendLine("	+ N'  dbo.fnFormatTimeToDateTime(c.SchedStart) AS StartTime, ' + @crlf")
            script.AppendLine("	+ N'  dbo.fnFormatTimeToDateTime(c.SchedEnd) AS EndTime, ' + @crlf")
            script.AppendLine("	+ N'  0 AS JobTotal, ' + @crlf")
            script.AppendLine("	+ N'  0 AS PaymentTotal, ' + @crlf")
            script.AppendLine("	+ N'  0 AS Balance, ' + @crlf")
            script.AppendLine("	+ N'  dbo.fnSchedRecurGetNextDate(c.CustomerId) AS NextDate, ' + @crlf")
            script.AppendLine("	+ N'  u.UInitial, dbo.fnParentFullName(c.CustomerId), c.ItemsUnlocked, ' + @crlf")
            script.AppendLine("	+ N'  c.CompletedDate, ' + @crlf")
            script.AppendLine("	+ N'  dbo.fnNextCustomDate(c.CustomerId) AS NextCustomDate, ' + @crlf")
            script.AppendLine("	+ N'  dbo.fnRecurToString(c.SchedRecur) AS RecurringPattern ' + @crlf")
            script.AppendLine("set @script = @script + ")
            script.AppendLine("	  N'FROM (tblCustomer AS c ' + @crlf")
            script.AppendLine("")
            ' A single customer is kept even when its SchedUserId has no tblUser match; UInitial
            ' is then null. In the range branch, the INNER JOIN drops jobs without a matching
            ' user.
            script.AppendLine("if @singleJob = 1")
            script.AppendLine("begin")
            script.AppendLine("	set @script = @script + ")
            script.AppendLine("		 N'  LEFT JOIN tblUser AS u ON c.SchedUserId = u.UserId) ' + @crlf")
            script.AppendLine("end else begin")
            script.AppendLine("	set @script = @script + ")
            script.AppendLine("		 N'  INNER JOIN tblUser AS u ON c.SchedUserId = u.UserId) ' + @crlf")
            script.AppendLine("end")
            script.AppendLine("")
            script.AppendLine("set @script = @script + ")
            script.AppendLine("	 N'  LEFT JOIN tblSetupJobException AS e ON c.JobExceptionId = e.Id '")
            script.AppendLine("")
            ' @where is appended after the replace, so any placeholder text inside user-supplied
            ' filter values is not rewritten.
            script.AppendLine("set @script = replace(@script, N'tmpPostWorkOrders', quotename(@tmpTable)) + @where")
            script.AppendLine("exec sp_executesql @script")
            script.AppendLine("")
            script.AppendLine("--Update job total")
            script.AppendLine("set @script = ")
            script.AppendLine("	  N'UPDATE tmpPostWorkOrders ' + @crlf")
            ' JobTotal is the view's Total plus SalesTaxAmount, for example 100.00 + 8.25 =
            ' 108.25.
            script.AppendLine("	+ N'SET JobTotal = vwJobTotals.Total + vwJobTotals.SalesTaxAmount ' + @crlf")
            script.AppendLine("	+ N'FROM tmpPostWorkOrders AS tmp LEFT OUTER JOIN' + @crlf")
            script.AppendLine("	+ N'  vwJobTotals ON tmp.CustomerId = vwJobTotals.CustomerId ' + @crlf")
            script.AppendLine("	")
            script.AppendLine("set @script = replace(@script, N'tmpPostWorkOrders', quotename(@tmpTable))")
            script.AppendLine("exec sp_executesql @script")
            script.AppendLine("")
            script.AppendLine("--Update payment total")
            script.AppendLine("set @script = ")
            script.AppendLine("	  N'UPDATE tmpPostWorkOrders ' + @crlf")
            script.AppendLine("	+ N'SET PaymentTotal = vwJobPaymentTotals.PaymentTotal ' + @crlf")
            ' Because this is an INNER JOIN, rows with no entry in vwJobPaymentTotals keep the
            ' PaymentTotal of 0 set by the insert.
            script.AppendLine("	+ N'FROM tmpPostWorkOrders AS tmp INNER JOIN' + @crlf")
            script.AppendLine("	+ N'  vwJobPaymentTotals ON tmp.CustomerId = vwJobPaymentTotals.CustomerId ' + @crlf")
            script.AppendLine("	")
            script.AppendLine("set @script = replace(@script, N'tmpPostWorkOrders', quotename(@tmpTable))")
            script.AppendLine("exec sp_executesql @script")
            script.AppendLine("")
            script.AppendLine("--Update production time")
            script.AppendLine("set @script = ")
            script.AppendLine("	  N'UPDATE tmpPostWorkOrders ' + @crlf")
            script.AppendLine("	+ N'SET ProductionTime = t.ProductionTime ' + @crlf")
            script.AppendLine("	+ N'FROM tmpPostWorkOrders INNER JOIN ' + @crlf")
            ' Minutes are summed per customer over all timestamp rows with event id 4 and both
            ' times filled in. Customers without such rows do not match the join and keep a
            ' ProductionTime of 0.
            script.AppendLine("	+ N'  (SELECT CustomerId, SUM(dbo.fnTimeDurationInMinutes(StartTime, EndTime)) AS ProductionTime ' + @crlf")
            script.AppendLine("	+ N'  FROM tblTimeStamps ' + @crlf")
            script.AppendLine("	+ N'  WHERE (StartTime IS NOT NULL) AND (EndTime IS NOT NULL) AND (TimeStampEventId = 4) ' + @crlf")
            script.AppendLine("	+ N'  GROUP BY CustomerId ' + @crlf")
            script.AppendLine("	+ N'  HAVING (CustomerId IS NOT NULL)) AS t ON tmpPostWorkOrders.CustomerId = t.CustomerId ' + @crlf")
            script.AppendLine("")
            script.AppendLine("set @script = replace(@script, N'tmpPostWorkOrders', quotename(@tmpTable))")
            script.AppendLine("exec sp_executesql @script")
            script.AppendLine("")
            script.AppendLine("end try begin catch")
            script.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' As in usptmpPostWorkOrders, the error is raised again with the failing line
            ' appended, so a failure in any step reaches the caller.
            script.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            script.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            script.AppendLine("end catch")

        End If

        Return script.ToString

    End Function

End Class
