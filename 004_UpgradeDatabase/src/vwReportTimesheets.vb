' Builds the CREATE VIEW text for vwReportTimesheets, a report view with one row per slice of
' timesheet minutes. A row is either tied to a job or stands alone: live customer jobs, history
' records and custom job dates give job rows, and clock and break events give standalone rows. The
' constructor passes the view name and both databases to TableBase and sets the inherited IsView
' flag. Create_Table_Sql checks the version; at 1.0.200 or later it calls Drop_Object and returns
' thirteen SELECT branches joined by UNION ALL, and below that it returns an empty string. Each
' job family and the break family has regular, overtime and double-time branches, so one timestamp
' can give up to three rows, each with its own minute count and payroll item.
Imports SSSettings

''' <summary>
''' The class has no fields of its own. Everything it needs reaches TableBase through the
''' constructor, and its one override is the SQL generator below. That method builds a string, and
''' its only other action is the Drop_Object call.
''' </summary>
Public Class vwReportTimesheets
    Inherits TableBase

    ''' <summary>
    ''' The name passed to MyBase.New must match the [dbo].[vwReportTimesheets] name hard-coded in
    ''' the CREATE VIEW text, so a rename has to change both. pSource and pTarget are declared
    ''' ByRef, which would let a callee reassign the caller's variables; this constructor only
    ''' forwards them and keeps no copy.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportTimesheets", pSource, pTarget)
        ' IsView is set only after MyBase.New has returned, so the base constructor runs while the
        ' flag still has its default. Code in TableBase that reads IsView sees True only if it
        ' runs after construction.
        Me.IsView = True
    End Sub
    ''' <summary>
    ''' Returns the full CREATE VIEW statement when pCheckVerision parses as a System.Version of
    ''' 1.0.200 or later, and an empty string otherwise. Callers must treat an empty result as
    ''' nothing to execute. A null or malformed version string makes the Version constructor throw
    ''' before anything else runs, Drop_Object included.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        ' All SQL is collected in this one builder and returned at the end. Nothing is executed
        ' here, so the statement takes effect only if the caller runs the returned text.
        Dim output As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.200") Then
            ' Drop_Object is inherited and is called before any SQL is assembled. It runs on every
            ' call that passes the version check, whether or not the caller later executes the
            ' returned text. It is never reached on the empty-string path.
            Drop_Object()

            ' UNION ALL matches columns by position, so every SELECT below must list the same
            ' number of columns in the same order. The aliases of this first branch become the
            ' view's column names, and aliases in later branches only document intent. Adding a
            ' column means inserting it at the same position in all thirteen branches.
            output.AppendLine("CREATE VIEW [dbo].[vwReportTimesheets] AS")
            ' Each piece goes through AppendLine, which ends it with a newline. The -- comments
            ' embedded in the view text depend on that: with a plain Append, a comment would run
            ' on and swallow the SELECT that follows it.
            output.AppendLine("--Active job records regular minutes")
            ' Job fields come from c, the job row in tblCustomer. Customer Name, Customer Notes
            ' and the twelve customer user fields come from c1, the tblCustomer row that
            ' c.ParentId points to, so each job is reported next to its parent customer.
            output.AppendLine("SELECT c1.CName AS [Customer Name], c.CName AS [Job Name], dbo.fnFormatYesNo(c.CIsActive) AS Active, c.CClass AS Class, ")
            output.AppendLine("c.CCompanyName AS Company, c.CSalutation AS Salutation, c.CFirstName AS [First Name], ")
            output.AppendLine("c.CMiddleName AS [Middle Name], c.CLastName AS [Last Name], c.CBAddr1 AS [Bill Address 1], ")
            output.AppendLine("c.CBAddr2 AS [Bill Address 2], c.CBAddr3 AS [Bill Address 3], c.CBAddr4 AS [Bill Address 4], ")
            ' The combined city, state and zip column comes from dbo.fnFormatCityStateZip, while
            ' the three raw parts are also exposed on their own. The service address below follows
            ' the same pattern, so both forms stay available to report users.
            output.AppendLine("dbo.fnFormatCityStateZip(c.CBCity, c.CBState, c.CBPostalCode) AS [Bill Address City State Zip], c.CBCity AS [Bill City], ")
            output.AppendLine("c.CBState AS [Bill State], c.CBPostalCode AS [Bill Zip Code], c.CBCountry AS [Bill Country], ")
            output.AppendLine("c.CSAddr1 AS [Service Address 1], c.CSAddr2 AS [Service Address 2], c.CSAddr3 AS [Service Address 3], c.CSAddr4 AS [Service Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CSCity, c.CSState, c.CSPostalCode) AS [Service Address City State Zip], c.CSCity AS [Service City], ")
            output.AppendLine("c.CSState AS [Service State], c.CSPostalCode As [Service Zip Code], c.CSCountry As [Service Country], c.CPhone As Phone, ")
            ' The SMS opt-in flag and the Active and Allow Marketing flags go through
            ' dbo.fnFormatYesNo. The SMS number and the other contact columns are passed through
            ' unchanged.
            output.AppendLine("c.CAltPhone AS [Alternate Phone], c.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("c.CFax As Fax, c.CEMail As [Billing E-Mail], c.CSEMail As [Service E-Mail], c.CContact As Contact, ")
            output.AppendLine("c.CAltContact AS [Alternate Contact], c.CTypeRef As Type, c.CTermsRef As Terms, c.CSalesRepRef As [Sales Rep], ")
            output.AppendLine("c.COpenBalance AS Balance, c.CSalesTaxCodeRef As [Sales Tax Code], c.CItemSalesTaxRef As [Item Sales Tax Code], ")
            ' Sales Tax Percent comes from the LEFT-joined tblSalesTax. A job whose
            ' CItemSalesTaxRef has no match therefore shows NULL here, even though the tax columns
            ' below treat a missing percent as zero.
            output.AppendLine("tblSalesTax.CItemSalesTaxPercent As [Sales Tax Percent], c.CPriceLevel As [Price Level], c.CLocation As Location, ")
            output.AppendLine("c.CMapCode AS [Map Code], c.CResaleNumber As [Resale Number], c.CAccountNumber As [Account Number], ")
            ' Customer Notes reads the parent's c1.CNote, not the job's own note. Job Status is
            ' the CJobStatus value passed through dbo.fnJobStatusToString.
            output.AppendLine("c.CCreditLimit AS [Credit Limit], c1.CNote As [Customer Notes], dbo.fnJobStatusToString(c.CJobStatus) As [Job Status], ")
            output.AppendLine("c.CJobStartDate AS [Job Start Date], c.CJobProjEndDate As [Job Projected End Date], c.CJobEndDate As [Job End Date], ")
            output.AppendLine("c.CJobPO AS [Internal PO], c.CJobCustPO AS [Customer PO], c.CJobDesc As [Job Description], c.CJobTypeRef As [Job Type], ")
            ' Job Amount and the other money columns read vwJobTotals, which is LEFT-joined on
            ' CustomerId. A job with no totals row still appears, with those columns NULL.
            output.AppendLine("c.CJobInvoice AS [Invoice Number], c.CJobInstructions As [Job Instructions], dbo.fnFormatCurrency(vwJobTotals.Total) As [Job Amount], ")
            ' Tax is TaxableAmount times the stored percent, and COALESCE turns a missing percent
            ' into 0. The percent is used directly as a multiplier, with no division by 100. With
            ' TaxableAmount 100 and a percent of 0.08 the tax is 8, and with no tblSalesTax match
            ' it is 0. If TaxableAmount itself is NULL, the product stays NULL.
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) As [Job Tax], ")
            ' Job Total repeats the tax expression and adds Total. With Total 250, TaxableAmount
            ' 100 and a percent of 0.08, it gives 8 + 250 = 258. The tax is recomputed here
            ' because a SELECT list cannot refer to an alias defined in the same list, so the two
            ' expressions must always be edited together.
            output.AppendLine("dbo.fnFormatCurrency((vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total) As [Job Total], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount) As [Job Taxable Amount], dbo.fnFormatCurrency(vwJobTotals.NonTaxableAmount) As [Job Non Taxable Amount], ")
            ' u1 and u2 are two separate aliases of tblUser, joined on SchedUserId and on
            ' CompletedBy, so the scheduled employee and the completing employee can differ. Both
            ' are LEFT joins, so a missing user gives NULL initials instead of dropping the row.
            output.AppendLine("dbo.fnFormatYesNo(c.CMktgAllow) As [Allow Marketing], tblMarketing.MCampaign As [Marketing Campaign], u1.UInitial As [Scheduled Employee], ")
            output.AppendLine("c.SchedDate As [Scheduled Date], dbo.fnFormatTimeToDateTime(c.SchedStart) As [Scheduled Start Time], ")
            ' The difference is cast to Decimal(18, 2) before it is divided by 60, so fractional
            ' hours survive. If SchedStart and SchedEnd hold integer minutes, 90 / 60 would give 1
            ' in integer arithmetic, while 90.00 / 60 gives 1.5. If either end is NULL, the whole
            ' value is NULL.
            output.AppendLine("dbo.fnFormatTimeToDateTime(c.SchedEnd) As [Scheduled End Time], CAST((c.SchedEnd - c.SchedStart) As Decimal(18, 2)) / 60 As [Scheduled Hours], ")
            output.AppendLine("u2.UInitial AS [Completed By], c.CompletedDate AS [Completed Date], ")
            output.AppendLine("dbo.fnRecurToString(c.SchedRecur) As Recurring, c.SchedRecurDesc As [Recurring Description], ")
            ' All timesheet columns come from the derived table t, which has one row per
            ' tblTimestamps record whose CustomerId matches the job. t is inner-joined, so a job
            ' with no timestamps does not appear in this branch at all.
            output.AppendLine("t.TmType As [Timesheet Type], t.UInitial As [Timesheet Employee], t.TmDate As [Timesheet Date], ")
            ' Timesheet Minutes and the hh:mm column both read t.TmMins. Whichever minute kind the
            ' branch put into TmMins therefore drives both columns, and they cannot disagree.
            output.AppendLine("t.TmStart As [Timesheet Start], t.TmEnd As [Timesheet End], t.TmMins As [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc As [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("c.CTargetPest As [Target Pest], c1.CUDF1 As [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 As [Customer User Definable Field 2], c1.CUDF3 As [Customer User Definable Field 3], ")
            output.AppendLine("c1.CUDF4 As [Customer User Definable Field 4], c1.CUDF5 As [Customer User Definable Field 5], ")
            output.AppendLine("c1.CUDF6 As [Customer User Definable Field 6], c1.CUDF7 As [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 As [Customer User Definable Field 8], c1.CUDF9 As [Customer User Definable Field 9], ")
            output.AppendLine("c1.CUDF10 As [Customer User Definable Field 10], c1.CUDF11 As [Customer User Definable Field 11], ")
            output.AppendLine("c1.CUDF12 As [Customer User Definable Field 12], c.JUDF1 As [Job User Definable Field 1], c.JUDF2 As [Job User Definable Field 2], ")
            output.AppendLine("c.JUDF3 As [Job User Definable Field 3], c.JUDF4 As [Job User Definable Field 4], c.JUDF5 As [Job User Definable Field 5], ")
            output.AppendLine("c.JUDF6 As [Job User Definable Field 6], c.JUDF7 As [Job User Definable Field 7], c.JUDF8 As [Job User Definable Field 8], ")
            output.AppendLine("c.JUDF9 As [Job User Definable Field 9], c.JUDF10 As [Job User Definable Field 10], c.JUDF11 As [Job User Definable Field 11], ")
            ' The create time goes through CONVERT style 120, a text form that stops at whole
            ' seconds, and is then cast back to datetime, which drops the fractional seconds. A
            ' stored time ending in .537 seconds comes back ending in .000. This is the last
            ' column, so it has no trailing comma before FROM.
            output.AppendLine("c.JUDF12 As [Job User Definable Field 12], Cast(Convert(varchar(50), c.CCreateDateTime, 120) As datetime) As [Create Date/Time]")
            ' Only the job row c is unconditional in this FROM clause. Anything joined with LEFT
            ' OUTER JOIN may be missing, while the INNER JOIN to c1 and the final JOIN to t both
            ' drop rows that have no match.
            output.AppendLine("FROM tblCustomer As c LEFT OUTER JOIN")
            output.AppendLine("vwJobTotals On c.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN")
            output.AppendLine("tblSalesTax On c.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
            ' Because this is an INNER JOIN on c.ParentId, a tblCustomer row with a NULL or
            ' unmatched ParentId never appears here, so only rows that have a parent are reported.
            ' The condition touches only c and c1, so it does not null out the left-joined totals
            ' and tax rows that come before it.
            output.AppendLine("tblCustomer As c1 On c.ParentId = c1.CustomerId LEFT OUTER JOIN")
            output.AppendLine("tblUser AS u1 ON c.SchedUserId = u1.UserId LEFT OUTER JOIN")
            output.AppendLine("tblUser AS u2 ON c.CompletedBy = u2.UserId LEFT OUTER JOIN")
            ' The trailing JOIN ( opens the derived table t. A plain JOIN is an inner join, and it
            ' is this join that limits the branch to jobs that have timestamps.
            output.AppendLine("tblMarketing On c.MarketingId = tblMarketing.MarketingId JOIN (")
            ' TmType uses a correlated scalar subquery instead of a join. A timestamp whose
            ' TimestampEventId has no tblTimeStampEvents row still appears, with a NULL type,
            ' whereas more than one row with the same Id would make the query fail at run time.
            output.AppendLine("Select CustomerId, StartTime As TmStart, EndTime As TmEnd, (Select Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType, ")
            ' When fnDateOnly(StartTime) is NULL, TmDate falls back to fnDateOnly(EndTime), so a
            ' timestamp with only an end still gets a date. Otherwise the ELSE branch returns
            ' StartTime itself, not its fnDateOnly result. Every branch repeats this same
            ' expression.
            output.AppendLine("	(Case When dbo.fnDateOnly(StartTime) Is NULL Then dbo.fnDateOnly(EndTime) Else StartTime End) As TmDate, u.UInitial, Description As TmDesc, ")
            output.AppendLine("	Case ")
            ' When all three stored minute counts are zero, the row falls back to
            ' dbo.fnTimeDurationInMinutes over the start and end times. Otherwise only RegularMins
            ' is reported here, because overtime and double time get branches of their own.
            ' Example: 480, 60 and 0 sum to 540, so this branch shows 480. If any of the three is
            ' NULL, the sum is NULL, the WHEN test is not true, and RegularMins is returned as it
            ' is.
            output.AppendLine("		When RegularMins + OvertimeMins + DoubleTimeMins = 0 Then dbo.fnTimeDurationInMinutes(StartTime, EndTime) ")
            output.AppendLine("		Else RegularMins")
            output.AppendLine("	End As TmMins, ")
            ' This branch reports PayrollItem. The overtime and double-time branches use
            ' OvertimePayrollItem and DoubleTimePayrollItem instead, so each minute kind carries
            ' its own payroll item.
            output.AppendLine("	PayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            ' u is inner-joined on EmployeeId, so a timestamp whose employee has no tblUser row is
            ' dropped from every branch that uses this join.
            output.AppendLine("FROM tblTimestamps As ts JOIN")
            output.AppendLine("tblUser As u On ts.EmployeeId = u.UserId")
            ' This family joins on CustomerId, the history family on HistoryId and the custom-date
            ' family on CustomDateId. Which family a timestamp lands in depends on which of those
            ' keys it carries, and a timestamp with both a CustomerId and a CustomDateId matches
            ' both the live and the custom-date families.
            output.AppendLine(") As t On c.CustomerId = t.CustomerId ")
            output.AppendLine("")
            ' UNION ALL keeps duplicate rows and skips the de-duplicating sort that UNION would
            ' need. A timestamp split into regular and overtime rows yields both rows, and two
            ' identical rows from different timestamps are also kept apart rather than merged.
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' This branch repeats the live-job columns and joins unchanged. Only the derived table
            ' differs: it takes OvertimeMins and OvertimePayrollItem and keeps only timestamps
            ' with nonzero overtime.
            output.AppendLine("--Active job records overtime minutes")
            output.AppendLine("SELECT c1.CName AS [Customer Name], c.CName AS [Job Name], dbo.fnFormatYesNo(c.CIsActive) AS Active, c.CClass AS Class, ")
            output.AppendLine("c.CCompanyName AS Company, c.CSalutation AS Salutation, c.CFirstName AS [First Name], ")
            output.AppendLine("c.CMiddleName AS [Middle Name], c.CLastName AS [Last Name], c.CBAddr1 AS [Bill Address 1], ")
            output.AppendLine("c.CBAddr2 AS [Bill Address 2], c.CBAddr3 AS [Bill Address 3], c.CBAddr4 AS [Bill Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CBCity, c.CBState, c.CBPostalCode) AS [Bill Address City State Zip], c.CBCity AS [Bill City], ")
            output.AppendLine("c.CBState AS [Bill State], c.CBPostalCode AS [Bill Zip Code], c.CBCountry AS [Bill Country], ")
            output.AppendLine("c.CSAddr1 AS [Service Address 1], c.CSAddr2 AS [Service Address 2], c.CSAddr3 AS [Service Address 3], c.CSAddr4 AS [Service Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CSCity, c.CSState, c.CSPostalCode) AS [Service Address City State Zip], c.CSCity AS [Service City], ")
            output.AppendLine("c.CSState AS [Service State], c.CSPostalCode As [Service Zip Code], c.CSCountry As [Service Country], c.CPhone As Phone, ")
            output.AppendLine("c.CAltPhone AS [Alternate Phone], c.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("c.CFax As Fax, c.CEMail As [Billing E-Mail], c.CSEMail As [Service E-Mail], c.CContact As Contact, ")
            output.AppendLine("c.CAltContact AS [Alternate Contact], c.CTypeRef As Type, c.CTermsRef As Terms, c.CSalesRepRef As [Sales Rep], ")
            output.AppendLine("c.COpenBalance AS Balance, c.CSalesTaxCodeRef As [Sales Tax Code], c.CItemSalesTaxRef As [Item Sales Tax Code], ")
            output.AppendLine("tblSalesTax.CItemSalesTaxPercent As [Sales Tax Percent], c.CPriceLevel As [Price Level], c.CLocation As Location, ")
            output.AppendLine("c.CMapCode AS [Map Code], c.CResaleNumber As [Resale Number], c.CAccountNumber As [Account Number], ")
            output.AppendLine("c.CCreditLimit AS [Credit Limit], c1.CNote As [Customer Notes], dbo.fnJobStatusToString(c.CJobStatus) As [Job Status], ")
            output.AppendLine("c.CJobStartDate AS [Job Start Date], c.CJobProjEndDate As [Job Projected End Date], c.CJobEndDate As [Job End Date], ")
            output.AppendLine("c.CJobPO AS [Internal PO], c.CJobCustPO AS [Customer PO], c.CJobDesc As [Job Description], c.CJobTypeRef As [Job Type], ")
            output.AppendLine("c.CJobInvoice AS [Invoice Number], c.CJobInstructions As [Job Instructions], dbo.fnFormatCurrency(vwJobTotals.Total) As [Job Amount], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) As [Job Tax], ")
            output.AppendLine("dbo.fnFormatCurrency((vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total) As [Job Total], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount) As [Job Taxable Amount], dbo.fnFormatCurrency(vwJobTotals.NonTaxableAmount) As [Job Non Taxable Amount], ")
            output.AppendLine("dbo.fnFormatYesNo(c.CMktgAllow) As [Allow Marketing], tblMarketing.MCampaign As [Marketing Campaign], u1.UInitial As [Scheduled Employee], ")
            output.AppendLine("c.SchedDate As [Scheduled Date], dbo.fnFormatTimeToDateTime(c.SchedStart) As [Scheduled Start Time], ")
            output.AppendLine("dbo.fnFormatTimeToDateTime(c.SchedEnd) As [Scheduled End Time], CAST((c.SchedEnd - c.SchedStart) As Decimal(18, 2)) / 60 As [Scheduled Hours], ")
            output.AppendLine("u2.UInitial AS [Completed By], c.CompletedDate AS [Completed Date], ")
            output.AppendLine("dbo.fnRecurToString(c.SchedRecur) As Recurring, c.SchedRecurDesc As [Recurring Description], ")
            output.AppendLine("t.TmType As [Timesheet Type], t.UInitial As [Timesheet Employee], t.TmDate As [Timesheet Date], ")
            output.AppendLine("t.TmStart As [Timesheet Start], t.TmEnd As [Timesheet End], t.TmMins As [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc As [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("c.CTargetPest As [Target Pest], c1.CUDF1 As [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 As [Customer User Definable Field 2], c1.CUDF3 As [Customer User Definable Field 3], ")
            output.AppendLine("c1.CUDF4 As [Customer User Definable Field 4], c1.CUDF5 As [Customer User Definable Field 5], ")
            output.AppendLine("c1.CUDF6 As [Customer User Definable Field 6], c1.CUDF7 As [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 As [Customer User Definable Field 8], c1.CUDF9 As [Customer User Definable Field 9], ")
            output.AppendLine("c1.CUDF10 As [Customer User Definable Field 10], c1.CUDF11 As [Customer User Definable Field 11], ")
            output.AppendLine("c1.CUDF12 As [Customer User Definable Field 12], c.JUDF1 As [Job User Definable Field 1], c.JUDF2 As [Job User Definable Field 2], ")
            output.AppendLine("c.JUDF3 As [Job User Definable Field 3], c.JUDF4 As [Job User Definable Field 4], c.JUDF5 As [Job User Definable Field 5], ")
            output.AppendLine("c.JUDF6 As [Job User Definable Field 6], c.JUDF7 As [Job User Definable Field 7], c.JUDF8 As [Job User Definable Field 8], ")
            output.AppendLine("c.JUDF9 As [Job User Definable Field 9], c.JUDF10 As [Job User Definable Field 10], c.JUDF11 As [Job User Definable Field 11], ")
            output.AppendLine("c.JUDF12 As [Job User Definable Field 12], Cast(Convert(varchar(50), c.CCreateDateTime, 120) As datetime) As [Create Date/Time]")
            output.AppendLine("FROM tblCustomer As c LEFT OUTER JOIN")
            output.AppendLine("vwJobTotals On c.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN")
            output.AppendLine("tblSalesTax On c.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
            output.AppendLine("tblCustomer As c1 On c.ParentId = c1.CustomerId LEFT OUTER JOIN")
            output.AppendLine("tblUser AS u1 ON c.SchedUserId = u1.UserId LEFT OUTER JOIN")
            output.AppendLine("tblUser AS u2 ON c.CompletedBy = u2.UserId LEFT OUTER JOIN")
            output.AppendLine("tblMarketing On c.MarketingId = tblMarketing.MarketingId JOIN (")
            output.AppendLine("Select CustomerId, StartTime As TmStart, EndTime As TmEnd, (Select Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType, ")
            output.AppendLine("	(Case When dbo.fnDateOnly(StartTime) Is NULL Then dbo.fnDateOnly(EndTime) Else StartTime End) As TmDate, u.UInitial, Description As TmDesc, ")
            ' TmMins here is OvertimeMins as stored, with no zero-sum fallback. Continuing the
            ' 480, 60, 0 example, this branch adds one more row showing 60 minutes.
            output.AppendLine("	OvertimeMins As TmMins, ")
            ' OvertimePayrollItem is qualified with ts and ServiceItem is not, but both come from
            ' tblTimestamps, the only table in this subquery that the code reads them from.
            output.AppendLine("	ts.OvertimePayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            output.AppendLine("FROM tblTimestamps As ts JOIN")
            output.AppendLine("tblUser As u On ts.EmployeeId = u.UserId")
            ' Only timestamps with nonzero overtime reach this branch. Negative values also pass
            ' the <> 0 test, while a NULL OvertimeMins fails it and gives no row.
            output.AppendLine("WHERE OvertimeMins <> 0")
            output.AppendLine(") As t On c.CustomerId = t.CustomerId ")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' This is the third live-job branch, the same as the overtime branch except that
            ' DoubleTimeMins and DoubleTimePayrollItem take the place of the overtime values.
            output.AppendLine("--Active job records double time minutes")
            output.AppendLine("SELECT c1.CName AS [Customer Name], c.CName AS [Job Name], dbo.fnFormatYesNo(c.CIsActive) AS Active, c.CClass AS Class, ")
            output.AppendLine("c.CCompanyName AS Company, c.CSalutation AS Salutation, c.CFirstName AS [First Name], ")
            output.AppendLine("c.CMiddleName AS [Middle Name], c.CLastName AS [Last Name], c.CBAddr1 AS [Bill Address 1], ")
            output.AppendLine("c.CBAddr2 AS [Bill Address 2], c.CBAddr3 AS [Bill Address 3], c.CBAddr4 AS [Bill Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CBCity, c.CBState, c.CBPostalCode) AS [Bill Address City State Zip], c.CBCity AS [Bill City], ")
            output.AppendLine("c.CBState AS [Bill State], c.CBPostalCode AS [Bill Zip Code], c.CBCountry AS [Bill Country], ")
            output.AppendLine("c.CSAddr1 AS [Service Address 1], c.CSAddr2 AS [Service Address 2], c.CSAddr3 AS [Service Address 3], c.CSAddr4 AS [Service Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CSCity, c.CSState, c.CSPostalCode) AS [Service Address City State Zip], c.CSCity AS [Service City], ")
            output.AppendLine("c.CSState AS [Service State], c.CSPostalCode As [Service Zip Code], c.CSCountry As [Service Country], c.CPhone As Phone, ")
            output.AppendLine("c.CAltPhone AS [Alternate Phone], c.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("c.CFax As Fax, c.CEMail As [Billing E-Mail], c.CSEMail As [Service E-Mail], c.CContact As Contact, ")
            output.AppendLine("c.CAltContact AS [Alternate Contact], c.CTypeRef As Type, c.CTermsRef As Terms, c.CSalesRepRef As [Sales Rep], ")
            output.AppendLine("c.COpenBalance AS Balance, c.CSalesTaxCodeRef As [Sales Tax Code], c.CItemSalesTaxRef As [Item Sales Tax Code], ")
            output.AppendLine("tblSalesTax.CItemSalesTaxPercent As [Sales Tax Percent], c.CPriceLevel As [Price Level], c.CLocation As Location, ")
            output.AppendLine("c.CMapCode AS [Map Code], c.CResaleNumber As [Resale Number], c.CAccountNumber As [Account Number], ")
            output.AppendLine("c.CCreditLimit AS [Credit Limit], c1.CNote As [Customer Notes], dbo.fnJobStatusToString(c.CJobStatus) As [Job Status], ")
            output.AppendLine("c.CJobStartDate AS [Job Start Date], c.CJobProjEndDate As [Job Projected End Date], c.CJobEndDate As [Job End Date], ")
            output.AppendLine("c.CJobPO AS [Internal PO], c.CJobCustPO AS [Customer PO], c.CJobDesc As [Job Description], c.CJobTypeRef As [Job Type], ")
            output.AppendLine("c.CJobInvoice AS [Invoice Number], c.CJobInstructions As [Job Instructions], dbo.fnFormatCurrency(vwJobTotals.Total) As [Job Amount], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) As [Job Tax], ")
            output.AppendLine("dbo.fnFormatCurrency((vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total) As [Job Total], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount) As [Job Taxable Amount], dbo.fnFormatCurrency(vwJobTotals.NonTaxableAmount) As [Job Non Taxable Amount], ")
            output.AppendLine("dbo.fnFormatYesNo(c.CMktgAllow) As [Allow Marketing], tblMarketing.MCampaign As [Marketing Campaign], u1.UInitial As [Scheduled Employee], ")
            output.AppendLine("c.SchedDate As [Scheduled Date], dbo.fnFormatTimeToDateTime(c.SchedStart) As [Scheduled Start Time], ")
            output.AppendLine("dbo.fnFormatTimeToDateTime(c.SchedEnd) As [Scheduled End Time], CAST((c.SchedEnd - c.SchedStart) As Decimal(18, 2)) / 60 As [Scheduled Hours], ")
            output.AppendLine("u2.UInitial AS [Completed By], c.CompletedDate AS [Completed Date], ")
            output.AppendLine("dbo.fnRecurToString(c.SchedRecur) As Recurring, c.SchedRecurDesc As [Recurring Description], ")
            output.AppendLine("t.TmType As [Timesheet Type], t.UInitial As [Timesheet Employee], t.TmDate As [Timesheet Date], ")
            output.AppendLine("t.TmStart As [Timesheet Start], t.TmEnd As [Timesheet End], t.TmMins As [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc As [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("c.CTargetPest As [Target Pest], c1.CUDF1 As [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 As [Customer User Definable Field 2], c1.CUDF3 As [Customer User Definable Field 3], ")
            output.AppendLine("c1.CUDF4 As [Customer User Definable Field 4], c1.CUDF5 As [Customer User Definable Field 5], ")
            output.AppendLine("c1.CUDF6 As [Customer User Definable Field 6], c1.CUDF7 As [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 As [Customer User Definable Field 8], c1.CUDF9 As [Customer User Definable Field 9], ")
            output.AppendLine("c1.CUDF10 As [Customer User Definable Field 10], c1.CUDF11 As [Customer User Definable Field 11], ")
            output.AppendLine("c1.CUDF12 As [Customer User Definable Field 12], c.JUDF1 As [Job User Definable Field 1], c.JUDF2 As [Job User Definable Field 2], ")
            output.AppendLine("c.JUDF3 As [Job User Definable Field 3], c.JUDF4 As [Job User Definable Field 4], c.JUDF5 As [Job User Definable Field 5], ")
            output.AppendLine("c.JUDF6 As [Job User Definable Field 6], c.JUDF7 As [Job User Definable Field 7], c.JUDF8 As [Job User Definable Field 8], ")
            output.AppendLine("c.JUDF9 As [Job User Definable Field 9], c.JUDF10 As [Job User Definable Field 10], c.JUDF11 As [Job User Definable Field 11], ")
            output.AppendLine("c.JUDF12 As [Job User Definable Field 12], Cast(Convert(varchar(50), c.CCreateDateTime, 120) As datetime) As [Create Date/Time]")
            output.AppendLine("FROM tblCustomer As c LEFT OUTER JOIN")
            output.AppendLine("vwJobTotals On c.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN")
            output.AppendLine("tblSalesTax On c.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
            output.AppendLine("tblCustomer As c1 On c.ParentId = c1.CustomerId LEFT OUTER JOIN")
            output.AppendLine("tblUser AS u1 ON c.SchedUserId = u1.UserId LEFT OUTER JOIN")
            output.AppendLine("tblUser AS u2 ON c.CompletedBy = u2.UserId LEFT OUTER JOIN")
            output.AppendLine("tblMarketing On c.MarketingId = tblMarketing.MarketingId JOIN (")
            output.AppendLine("Select CustomerId, StartTime As TmStart, EndTime As TmEnd, (Select Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType, ")
            output.AppendLine("	(Case When dbo.fnDateOnly(StartTime) Is NULL Then dbo.fnDateOnly(EndTime) Else StartTime End) As TmDate, u.UInitial, Description As TmDesc, ")
            ' TmMins is the stored DoubleTimeMins, with no fallback. The duration function is used
            ' only in the regular branches, when all three counts are zero.
            output.AppendLine("	DoubleTimeMins As TmMins, ")
            output.AppendLine("	ts.DoubleTimePayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            output.AppendLine("FROM tblTimestamps As ts JOIN")
            output.AppendLine("tblUser As u On ts.EmployeeId = u.UserId")
            ' With DoubleTimeMins 0, the 480, 60, 0 timestamp is filtered out here. It therefore
            ' gives exactly two rows across the three live-job branches: 480 regular minutes and
            ' 60 overtime minutes.
            output.AppendLine("WHERE DoubleTimeMins <> 0")
            output.AppendLine(") As t On c.CustomerId = t.CustomerId ")
            output.AppendLine("")
            ' The history family starts after this UNION ALL. Its columns must still line up one
            ' for one with the live-job branches, even though many of them come from different
            ' tables.
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' History branches read job fields from h, a tblHistory row. Active, the SMS fields,
            ' Balance and the customer user fields still come from the current parent c1, so those
            ' columns show the parent's present values next to the values stored on the history
            ' row.
            output.AppendLine("--History records regular minutes")
            output.AppendLine("Select c1.CName As [Customer Name], h.CName As [Job Name], dbo.fnFormatYesNo(c1.CIsActive) As Active, h.CClass As Class, h.CCompanyName As Company, h.CSalutation As Salutation, ")
            output.AppendLine("h.CFirstName As [First Name], h.CMiddleName As [Middle Name], h.CLastName As [Last Name], h.CBAddr1 As [Bill Address 1], h.CBAddr2 As [Bill Address 2], ")
            output.AppendLine("h.CBAddr3 As [Bill Address 3], h.CBAddr4 As [Bill Address 4], dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) AS [Bill Address City State Zip], h.CBCity AS [Bill City], h.CBState AS [Bill State], ")
            output.AppendLine("h.CBPostalCode AS [Bill Zip Code], h.CBCountry AS [Bill Country], h.CSAddr1 AS [Service Address 1], h.CSAddr2 AS [Service Address 2], ")
            output.AppendLine("h.CSAddr3 AS [Service Address 3], h.CSAddr4 AS [Service Address 4], dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) AS [Service Address City State Zip], h.CSCity As [Service City], ")
            output.AppendLine("h.CSState As [Service State], h.CSPostalCode As [Service Zip Code], h.CSCountry As [Service Country], h.CPhone As Phone, h.CAltPhone As [Alternate Phone], ")
            ' The SMS number and opt-in come from the parent c1 here, whereas the live and
            ' custom-date families read them from the job row c.
            output.AppendLine("c1.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c1.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("h.CFax As Fax, h.CEMail As [Billing E-Mail], h.CSEMail As [Service E-Mail], h.CContact As Contact, h.CAltContact As [Alternate Contact], h.CTypeRef As Type, h.CTermsRef As Terms, ")
            ' Balance is the parent's COpenBalance in this family, while the live branches use the
            ' job row's COpenBalance.
            output.AppendLine("h.CSalesRepRef As [Sales Rep], c1.COpenBalance As Balance, h.CSalesTaxCodeRef As [Sales Tax Code], h.CItemSalesTaxRef As [Item Sales Tax Code], ")
            ' The tax percent here comes from v, the vwGetHistoryItemTotals row for the history
            ' record, instead of tblSalesTax. That is why this family has no join on
            ' CItemSalesTaxRef.
            output.AppendLine("v.SalesTaxPercent As [Sales Tax Percent], h.CPriceLevel As [Price Level], h.CLocation As Location, h.CMapCode As [Map Code], ")
            ' Customer Notes reads h.CNote in this family, whereas the live and custom-date
            ' families read the parent's c1.CNote.
            output.AppendLine("h.CResaleNumber As [Resale Number], h.CAccountNumber As [Account Number], h.CCreditLimit As [Credit Limit], h.CNote As [Customer Notes], ")
            output.AppendLine("dbo.fnJobStatusToString(h.CJobStatus) As [Job Status], h.CJobStartDate As [Job Start Date], h.CJobProjEndDate As [Job Projected End Date], ")
            output.AppendLine("h.CJobEndDate As [Job End Date], h.CJobPO As [Internal PO], h.CJobCustPO As [Customer PO], h.CJobDesc As [Job Description], h.CJobTypeRef As [Job Type], h.CJobInvoice As [Invoice Number], ")
            ' The tax arithmetic matches the live branches, with COALESCE on v.SalesTaxPercent. v
            ' is LEFT-joined, so a history record without a totals row shows NULL in every money
            ' column, tax included, because NULL times 0 is still NULL.
            output.AppendLine("h.CJobInstructions As [Job Instructions], dbo.fnFormatCurrency(v.Total) As [Job Amount], dbo.fnFormatCurrency(v.TaxableAmount * COALESCE(v.SalesTaxPercent, 0)) As [Job Tax], ")
            output.AppendLine("dbo.fnFormatCurrency(v.TaxableAmount * COALESCE(v.SalesTaxPercent, 0) + v.Total) As [Job Total], dbo.fnFormatCurrency(v.TaxableAmount) ")
            output.AppendLine("As [Job Taxable Amount], dbo.fnFormatCurrency(v.NonTaxableAmount) As [Job Non Taxable Amount], dbo.fnFormatYesNo(h.CMktgAllow) As [Allow Marketing], ")
            ' Scheduled Employee and Completed By both read h.CompleteUser. The scheduled date and
            ' times are all cut from the two ScheduledStart and ScheduledEnd values, through
            ' dbo.fnDateOnly and dbo.fnTimeOnlyToDateTime, rather than read from separate date and
            ' time columns.
            output.AppendLine("h.CMktgCampaign As [Marketing Campaign], h.CompleteUser As [Scheduled Employee], dbo.fnDateOnly(h.ScheduledStart) As [Scheduled Date], dbo.fnTimeOnlyToDateTime(h.ScheduledStart) As [Scheduled Start Time], ")
            ' Scheduled Hours takes its minutes from dbo.fnTimeDurationInMinutes instead of a
            ' subtraction, then applies the same cast-then-divide-by-60 step, so 90 minutes gives
            ' 1.5.
            output.AppendLine("dbo.fnTimeOnlyToDateTime(h.ScheduledEnd) As [Scheduled End Time], CAST(dbo.fnTimeDurationInMinutes(h.ScheduledStart, h.ScheduledEnd) As Decimal(18, 2)) / 60 As [Scheduled Hours], ")
            output.AppendLine("h.CompleteUser AS [Completed By], h.CompleteDate AS [Completed Date], ")
            output.AppendLine("dbo.fnRecurToString(h.CompleteRecur) As Recurring, h.CompleteRecurDesc As [Recurring Description], ")
            ' The derived table in this family names the initials TmEmployee rather than UInitial.
            ' So t.TmEmployee here and t.UInitial in the other job families must each match their
            ' own subquery if either alias is renamed.
            output.AppendLine("t.TmType As [Timesheet Type], t.TmEmployee As [Timesheet Employee], t.TmDate As [Timesheet Date], ")
            output.AppendLine("t.TmStart As [Timesheet Start], t.TmEnd As [Timesheet End], t.TmMins As [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc As [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("h.CTargetPest As [Target Pest], c1.CUDF1 As [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 As [Customer User Definable Field 2], c1.CUDF3 As [Customer User Definable Field 3], c1.CUDF4 As [Customer User Definable Field 4], ")
            output.AppendLine("c1.CUDF5 As [Customer User Definable Field 5], c1.CUDF6 As [Customer User Definable Field 6], c1.CUDF7 As [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 As [Customer User Definable Field 8], c1.CUDF9 As [Customer User Definable Field 9], c1.CUDF10 As [Customer User Definable Field 10], ")
            output.AppendLine("c1.CUDF11 As [Customer User Definable Field 11], c1.CUDF12 As [Customer User Definable Field 12], h.JUDF1 As [Job User Definable Field 1], ")
            output.AppendLine("h.JUDF2 As [Job User Definable Field 2], h.JUDF3 As [Job User Definable Field 3], h.JUDF4 As [Job User Definable Field 4], h.JUDF5 As [Job User Definable Field 5], ")
            output.AppendLine("h.JUDF6 As [Job User Definable Field 6], h.JUDF7 As [Job User Definable Field 7], h.JUDF8 As [Job User Definable Field 8], h.JUDF9 As [Job User Definable Field 9], ")
            output.AppendLine("h.JUDF10 As [Job User Definable Field 10], h.JUDF11 As [Job User Definable Field 11], h.JUDF12 As [Job User Definable Field 12], ")
            ' Create Date/Time uses the record's HistoryTimestamp instead of a create time on the
            ' job, trimmed to whole seconds by the same style-120 round trip.
            output.AppendLine("Cast(Convert(varchar(50), h.HistoryTimestamp, 120) As datetime) As [Create Date/Time]")
            ' v is LEFT-joined, while c1 on h.ParentId and the timestamp table t are inner joins.
            ' A history row therefore needs a parent customer and at least one timestamp with a
            ' matching HistoryId to appear.
            output.AppendLine("FROM tblHistory As h LEFT OUTER JOIN")
            output.AppendLine("vwGetHistoryItemTotals As v On h.HistoryId = v.HistoryId INNER JOIN")
            output.AppendLine("tblCustomer As c1 On h.ParentId = c1.CustomerId JOIN (")
            ' This subquery exposes HistoryId as its join key instead of CustomerId, so only
            ' timestamps linked to a history record reach this family.
            output.AppendLine("Select HistoryId, StartTime As TmStart, EndTime As TmEnd, (Select Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType, ")
            output.AppendLine("	(Case When dbo.fnDateOnly(StartTime) Is NULL Then dbo.fnDateOnly(EndTime) Else StartTime End) As TmDate, u.UInitial As TmEmployee, Description As TmDesc, ")
            output.AppendLine("	Case ")
            ' This is the same minute rule as the live regular branch. For example, 0, 0, 0 uses
            ' the computed duration, while 420, 30, 0 shows 420 and leaves the 30 to the overtime
            ' branch.
            output.AppendLine("		When RegularMins + OvertimeMins + DoubleTimeMins = 0 Then dbo.fnTimeDurationInMinutes(StartTime, EndTime) ")
            output.AppendLine("		Else RegularMins")
            output.AppendLine("	End As TmMins, ")
            output.AppendLine("	PayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            output.AppendLine("FROM tblTimestamps As ts JOIN")
            output.AppendLine("tblUser as u ON ts.EmployeeId = u.UserId")
            output.AppendLine(") AS t ON h.HistoryId = t.HistoryId ")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' This is the history overtime branch: the same columns and joins as the regular one,
            ' with the stored OvertimeMins and OvertimePayrollItem, limited to nonzero overtime.
            output.AppendLine("--History records overtime minutes")
            output.AppendLine("Select c1.CName As [Customer Name], h.CName As [Job Name], dbo.fnFormatYesNo(c1.CIsActive) As Active, h.CClass As Class, h.CCompanyName As Company, h.CSalutation As Salutation, ")
            output.AppendLine("h.CFirstName As [First Name], h.CMiddleName As [Middle Name], h.CLastName As [Last Name], h.CBAddr1 As [Bill Address 1], h.CBAddr2 As [Bill Address 2], ")
            output.AppendLine("h.CBAddr3 As [Bill Address 3], h.CBAddr4 As [Bill Address 4], dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) AS [Bill Address City State Zip], h.CBCity AS [Bill City], h.CBState AS [Bill State], ")
            output.AppendLine("h.CBPostalCode AS [Bill Zip Code], h.CBCountry AS [Bill Country], h.CSAddr1 AS [Service Address 1], h.CSAddr2 AS [Service Address 2], ")
            output.AppendLine("h.CSAddr3 AS [Service Address 3], h.CSAddr4 AS [Service Address 4], dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) AS [Service Address City State Zip], h.CSCity As [Service City], ")
            output.AppendLine("h.CSState As [Service State], h.CSPostalCode As [Service Zip Code], h.CSCountry As [Service Country], h.CPhone As Phone, h.CAltPhone As [Alternate Phone], ")
            output.AppendLine("c1.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c1.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("h.CFax As Fax, h.CEMail As [Billing E-Mail], h.CSEMail As [Service E-Mail], h.CContact As Contact, h.CAltContact As [Alternate Contact], h.CTypeRef As Type, h.CTermsRef As Terms, ")
            output.AppendLine("h.CSalesRepRef As [Sales Rep], c1.COpenBalance As Balance, h.CSalesTaxCodeRef As [Sales Tax Code], h.CItemSalesTaxRef As [Item Sales Tax Code], ")
            output.AppendLine("v.SalesTaxPercent As [Sales Tax Percent], h.CPriceLevel As [Price Level], h.CLocation As Location, h.CMapCode As [Map Code], ")
            output.AppendLine("h.CResaleNumber As [Resale Number], h.CAccountNumber As [Account Number], h.CCreditLimit As [Credit Limit], h.CNote As [Customer Notes], ")
            output.AppendLine("dbo.fnJobStatusToString(h.CJobStatus) As [Job Status], h.CJobStartDate As [Job Start Date], h.CJobProjEndDate As [Job Projected End Date], ")
            output.AppendLine("h.CJobEndDate As [Job End Date], h.CJobPO As [Internal PO], h.CJobCustPO As [Customer PO], h.CJobDesc As [Job Description], h.CJobTypeRef As [Job Type], h.CJobInvoice As [Invoice Number], ")
            output.AppendLine("h.CJobInstructions As [Job Instructions], dbo.fnFormatCurrency(v.Total) As [Job Amount], dbo.fnFormatCurrency(v.TaxableAmount * COALESCE(v.SalesTaxPercent, 0)) As [Job Tax], ")
            output.AppendLine("dbo.fnFormatCurrency(v.TaxableAmount * COALESCE(v.SalesTaxPercent, 0) + v.Total) As [Job Total], dbo.fnFormatCurrency(v.TaxableAmount) ")
            output.AppendLine("As [Job Taxable Amount], dbo.fnFormatCurrency(v.NonTaxableAmount) As [Job Non Taxable Amount], dbo.fnFormatYesNo(h.CMktgAllow) As [Allow Marketing], ")
            output.AppendLine("h.CMktgCampaign As [Marketing Campaign], h.CompleteUser As [Scheduled Employee], dbo.fnDateOnly(h.ScheduledStart) As [Scheduled Date], dbo.fnTimeOnlyToDateTime(h.ScheduledStart) As [Scheduled Start Time], ")
            output.AppendLine("dbo.fnTimeOnlyToDateTime(h.ScheduledEnd) As [Scheduled End Time], CAST(dbo.fnTimeDurationInMinutes(h.ScheduledStart, h.ScheduledEnd) As Decimal(18, 2)) / 60 As [Scheduled Hours], ")
            output.AppendLine("h.CompleteUser AS [Completed By], h.CompleteDate AS [Completed Date], ")
            output.AppendLine("dbo.fnRecurToString(h.CompleteRecur) As Recurring, h.CompleteRecurDesc As [Recurring Description], ")
            output.AppendLine("t.TmType As [Timesheet Type], t.TmEmployee As [Timesheet Employee], t.TmDate As [Timesheet Date], ")
            output.AppendLine("t.TmStart As [Timesheet Start], t.TmEnd As [Timesheet End], t.TmMins As [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc As [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("h.CTargetPest As [Target Pest], c1.CUDF1 As [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 As [Customer User Definable Field 2], c1.CUDF3 As [Customer User Definable Field 3], c1.CUDF4 As [Customer User Definable Field 4], ")
            output.AppendLine("c1.CUDF5 As [Customer User Definable Field 5], c1.CUDF6 As [Customer User Definable Field 6], c1.CUDF7 As [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 As [Customer User Definable Field 8], c1.CUDF9 As [Customer User Definable Field 9], c1.CUDF10 As [Customer User Definable Field 10], ")
            output.AppendLine("c1.CUDF11 As [Customer User Definable Field 11], c1.CUDF12 As [Customer User Definable Field 12], h.JUDF1 As [Job User Definable Field 1], ")
            output.AppendLine("h.JUDF2 As [Job User Definable Field 2], h.JUDF3 As [Job User Definable Field 3], h.JUDF4 As [Job User Definable Field 4], h.JUDF5 As [Job User Definable Field 5], ")
            output.AppendLine("h.JUDF6 As [Job User Definable Field 6], h.JUDF7 As [Job User Definable Field 7], h.JUDF8 As [Job User Definable Field 8], h.JUDF9 As [Job User Definable Field 9], ")
            output.AppendLine("h.JUDF10 As [Job User Definable Field 10], h.JUDF11 As [Job User Definable Field 11], h.JUDF12 As [Job User Definable Field 12], ")
            output.AppendLine("Cast(Convert(varchar(50), h.HistoryTimestamp, 120) As datetime) As [Create Date/Time]")
            output.AppendLine("FROM tblHistory As h LEFT OUTER JOIN")
            output.AppendLine("vwGetHistoryItemTotals As v On h.HistoryId = v.HistoryId INNER JOIN")
            output.AppendLine("tblCustomer As c1 On h.ParentId = c1.CustomerId JOIN (")
            output.AppendLine("Select HistoryId, StartTime As TmStart, EndTime As TmEnd, (Select Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType, ")
            output.AppendLine("	(Case When dbo.fnDateOnly(StartTime) Is NULL Then dbo.fnDateOnly(EndTime) Else StartTime End) As TmDate, u.UInitial As TmEmployee, Description As TmDesc, ")
            output.AppendLine("	OvertimeMins As TmMins, ")
            output.AppendLine("	ts.OvertimePayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            output.AppendLine("FROM tblTimestamps As ts JOIN")
            output.AppendLine("tblUser as u ON ts.EmployeeId = u.UserId")
            ' This repeats the nonzero filter of the live overtime branch, so a history timestamp
            ' with OvertimeMins 0 gives only its regular row.
            output.AppendLine("WHERE OvertimeMins <> 0")
            output.AppendLine(") AS t ON h.HistoryId = t.HistoryId ")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' This is the history double-time branch, which differs from the overtime one only in
            ' the minute column, the payroll item and the filter.
            output.AppendLine("--History records double time minutes")
            output.AppendLine("Select c1.CName As [Customer Name], h.CName As [Job Name], dbo.fnFormatYesNo(c1.CIsActive) As Active, h.CClass As Class, h.CCompanyName As Company, h.CSalutation As Salutation, ")
            output.AppendLine("h.CFirstName As [First Name], h.CMiddleName As [Middle Name], h.CLastName As [Last Name], h.CBAddr1 As [Bill Address 1], h.CBAddr2 As [Bill Address 2], ")
            output.AppendLine("h.CBAddr3 As [Bill Address 3], h.CBAddr4 As [Bill Address 4], dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) AS [Bill Address City State Zip], h.CBCity AS [Bill City], h.CBState AS [Bill State], ")
            output.AppendLine("h.CBPostalCode AS [Bill Zip Code], h.CBCountry AS [Bill Country], h.CSAddr1 AS [Service Address 1], h.CSAddr2 AS [Service Address 2], ")
            output.AppendLine("h.CSAddr3 AS [Service Address 3], h.CSAddr4 AS [Service Address 4], dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) AS [Service Address City State Zip], h.CSCity As [Service City], ")
            output.AppendLine("h.CSState As [Service State], h.CSPostalCode As [Service Zip Code], h.CSCountry As [Service Country], h.CPhone As Phone, h.CAltPhone As [Alternate Phone], ")
            output.AppendLine("c1.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c1.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("h.CFax As Fax, h.CEMail As [Billing E-Mail], h.CSEMail As [Service E-Mail], h.CContact As Contact, h.CAltContact As [Alternate Contact], h.CTypeRef As Type, h.CTermsRef As Terms, ")
            output.AppendLine("h.CSalesRepRef As [Sales Rep], c1.COpenBalance As Balance, h.CSalesTaxCodeRef As [Sales Tax Code], h.CItemSalesTaxRef As [Item Sales Tax Code], ")
            output.AppendLine("v.SalesTaxPercent As [Sales Tax Percent], h.CPriceLevel As [Price Level], h.CLocation As Location, h.CMapCode As [Map Code], ")
            output.AppendLine("h.CResaleNumber As [Resale Number], h.CAccountNumber As [Account Number], h.CCreditLimit As [Credit Limit], h.CNote As [Customer Notes], ")
            output.AppendLine("dbo.fnJobStatusToString(h.CJobStatus) As [Job Status], h.CJobStartDate As [Job Start Date], h.CJobProjEndDate As [Job Projected End Date], ")
            output.AppendLine("h.CJobEndDate As [Job End Date], h.CJobPO As [Internal PO], h.CJobCustPO As [Customer PO], h.CJobDesc As [Job Description], h.CJobTypeRef As [Job Type], h.CJobInvoice As [Invoice Number], ")
            output.AppendLine("h.CJobInstructions As [Job Instructions], dbo.fnFormatCurrency(v.Total) As [Job Amount], dbo.fnFormatCurrency(v.TaxableAmount * COALESCE(v.SalesTaxPercent, 0)) As [Job Tax], ")
            output.AppendLine("dbo.fnFormatCurrency(v.TaxableAmount * COALESCE(v.SalesTaxPercent, 0) + v.Total) As [Job Total], dbo.fnFormatCurrency(v.TaxableAmount) ")
            output.AppendLine("As [Job Taxable Amount], dbo.fnFormatCurrency(v.NonTaxableAmount) As [Job Non Taxable Amount], dbo.fnFormatYesNo(h.CMktgAllow) As [Allow Marketing], ")
            output.AppendLine("h.CMktgCampaign As [Marketing Campaign], h.CompleteUser As [Scheduled Employee], dbo.fnDateOnly(h.ScheduledStart) As [Scheduled Date], dbo.fnTimeOnlyToDateTime(h.ScheduledStart) As [Scheduled Start Time], ")
            output.AppendLine("dbo.fnTimeOnlyToDateTime(h.ScheduledEnd) As [Scheduled End Time], CAST(dbo.fnTimeDurationInMinutes(h.ScheduledStart, h.ScheduledEnd) As Decimal(18, 2)) / 60 As [Scheduled Hours], ")
            output.AppendLine("h.CompleteUser AS [Completed By], h.CompleteDate AS [Completed Date], ")
            output.AppendLine("dbo.fnRecurToString(h.CompleteRecur) As Recurring, h.CompleteRecurDesc As [Recurring Description], ")
            output.AppendLine("t.TmType As [Timesheet Type], t.TmEmployee As [Timesheet Employee], t.TmDate As [Timesheet Date], ")
            output.AppendLine("t.TmStart As [Timesheet Start], t.TmEnd As [Timesheet End], t.TmMins As [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc As [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("h.CTargetPest As [Target Pest], c1.CUDF1 As [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 As [Customer User Definable Field 2], c1.CUDF3 As [Customer User Definable Field 3], c1.CUDF4 As [Customer User Definable Field 4], ")
            output.AppendLine("c1.CUDF5 As [Customer User Definable Field 5], c1.CUDF6 As [Customer User Definable Field 6], c1.CUDF7 As [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 As [Customer User Definable Field 8], c1.CUDF9 As [Customer User Definable Field 9], c1.CUDF10 As [Customer User Definable Field 10], ")
            output.AppendLine("c1.CUDF11 As [Customer User Definable Field 11], c1.CUDF12 As [Customer User Definable Field 12], h.JUDF1 As [Job User Definable Field 1], ")
            output.AppendLine("h.JUDF2 As [Job User Definable Field 2], h.JUDF3 As [Job User Definable Field 3], h.JUDF4 As [Job User Definable Field 4], h.JUDF5 As [Job User Definable Field 5], ")
            output.AppendLine("h.JUDF6 As [Job User Definable Field 6], h.JUDF7 As [Job User Definable Field 7], h.JUDF8 As [Job User Definable Field 8], h.JUDF9 As [Job User Definable Field 9], ")
            output.AppendLine("h.JUDF10 As [Job User Definable Field 10], h.JUDF11 As [Job User Definable Field 11], h.JUDF12 As [Job User Definable Field 12], ")
            output.AppendLine("Cast(Convert(varchar(50), h.HistoryTimestamp, 120) As datetime) As [Create Date/Time]")
            output.AppendLine("FROM tblHistory As h LEFT OUTER JOIN")
            output.AppendLine("vwGetHistoryItemTotals As v On h.HistoryId = v.HistoryId INNER JOIN")
            output.AppendLine("tblCustomer As c1 On h.ParentId = c1.CustomerId JOIN (")
            output.AppendLine("Select HistoryId, StartTime As TmStart, EndTime As TmEnd, (Select Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType, ")
            output.AppendLine("	(Case When dbo.fnDateOnly(StartTime) Is NULL Then dbo.fnDateOnly(EndTime) Else StartTime End) As TmDate, u.UInitial As TmEmployee, Description As TmDesc, ")
            output.AppendLine("	DoubleTimeMins As TmMins, ")
            output.AppendLine("	ts.DoubleTimePayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            output.AppendLine("FROM tblTimestamps As ts JOIN")
            output.AppendLine("tblUser as u ON ts.EmployeeId = u.UserId")
            ' Only nonzero double time reaches this branch. For a timestamp of 420, 30 and 0, the
            ' three history branches give 420 and 30 and nothing here.
            output.AppendLine("WHERE DoubleTimeMins <> 0")
            output.AppendLine(") AS t ON h.HistoryId = t.HistoryId ")
            output.AppendLine("")
            ' The custom-date family starts after this UNION ALL. It reuses the live-job column
            ' list but takes its schedule from tblJobCustomDates rows.
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' Custom-date branches report each tblJobCustomDates row of a job as its own schedule.
            ' The scheduled date, times, employee and completion come from cd, while the job and
            ' customer fields still come from c and c1.
            output.AppendLine("-- Custom Dates regular minutes")
            output.AppendLine("SELECT c1.CName AS [Customer Name], c.CName AS [Job Name], dbo.fnFormatYesNo(c.CIsActive) AS Active, c.CClass AS Class, ")
            output.AppendLine("c.CCompanyName AS Company, c.CSalutation AS Salutation, c.CFirstName AS [First Name], ")
            output.AppendLine("c.CMiddleName AS [Middle Name], c.CLastName AS [Last Name], c.CBAddr1 AS [Bill Address 1], ")
            output.AppendLine("c.CBAddr2 AS [Bill Address 2], c.CBAddr3 AS [Bill Address 3], c.CBAddr4 AS [Bill Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CBCity, c.CBState, c.CBPostalCode) AS [Bill Address City State Zip], c.CBCity AS [Bill City], ")
            output.AppendLine("c.CBState AS [Bill State], c.CBPostalCode AS [Bill Zip Code], c.CBCountry AS [Bill Country], ")
            output.AppendLine("c.CSAddr1 AS [Service Address 1], c.CSAddr2 AS [Service Address 2], c.CSAddr3 AS [Service Address 3], c.CSAddr4 AS [Service Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CSCity, c.CSState, c.CSPostalCode) AS [Service Address City State Zip], c.CSCity AS [Service City], ")
            output.AppendLine("c.CSState AS [Service State], c.CSPostalCode AS [Service Zip Code], c.CSCountry AS [Service Country], c.CPhone AS Phone, ")
            output.AppendLine("c.CAltPhone AS [Alternate Phone], c.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("c.CFax AS Fax, c.CEMail AS [Billing E-Mail], c.CSEMail AS [Service E-Mail], c.CContact AS Contact, ")
            output.AppendLine("c.CAltContact AS [Alternate Contact], c.CTypeRef AS Type, c.CTermsRef AS Terms, c.CSalesRepRef AS [Sales Rep], ")
            output.AppendLine("c.COpenBalance AS Balance, c.CSalesTaxCodeRef AS [Sales Tax Code], c.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            output.AppendLine("tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], c.CPriceLevel AS [Price Level], c.CLocation AS Location, ")
            output.AppendLine("c.CMapCode AS [Map Code], c.CResaleNumber AS [Resale Number], c.CAccountNumber AS [Account Number], ")
            output.AppendLine("c.CCreditLimit AS [Credit Limit], c1.CNote AS [Customer Notes], dbo.fnJobStatusToString(c.CJobStatus) AS [Job Status], ")
            output.AppendLine("c.CJobStartDate AS [Job Start Date], c.CJobProjEndDate AS [Job Projected End Date], c.CJobEndDate AS [Job End Date], ")
            output.AppendLine("c.CJobPO AS [Internal PO], c.CJobCustPO AS [Customer PO], c.CJobDesc AS [Job Description], c.CJobTypeRef AS [Job Type], ")
            output.AppendLine("c.CJobInvoice AS [Invoice Number], c.CJobInstructions AS [Job Instructions], dbo.fnFormatCurrency(vwJobTotals.Total) AS [Job Amount], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) AS [Job Tax], ")
            output.AppendLine("dbo.fnFormatCurrency((vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total) AS [Job Total], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount) AS [Job Taxable Amount], dbo.fnFormatCurrency(vwJobTotals.NonTaxableAmount) AS [Job Non Taxable Amount], ")
            output.AppendLine("dbo.fnFormatYesNo(c.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], u1.UInitial AS [Scheduled Employee], ")
            ' Scheduled Date and the start and end times come from the custom date's CustomDate,
            ' CustomStart and CustomEnd instead of the job's SchedDate, SchedStart and SchedEnd.
            output.AppendLine("cd.CustomDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(cd.CustomStart) AS [Scheduled Start Time], ")
            ' This uses the same cast-then-divide-by-60 rule over CustomEnd minus CustomStart, so
            ' a difference of 150 gives 2.5 hours and a NULL end gives NULL.
            output.AppendLine("dbo.fnFormatTimeToDateTime(cd.CustomEnd) AS [Scheduled End Time], CAST((cd.CustomEnd - cd.CustomStart) As Decimal(18, 2)) / 60 AS [Scheduled Hours], ")
            output.AppendLine("u2.UInitial AS [Completed By], cd.CompletedDate AS [Completed Date], ")
            ' Recurring is taken from the job c, not from the custom date, so every custom date of
            ' a recurring job shows the job's recurrence text.
            output.AppendLine("dbo.fnRecurToString(c.SchedRecur) AS Recurring, c.SchedRecurDesc AS [Recurring Description], ")
            output.AppendLine("t.TmType AS [Timesheet Type], t.UInitial AS [Timesheet Employee], t.TmDate AS [Timesheet Date], ")
            output.AppendLine("t.TmStart AS [Timesheet Start], t.TmEnd AS [Timesheet End], t.TmMins AS [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc AS [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("c.CTargetPest AS [Target Pest], c1.CUDF1 AS [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 AS [Customer User Definable Field 2], c1.CUDF3 AS [Customer User Definable Field 3], ")
            output.AppendLine("c1.CUDF4 AS [Customer User Definable Field 4], c1.CUDF5 AS [Customer User Definable Field 5], ")
            output.AppendLine("c1.CUDF6 AS [Customer User Definable Field 6], c1.CUDF7 AS [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 AS [Customer User Definable Field 8], c1.CUDF9 AS [Customer User Definable Field 9], ")
            output.AppendLine("c1.CUDF10 AS [Customer User Definable Field 10], c1.CUDF11 AS [Customer User Definable Field 11], ")
            output.AppendLine("c1.CUDF12 AS [Customer User Definable Field 12], c.JUDF1 AS [Job User Definable Field 1], c.JUDF2 AS [Job User Definable Field 2], ")
            output.AppendLine("c.JUDF3 AS [Job User Definable Field 3], c.JUDF4 AS [Job User Definable Field 4], c.JUDF5 AS [Job User Definable Field 5], ")
            output.AppendLine("c.JUDF6 AS [Job User Definable Field 6], c.JUDF7 AS [Job User Definable Field 7], c.JUDF8 AS [Job User Definable Field 8], ")
            output.AppendLine("c.JUDF9 AS [Job User Definable Field 9], c.JUDF10 AS [Job User Definable Field 10], c.JUDF11 AS [Job User Definable Field 11], ")
            output.AppendLine("c.JUDF12 AS [Job User Definable Field 12], Cast(Convert(varchar(50), c.CCreateDateTime, 120) AS datetime) AS [Create Date/Time]")
            output.AppendLine("FROM tblCustomer AS c ")
            ' The plain JOIN to tblJobCustomDates limits this family to jobs with at least one
            ' custom date. A job with several custom dates contributes a separate set of rows for
            ' each of them.
            output.AppendLine("JOIN tblJobCustomDates AS cd on c.CustomerId = cd.CustomerId")
            output.AppendLine("LEFT OUTER JOIN vwJobTotals ON c.CustomerId = vwJobTotals.CustomerId ")
            output.AppendLine("LEFT OUTER JOIN tblSalesTax ON c.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef ")
            ' Here u1 and u2 are matched on the custom date's CustomUserId and CompletedBy, rather
            ' than the job's SchedUserId and CompletedBy.
            output.AppendLine("LEFT OUTER JOIN tblUser AS u1 ON cd.CustomUserId = u1.UserId ")
            output.AppendLine("LEFT OUTER JOIN tblUser AS u2 ON cd.CompletedBy = u2.UserId ")
            ' In this family the INNER JOIN to the parent comes after the left joins. Its
            ' condition uses only c, so the new position does not change which rows survive.
            output.AppendLine("INNER JOIN tblCustomer AS c1 ON c.ParentId = c1.CustomerId ")
            output.AppendLine("LEFT OUTER JOIN tblMarketing ON c.MarketingId = tblMarketing.MarketingId ")
            output.AppendLine("JOIN (")
            ' This subquery exposes CustomDateId as its key, and the outer join matches it against
            ' cd.Id. A timestamp reaches this family only when it refers to a specific custom
            ' date.
            output.AppendLine("SELECT CustomDateId, StartTime as TmStart, EndTime as TmEnd, (SELECT Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType,  ")
            output.AppendLine("	(CASE WHEN dbo.fnDateOnly(StartTime) IS NULL THEN dbo.fnDateOnly(EndTime) ELSE StartTime END) as TmDate, u.UInitial, Description as TmDesc, ")
            output.AppendLine("	Case ")
            ' This is the same zero-sum fallback as the other regular branches, so minute handling
            ' is the same whichever family a timestamp lands in.
            output.AppendLine("		When RegularMins + OvertimeMins + DoubleTimeMins = 0 Then dbo.fnTimeDurationInMinutes(StartTime, EndTime) ")
            output.AppendLine("		Else RegularMins")
            output.AppendLine("	End As TmMins, ")
            output.AppendLine("	PayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            output.AppendLine("FROM tblTimestamps as ts JOIN")
            output.AppendLine("tblUser as u ON ts.EmployeeId = u.UserId")
            output.AppendLine(") AS t ON cd.Id = t.CustomDateId")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' This is the custom-date overtime branch, with the same columns and joins as the
            ' regular one, the stored OvertimeMins and OvertimePayrollItem, and a nonzero filter.
            output.AppendLine("-- Custom Dates overtime minutes")
            output.AppendLine("SELECT c1.CName AS [Customer Name], c.CName AS [Job Name], dbo.fnFormatYesNo(c.CIsActive) AS Active, c.CClass AS Class, ")
            output.AppendLine("c.CCompanyName AS Company, c.CSalutation AS Salutation, c.CFirstName AS [First Name], ")
            output.AppendLine("c.CMiddleName AS [Middle Name], c.CLastName AS [Last Name], c.CBAddr1 AS [Bill Address 1], ")
            output.AppendLine("c.CBAddr2 AS [Bill Address 2], c.CBAddr3 AS [Bill Address 3], c.CBAddr4 AS [Bill Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CBCity, c.CBState, c.CBPostalCode) AS [Bill Address City State Zip], c.CBCity AS [Bill City], ")
            output.AppendLine("c.CBState AS [Bill State], c.CBPostalCode AS [Bill Zip Code], c.CBCountry AS [Bill Country], ")
            output.AppendLine("c.CSAddr1 AS [Service Address 1], c.CSAddr2 AS [Service Address 2], c.CSAddr3 AS [Service Address 3], c.CSAddr4 AS [Service Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CSCity, c.CSState, c.CSPostalCode) AS [Service Address City State Zip], c.CSCity AS [Service City], ")
            output.AppendLine("c.CSState AS [Service State], c.CSPostalCode AS [Service Zip Code], c.CSCountry AS [Service Country], c.CPhone AS Phone, ")
            output.AppendLine("c.CAltPhone AS [Alternate Phone], c.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("c.CFax AS Fax, c.CEMail AS [Billing E-Mail], c.CSEMail AS [Service E-Mail], c.CContact AS Contact, ")
            output.AppendLine("c.CAltContact AS [Alternate Contact], c.CTypeRef AS Type, c.CTermsRef AS Terms, c.CSalesRepRef AS [Sales Rep], ")
            output.AppendLine("c.COpenBalance AS Balance, c.CSalesTaxCodeRef AS [Sales Tax Code], c.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            output.AppendLine("tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], c.CPriceLevel AS [Price Level], c.CLocation AS Location, ")
            output.AppendLine("c.CMapCode AS [Map Code], c.CResaleNumber AS [Resale Number], c.CAccountNumber AS [Account Number], ")
            output.AppendLine("c.CCreditLimit AS [Credit Limit], c1.CNote AS [Customer Notes], dbo.fnJobStatusToString(c.CJobStatus) AS [Job Status], ")
            output.AppendLine("c.CJobStartDate AS [Job Start Date], c.CJobProjEndDate AS [Job Projected End Date], c.CJobEndDate AS [Job End Date], ")
            output.AppendLine("c.CJobPO AS [Internal PO], c.CJobCustPO AS [Customer PO], c.CJobDesc AS [Job Description], c.CJobTypeRef AS [Job Type], ")
            output.AppendLine("c.CJobInvoice AS [Invoice Number], c.CJobInstructions AS [Job Instructions], dbo.fnFormatCurrency(vwJobTotals.Total) AS [Job Amount], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) AS [Job Tax], ")
            output.AppendLine("dbo.fnFormatCurrency((vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total) AS [Job Total], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount) AS [Job Taxable Amount], dbo.fnFormatCurrency(vwJobTotals.NonTaxableAmount) AS [Job Non Taxable Amount], ")
            output.AppendLine("dbo.fnFormatYesNo(c.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], u1.UInitial AS [Scheduled Employee], ")
            output.AppendLine("cd.CustomDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(cd.CustomStart) AS [Scheduled Start Time], ")
            output.AppendLine("dbo.fnFormatTimeToDateTime(cd.CustomEnd) AS [Scheduled End Time], CAST((cd.CustomEnd - cd.CustomStart) As Decimal(18, 2)) / 60 AS [Scheduled Hours], ")
            output.AppendLine("u2.UInitial AS [Completed By], cd.CompletedDate AS [Completed Date], ")
            output.AppendLine("dbo.fnRecurToString(c.SchedRecur) AS Recurring, c.SchedRecurDesc AS [Recurring Description], ")
            output.AppendLine("t.TmType AS [Timesheet Type], t.UInitial AS [Timesheet Employee], t.TmDate AS [Timesheet Date], ")
            output.AppendLine("t.TmStart AS [Timesheet Start], t.TmEnd AS [Timesheet End], t.TmMins AS [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc AS [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("c.CTargetPest AS [Target Pest], c1.CUDF1 AS [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 AS [Customer User Definable Field 2], c1.CUDF3 AS [Customer User Definable Field 3], ")
            output.AppendLine("c1.CUDF4 AS [Customer User Definable Field 4], c1.CUDF5 AS [Customer User Definable Field 5], ")
            output.AppendLine("c1.CUDF6 AS [Customer User Definable Field 6], c1.CUDF7 AS [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 AS [Customer User Definable Field 8], c1.CUDF9 AS [Customer User Definable Field 9], ")
            output.AppendLine("c1.CUDF10 AS [Customer User Definable Field 10], c1.CUDF11 AS [Customer User Definable Field 11], ")
            output.AppendLine("c1.CUDF12 AS [Customer User Definable Field 12], c.JUDF1 AS [Job User Definable Field 1], c.JUDF2 AS [Job User Definable Field 2], ")
            output.AppendLine("c.JUDF3 AS [Job User Definable Field 3], c.JUDF4 AS [Job User Definable Field 4], c.JUDF5 AS [Job User Definable Field 5], ")
            output.AppendLine("c.JUDF6 AS [Job User Definable Field 6], c.JUDF7 AS [Job User Definable Field 7], c.JUDF8 AS [Job User Definable Field 8], ")
            output.AppendLine("c.JUDF9 AS [Job User Definable Field 9], c.JUDF10 AS [Job User Definable Field 10], c.JUDF11 AS [Job User Definable Field 11], ")
            output.AppendLine("c.JUDF12 AS [Job User Definable Field 12], Cast(Convert(varchar(50), c.CCreateDateTime, 120) AS datetime) AS [Create Date/Time]")
            output.AppendLine("FROM tblCustomer AS c ")
            output.AppendLine("JOIN tblJobCustomDates AS cd on c.CustomerId = cd.CustomerId")
            output.AppendLine("LEFT OUTER JOIN vwJobTotals ON c.CustomerId = vwJobTotals.CustomerId ")
            output.AppendLine("LEFT OUTER JOIN tblSalesTax ON c.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef ")
            output.AppendLine("LEFT OUTER JOIN tblUser AS u1 ON cd.CustomUserId = u1.UserId ")
            output.AppendLine("LEFT OUTER JOIN tblUser AS u2 ON cd.CompletedBy = u2.UserId ")
            output.AppendLine("INNER JOIN tblCustomer AS c1 ON c.ParentId = c1.CustomerId ")
            output.AppendLine("LEFT OUTER JOIN tblMarketing ON c.MarketingId = tblMarketing.MarketingId ")
            output.AppendLine("JOIN (")
            output.AppendLine("SELECT CustomDateId, StartTime as TmStart, EndTime as TmEnd, (SELECT Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType,  ")
            output.AppendLine("	(CASE WHEN dbo.fnDateOnly(StartTime) IS NULL THEN dbo.fnDateOnly(EndTime) ELSE StartTime END) as TmDate, u.UInitial, Description as TmDesc, ")
            output.AppendLine("	OvertimeMins As TmMins, ")
            output.AppendLine("	ts.OvertimePayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            output.AppendLine("FROM tblTimestamps as ts JOIN")
            output.AppendLine("tblUser as u ON ts.EmployeeId = u.UserId")
            ' Without this filter, every custom-date timestamp would add an overtime row of 0
            ' minutes next to its regular row.
            output.AppendLine("WHERE OvertimeMins <> 0")
            output.AppendLine(") AS t ON cd.Id = t.CustomDateId")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' This is the custom-date double-time branch, which differs from the overtime one only
            ' in the minute column, the payroll item and the filter.
            output.AppendLine("-- Custom Dates double time minutes")
            output.AppendLine("SELECT c1.CName AS [Customer Name], c.CName AS [Job Name], dbo.fnFormatYesNo(c.CIsActive) AS Active, c.CClass AS Class, ")
            output.AppendLine("c.CCompanyName AS Company, c.CSalutation AS Salutation, c.CFirstName AS [First Name], ")
            output.AppendLine("c.CMiddleName AS [Middle Name], c.CLastName AS [Last Name], c.CBAddr1 AS [Bill Address 1], ")
            output.AppendLine("c.CBAddr2 AS [Bill Address 2], c.CBAddr3 AS [Bill Address 3], c.CBAddr4 AS [Bill Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CBCity, c.CBState, c.CBPostalCode) AS [Bill Address City State Zip], c.CBCity AS [Bill City], ")
            output.AppendLine("c.CBState AS [Bill State], c.CBPostalCode AS [Bill Zip Code], c.CBCountry AS [Bill Country], ")
            output.AppendLine("c.CSAddr1 AS [Service Address 1], c.CSAddr2 AS [Service Address 2], c.CSAddr3 AS [Service Address 3], c.CSAddr4 AS [Service Address 4], ")
            output.AppendLine("dbo.fnFormatCityStateZip(c.CSCity, c.CSState, c.CSPostalCode) AS [Service Address City State Zip], c.CSCity AS [Service City], ")
            output.AppendLine("c.CSState AS [Service State], c.CSPostalCode AS [Service Zip Code], c.CSCountry AS [Service Country], c.CPhone AS Phone, ")
            output.AppendLine("c.CAltPhone AS [Alternate Phone], c.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In], ")
            output.AppendLine("c.CFax AS Fax, c.CEMail AS [Billing E-Mail], c.CSEMail AS [Service E-Mail], c.CContact AS Contact, ")
            output.AppendLine("c.CAltContact AS [Alternate Contact], c.CTypeRef AS Type, c.CTermsRef AS Terms, c.CSalesRepRef AS [Sales Rep], ")
            output.AppendLine("c.COpenBalance AS Balance, c.CSalesTaxCodeRef AS [Sales Tax Code], c.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            output.AppendLine("tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], c.CPriceLevel AS [Price Level], c.CLocation AS Location, ")
            output.AppendLine("c.CMapCode AS [Map Code], c.CResaleNumber AS [Resale Number], c.CAccountNumber AS [Account Number], ")
            output.AppendLine("c.CCreditLimit AS [Credit Limit], c1.CNote AS [Customer Notes], dbo.fnJobStatusToString(c.CJobStatus) AS [Job Status], ")
            output.AppendLine("c.CJobStartDate AS [Job Start Date], c.CJobProjEndDate AS [Job Projected End Date], c.CJobEndDate AS [Job End Date], ")
            output.AppendLine("c.CJobPO AS [Internal PO], c.CJobCustPO AS [Customer PO], c.CJobDesc AS [Job Description], c.CJobTypeRef AS [Job Type], ")
            output.AppendLine("c.CJobInvoice AS [Invoice Number], c.CJobInstructions AS [Job Instructions], dbo.fnFormatCurrency(vwJobTotals.Total) AS [Job Amount], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) AS [Job Tax], ")
            output.AppendLine("dbo.fnFormatCurrency((vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total) AS [Job Total], ")
            output.AppendLine("dbo.fnFormatCurrency(vwJobTotals.TaxableAmount) AS [Job Taxable Amount], dbo.fnFormatCurrency(vwJobTotals.NonTaxableAmount) AS [Job Non Taxable Amount], ")
            output.AppendLine("dbo.fnFormatYesNo(c.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], u1.UInitial AS [Scheduled Employee], ")
            output.AppendLine("cd.CustomDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(cd.CustomStart) AS [Scheduled Start Time], ")
            output.AppendLine("dbo.fnFormatTimeToDateTime(cd.CustomEnd) AS [Scheduled End Time], CAST((cd.CustomEnd - cd.CustomStart) As Decimal(18, 2)) / 60 AS [Scheduled Hours], ")
            output.AppendLine("u2.UInitial AS [Completed By], cd.CompletedDate AS [Completed Date], ")
            output.AppendLine("dbo.fnRecurToString(c.SchedRecur) AS Recurring, c.SchedRecurDesc AS [Recurring Description], ")
            output.AppendLine("t.TmType AS [Timesheet Type], t.UInitial AS [Timesheet Employee], t.TmDate AS [Timesheet Date], ")
            output.AppendLine("t.TmStart AS [Timesheet Start], t.TmEnd AS [Timesheet End], t.TmMins AS [Timesheet Minutes], dbo.fnTimeMinsToHrs(t.TmMins) As [Timesheet hh:mm], t.TmDesc AS [Timesheet Description], ")
            output.AppendLine("t.TmPayrollItem As [Timesheet Payroll Item], t.TmServiceItem As [Timesheet Service Item], ")
            output.AppendLine("c.CTargetPest AS [Target Pest], c1.CUDF1 AS [Customer User Definable Field 1], ")
            output.AppendLine("c1.CUDF2 AS [Customer User Definable Field 2], c1.CUDF3 AS [Customer User Definable Field 3], ")
            output.AppendLine("c1.CUDF4 AS [Customer User Definable Field 4], c1.CUDF5 AS [Customer User Definable Field 5], ")
            output.AppendLine("c1.CUDF6 AS [Customer User Definable Field 6], c1.CUDF7 AS [Customer User Definable Field 7], ")
            output.AppendLine("c1.CUDF8 AS [Customer User Definable Field 8], c1.CUDF9 AS [Customer User Definable Field 9], ")
            output.AppendLine("c1.CUDF10 AS [Customer User Definable Field 10], c1.CUDF11 AS [Customer User Definable Field 11], ")
            output.AppendLine("c1.CUDF12 AS [Customer User Definable Field 12], c.JUDF1 AS [Job User Definable Field 1], c.JUDF2 AS [Job User Definable Field 2], ")
            output.AppendLine("c.JUDF3 AS [Job User Definable Field 3], c.JUDF4 AS [Job User Definable Field 4], c.JUDF5 AS [Job User Definable Field 5], ")
            output.AppendLine("c.JUDF6 AS [Job User Definable Field 6], c.JUDF7 AS [Job User Definable Field 7], c.JUDF8 AS [Job User Definable Field 8], ")
            output.AppendLine("c.JUDF9 AS [Job User Definable Field 9], c.JUDF10 AS [Job User Definable Field 10], c.JUDF11 AS [Job User Definable Field 11], ")
            output.AppendLine("c.JUDF12 AS [Job User Definable Field 12], Cast(Convert(varchar(50), c.CCreateDateTime, 120) AS datetime) AS [Create Date/Time]")
            output.AppendLine("FROM tblCustomer AS c ")
            output.AppendLine("JOIN tblJobCustomDates AS cd on c.CustomerId = cd.CustomerId")
            output.AppendLine("LEFT OUTER JOIN vwJobTotals ON c.CustomerId = vwJobTotals.CustomerId ")
            output.AppendLine("LEFT OUTER JOIN tblSalesTax ON c.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef ")
            output.AppendLine("LEFT OUTER JOIN tblUser AS u1 ON cd.CustomUserId = u1.UserId ")
            output.AppendLine("LEFT OUTER JOIN tblUser AS u2 ON cd.CompletedBy = u2.UserId ")
            output.AppendLine("INNER JOIN tblCustomer AS c1 ON c.ParentId = c1.CustomerId ")
            output.AppendLine("LEFT OUTER JOIN tblMarketing ON c.MarketingId = tblMarketing.MarketingId ")
            output.AppendLine("JOIN (")
            output.AppendLine("SELECT CustomDateId, StartTime as TmStart, EndTime as TmEnd, (SELECT Type FROM tblTimeStampEvents WHERE Id = TimestampEventId) TmType,  ")
            output.AppendLine("	(CASE WHEN dbo.fnDateOnly(StartTime) IS NULL THEN dbo.fnDateOnly(EndTime) ELSE StartTime END) as TmDate, u.UInitial, Description as TmDesc, ")
            output.AppendLine("	DoubleTimeMins As TmMins, ")
            output.AppendLine("	ts.DoubleTimePayrollItem As TmPayrollItem, ServiceItem As TmServiceItem")
            output.AppendLine("FROM tblTimestamps as ts JOIN")
            output.AppendLine("tblUser as u ON ts.EmployeeId = u.UserId")
            ' This is the last job branch. Past this point rows are selected by event id instead
            ' of by a job key.
            output.AppendLine("WHERE DoubleTimeMins <> 0")
            output.AppendLine(") AS t ON cd.Id = t.CustomDateId")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' The remaining branches describe timestamps without a job, so every customer and job
            ' column is a bare NULL.
            output.AppendLine("-- Daily clocks, lunch")
            ' Each bare NULL takes its type from the matching column of the other branches. Its
            ' alias is ignored, because the view's column names come from the first SELECT. A NULL
            ' must stay in every slot, since removing one would shift every later column into the
            ' wrong position.
            output.AppendLine("SELECT null AS [Customer Name], null AS [Job Name], null AS Active,null AS Class, ")
            output.AppendLine("null AS Company, null AS Salutation, null AS [First Name], ")
            output.AppendLine("null AS [Middle Name],null AS [Last Name],null AS [Bill Address 1], ")
            output.AppendLine("null AS [Bill Address 2], null AS [Bill Address 3], null AS [Bill Address 4], ")
            output.AppendLine("null AS [Bill Address City State Zip], null AS [Bill City], ")
            output.AppendLine("null AS [Bill State],null AS [Bill Zip Code], null AS [Bill Country], ")
            output.AppendLine("null AS [Service Address 1], null AS [Service Address 2], null AS [Service Address 3],null AS [Service Address 4], ")
            output.AppendLine("null AS [Service Address City State Zip],null AS [Service City], ")
            output.AppendLine("null AS [Service State], null AS [Service Zip Code], null AS [Service Country],null AS Phone, ")
            output.AppendLine("null AS [Alternate Phone], null AS [SMS Number], null AS [SMS Opted In], ")
            output.AppendLine("null AS Fax, null AS [Billing E-Mail], null AS [Service E-Mail], null AS Contact, ")
            output.AppendLine("null AS [Alternate Contact], null AS Type, null AS Terms,null AS [Sales Rep], ")
            output.AppendLine("null AS Balance, null AS [Sales Tax Code], null AS [Item Sales Tax Code], ")
            output.AppendLine("null AS [Sales Tax Percent], null AS [Price Level], null AS Location, ")
            output.AppendLine("null AS [Map Code], null AS [Resale Number], null AS [Account Number], ")
            output.AppendLine("null AS [Credit Limit], null AS [Customer Notes], null AS [Job Status], ")
            output.AppendLine("null AS [Job Start Date], null AS [Job Projected End Date], null AS [Job End Date], ")
            output.AppendLine("null AS [Internal PO], null AS [Customer PO], null AS [Job Description], null AS [Job Type], ")
            output.AppendLine("null AS [Invoice Number], null AS [Job Instructions],null AS [Job Amount], ")
            output.AppendLine("null AS [Job Tax], ")
            output.AppendLine("null AS [Job Total], ")
            output.AppendLine("null as [Job Taxable Amount],")
            output.AppendLine("null AS [Job Non Taxable Amount], ")
            output.AppendLine("null as [Allow Marketing],")
            output.AppendLine("null as [Marketing Campaign],")
            output.AppendLine("null AS [Scheduled Employee], ")
            output.AppendLine("null AS [Scheduled Date], null AS [Scheduled Start Time], ")
            output.AppendLine("null AS [Scheduled End Time], null AS [Scheduled Hours], ")
            output.AppendLine("null AS [Completed By], null AS [Completed Date], ")
            output.AppendLine("null AS Recurring, null AS [Recurring Description], ")
            ' Timesheet Type comes from an inner join to te instead of the scalar subquery the job
            ' branches use. A timestamp with no matching event row is dropped here rather than
            ' shown with a NULL type. The date expression is the same fallback as in the job
            ' branches.
            output.AppendLine("te.Type AS [Timesheet Type], u.UInitial AS [Timesheet Employee], (CASE WHEN dbo.fnDateOnly(StartTime) IS NULL THEN dbo.fnDateOnly(EndTime) ELSE StartTime END) AS [Timesheet Date], ")
            ' For these events the minutes always come from dbo.fnTimeDurationInMinutes over start
            ' and end, and RegularMins, OvertimeMins and DoubleTimeMins are ignored. No overtime
            ' or double-time branches exist for them. The hh:mm column wraps the same call, so
            ' both columns agree.
            output.AppendLine("ts.Starttime AS [Timesheet Start], ts.EndTime AS [Timesheet End], dbo.fnTimeDurationInMinutes(StartTime,EndTime) AS [Timesheet Minutes], dbo.fnTimeMinsToHrs(dbo.fnTimeDurationInMinutes(StartTime,EndTime)) As [Timesheet hh:mm], ts.Description AS [Timesheet Description], ")
            output.AppendLine("ts.PayrollItem As [Timesheet Payroll Item], ts.ServiceItem As [Timesheet Service Item], ")
            output.AppendLine("null AS [Target Pest],null AS [Customer User Definable Field 1], ")
            output.AppendLine("null AS [Customer User Definable Field 2], null AS [Customer User Definable Field 3], ")
            output.AppendLine("null AS [Customer User Definable Field 4], null AS [Customer User Definable Field 5], ")
            output.AppendLine("null AS [Customer User Definable Field 6], null AS [Customer User Definable Field 7], ")
            output.AppendLine("null AS [Customer User Definable Field 8], null AS [Customer User Definable Field 9], ")
            output.AppendLine("null AS [Customer User Definable Field 10], null AS [Customer User Definable Field 11], ")
            output.AppendLine("null AS [Customer User Definable Field 12], null AS [Job User Definable Field 1], null AS [Job User Definable Field 2], ")
            output.AppendLine("null AS [Job User Definable Field 3], null AS [Job User Definable Field 4], null AS [Job User Definable Field 5], ")
            output.AppendLine("null AS [Job User Definable Field 6], null AS [Job User Definable Field 7], null AS [Job User Definable Field 8], ")
            output.AppendLine("null AS [Job User Definable Field 9], null AS [Job User Definable Field 10], null AS [Job User Definable Field 11], ")
            output.AppendLine("null AS [Job User Definable Field 12], null AS [Create Date/Time]")
            ' No customer, history or custom-date key is used here; rows are chosen by event id
            ' alone. A timestamp that matches this filter and also carries a job key can therefore
            ' appear in a job branch as well.
            output.AppendLine("FROM tblTimestamps as ts JOIN tblUser as u ON ts.EmployeeId = u.UserId JOIN tblTimeStampEvents as te on ts.TimestampEventId = te.Id")
            ' This branch takes only TimestampEventId values 1 and 2, and the three branches below
            ' take 3 and 7. Timestamps with other event ids reach the view only through the job
            ' branches.
            output.AppendLine("WHERE TimestampEventId in (1,2)")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' The event 3 and 7 branches bring back the regular, overtime and double-time split
            ' used for jobs, but without the job joins.
            output.AppendLine("-- Break, unaccounted time regular minutes")
            output.AppendLine("SELECT null AS [Customer Name], null AS [Job Name], null AS Active,null AS Class, ")
            output.AppendLine("null AS Company, null AS Salutation, null AS [First Name], ")
            output.AppendLine("null AS [Middle Name],null AS [Last Name],null AS [Bill Address 1], ")
            output.AppendLine("null AS [Bill Address 2], null AS [Bill Address 3], null AS [Bill Address 4], ")
            output.AppendLine("null AS [Bill Address City State Zip], null AS [Bill City], ")
            output.AppendLine("null AS [Bill State],null AS [Bill Zip Code], null AS [Bill Country], ")
            output.AppendLine("null AS [Service Address 1], null AS [Service Address 2], null AS [Service Address 3],null AS [Service Address 4], ")
            output.AppendLine("null AS [Service Address City State Zip],null AS [Service City], ")
            output.AppendLine("null AS [Service State], null AS [Service Zip Code], null AS [Service Country],null AS Phone, ")
            output.AppendLine("null AS [Alternate Phone], null AS [SMS Number], null AS [SMS Opted In], ")
            output.AppendLine("null AS Fax, null AS [Billing E-Mail], null AS [Service E-Mail], null AS Contact, ")
            output.AppendLine("null AS [Alternate Contact], null AS Type, null AS Terms,null AS [Sales Rep], ")
            output.AppendLine("null AS Balance, null AS [Sales Tax Code], null AS [Item Sales Tax Code], ")
            output.AppendLine("null AS [Sales Tax Percent], null AS [Price Level], null AS Location, ")
            output.AppendLine("null AS [Map Code], null AS [Resale Number], null AS [Account Number], ")
            output.AppendLine("null AS [Credit Limit], null AS [Customer Notes], null AS [Job Status], ")
            output.AppendLine("null AS [Job Start Date], null AS [Job Projected End Date], null AS [Job End Date], ")
            output.AppendLine("null AS [Internal PO], null AS [Customer PO], null AS [Job Description], null AS [Job Type], ")
            output.AppendLine("null AS [Invoice Number], null AS [Job Instructions],null AS [Job Amount], ")
            output.AppendLine("null AS [Job Tax], ")
            output.AppendLine("null AS [Job Total], ")
            output.AppendLine("null as [Job Taxable Amount],")
            output.AppendLine("null AS [Job Non Taxable Amount], ")
            output.AppendLine("null as [Allow Marketing],")
            output.AppendLine("null as [Marketing Campaign],")
            output.AppendLine("null AS [Scheduled Employee], ")
            output.AppendLine("null AS [Scheduled Date], null AS [Scheduled Start Time], ")
            output.AppendLine("null AS [Scheduled End Time], null AS [Scheduled Hours], ")
            output.AppendLine("null AS [Completed By], null AS [Completed Date], ")
            output.AppendLine("null AS Recurring, null AS [Recurring Description], ")
            ' Type, initials and date are built as in the clock branch: an inner join to te and
            ' the same StartTime or EndTime fallback for the date.
            output.AppendLine("te.Type AS [Timesheet Type], u.UInitial AS [Timesheet Employee], (CASE WHEN dbo.fnDateOnly(StartTime) IS NULL THEN dbo.fnDateOnly(EndTime) ELSE StartTime END) AS [Timesheet Date], ")
            output.AppendLine("ts.Starttime AS [Timesheet Start], ts.EndTime AS [Timesheet End], ")
            ' The minute rule of the job branches is written out inline here, because this branch
            ' has no derived table. If all three stored counts are zero, a computed duration is
            ' used; otherwise RegularMins is used. With 0, 0, 0 the duration is used; with 30, 15,
            ' 0 this column shows 30 and the overtime branch adds a row of 15.
            output.AppendLine("CASE ")
            output.AppendLine("	WHEN RegularMins + OvertimeMins + DoubleTimeMins = 0 THEN dbo.fnTimeDurationInMinutes(StartTime, EndTime) ")
            output.AppendLine("	ELSE RegularMins")
            output.AppendLine("END AS [Timesheet Minutes], ")
            ' The hh:mm column repeats the same CASE test instead of referring to the alias above,
            ' which SQL does not allow within one SELECT list. Both CASE expressions must
            ' therefore change together.
            output.AppendLine("CASE ")
            output.AppendLine("	WHEN RegularMins + OvertimeMins + DoubleTimeMins = 0 THEN dbo.fnTimeMinsToHrs(dbo.fnTimeDurationInMinutes(StartTime, EndTime)) ")
            output.AppendLine("	ELSE dbo.fnTimeMinsToHrs(RegularMins)")
            output.AppendLine("END AS [Timesheet hh:mm], ")
            output.AppendLine("ts.Description AS [Timesheet Description], ")
            ' Regular break minutes carry PayrollItem, matching the regular job branches, and
            ' ServiceItem is passed through unchanged.
            output.AppendLine("ts.PayrollItem As [Timesheet Payroll Item], ts.ServiceItem As [Timesheet Service Item], ")
            output.AppendLine("null AS [Target Pest],null AS [Customer User Definable Field 1], ")
            output.AppendLine("null AS [Customer User Definable Field 2], null AS [Customer User Definable Field 3], ")
            output.AppendLine("null AS [Customer User Definable Field 4], null AS [Customer User Definable Field 5], ")
            output.AppendLine("null AS [Customer User Definable Field 6], null AS [Customer User Definable Field 7], ")
            output.AppendLine("null AS [Customer User Definable Field 8], null AS [Customer User Definable Field 9], ")
            output.AppendLine("null AS [Customer User Definable Field 10], null AS [Customer User Definable Field 11], ")
            output.AppendLine("null AS [Customer User Definable Field 12], null AS [Job User Definable Field 1], null AS [Job User Definable Field 2], ")
            output.AppendLine("null AS [Job User Definable Field 3], null AS [Job User Definable Field 4], null AS [Job User Definable Field 5], ")
            output.AppendLine("null AS [Job User Definable Field 6], null AS [Job User Definable Field 7], null AS [Job User Definable Field 8], ")
            output.AppendLine("null AS [Job User Definable Field 9], null AS [Job User Definable Field 10], null AS [Job User Definable Field 11], ")
            output.AppendLine("null AS [Job User Definable Field 12], null AS [Create Date/Time]")
            output.AppendLine("FROM tblTimestamps as ts JOIN tblUser as u ON ts.EmployeeId = u.UserId JOIN tblTimeStampEvents as te on ts.TimestampEventId = te.Id")
            ' This branch has no minute filter, so every event 3 or 7 timestamp gives a regular
            ' row even when its regular minutes are zero. For example, 0, 15, 0 gives a regular
            ' row of 0 and an overtime row of 15.
            output.AppendLine("WHERE TimestampEventId in (3,7)")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' This is the event 3 and 7 overtime branch. It uses stored OvertimeMins with no
            ' fallback, the overtime payroll item, and a nonzero filter.
            output.AppendLine("-- Break, unaccounted time overtime minutes")
            output.AppendLine("SELECT null AS [Customer Name], null AS [Job Name], null AS Active,null AS Class, ")
            output.AppendLine("null AS Company, null AS Salutation, null AS [First Name], ")
            output.AppendLine("null AS [Middle Name],null AS [Last Name],null AS [Bill Address 1], ")
            output.AppendLine("null AS [Bill Address 2], null AS [Bill Address 3], null AS [Bill Address 4], ")
            output.AppendLine("null AS [Bill Address City State Zip], null AS [Bill City], ")
            output.AppendLine("null AS [Bill State],null AS [Bill Zip Code], null AS [Bill Country], ")
            output.AppendLine("null AS [Service Address 1], null AS [Service Address 2], null AS [Service Address 3],null AS [Service Address 4], ")
            output.AppendLine("null AS [Service Address City State Zip],null AS [Service City], ")
            output.AppendLine("null AS [Service State], null AS [Service Zip Code], null AS [Service Country],null AS Phone, ")
            output.AppendLine("null AS [Alternate Phone], null AS [SMS Number], null AS [SMS Opted In], ")
            output.AppendLine("null AS Fax, null AS [Billing E-Mail], null AS [Service E-Mail], null AS Contact, ")
            output.AppendLine("null AS [Alternate Contact], null AS Type, null AS Terms,null AS [Sales Rep], ")
            output.AppendLine("null AS Balance, null AS [Sales Tax Code], null AS [Item Sales Tax Code], ")
            output.AppendLine("null AS [Sales Tax Percent], null AS [Price Level], null AS Location, ")
            output.AppendLine("null AS [Map Code], null AS [Resale Number], null AS [Account Number], ")
            output.AppendLine("null AS [Credit Limit], null AS [Customer Notes], null AS [Job Status], ")
            output.AppendLine("null AS [Job Start Date], null AS [Job Projected End Date], null AS [Job End Date], ")
            output.AppendLine("null AS [Internal PO], null AS [Customer PO], null AS [Job Description], null AS [Job Type], ")
            output.AppendLine("null AS [Invoice Number], null AS [Job Instructions],null AS [Job Amount], ")
            output.AppendLine("null AS [Job Tax], ")
            output.AppendLine("null AS [Job Total], ")
            output.AppendLine("null as [Job Taxable Amount],")
            output.AppendLine("null AS [Job Non Taxable Amount], ")
            output.AppendLine("null as [Allow Marketing],")
            output.AppendLine("null as [Marketing Campaign],")
            output.AppendLine("null AS [Scheduled Employee], ")
            output.AppendLine("null AS [Scheduled Date], null AS [Scheduled Start Time], ")
            output.AppendLine("null AS [Scheduled End Time], null AS [Scheduled Hours], ")
            output.AppendLine("null AS [Completed By], null AS [Completed Date], ")
            output.AppendLine("null AS Recurring, null AS [Recurring Description], ")
            output.AppendLine("te.Type AS [Timesheet Type], u.UInitial AS [Timesheet Employee], (CASE WHEN dbo.fnDateOnly(StartTime) IS NULL THEN dbo.fnDateOnly(EndTime) ELSE StartTime END) AS [Timesheet Date], ")
            output.AppendLine("ts.Starttime AS [Timesheet Start], ts.EndTime AS [Timesheet End], ")
            ' The minute value is the stored OvertimeMins, and the hh:mm column on the next line
            ' is computed from the same column, so the two stay in step.
            output.AppendLine("OvertimeMins AS [Timesheet Minutes], ")
            output.AppendLine("dbo.fnTimeMinsToHrs(OvertimeMins) AS [Timesheet hh:mm], ")
            output.AppendLine("ts.Description AS [Timesheet Description], ")
            ' OvertimePayrollItem takes the place of PayrollItem, so break overtime is reported
            ' under its own payroll item, just as job overtime is.
            output.AppendLine("ts.OvertimePayrollItem As [Timesheet Payroll Item], ts.ServiceItem As [Timesheet Service Item], ")
            output.AppendLine("null AS [Target Pest],null AS [Customer User Definable Field 1], ")
            output.AppendLine("null AS [Customer User Definable Field 2], null AS [Customer User Definable Field 3], ")
            output.AppendLine("null AS [Customer User Definable Field 4], null AS [Customer User Definable Field 5], ")
            output.AppendLine("null AS [Customer User Definable Field 6], null AS [Customer User Definable Field 7], ")
            output.AppendLine("null AS [Customer User Definable Field 8], null AS [Customer User Definable Field 9], ")
            output.AppendLine("null AS [Customer User Definable Field 10], null AS [Customer User Definable Field 11], ")
            output.AppendLine("null AS [Customer User Definable Field 12], null AS [Job User Definable Field 1], null AS [Job User Definable Field 2], ")
            output.AppendLine("null AS [Job User Definable Field 3], null AS [Job User Definable Field 4], null AS [Job User Definable Field 5], ")
            output.AppendLine("null AS [Job User Definable Field 6], null AS [Job User Definable Field 7], null AS [Job User Definable Field 8], ")
            output.AppendLine("null AS [Job User Definable Field 9], null AS [Job User Definable Field 10], null AS [Job User Definable Field 11], ")
            output.AppendLine("null AS [Job User Definable Field 12], null AS [Create Date/Time]")
            output.AppendLine("FROM tblTimestamps as ts JOIN tblUser as u ON ts.EmployeeId = u.UserId JOIN tblTimeStampEvents as te on ts.TimestampEventId = te.Id")
            ' The nonzero test works together with the event filter, so only event 3 or 7
            ' timestamps with overtime give a row here. A NULL OvertimeMins gives no row.
            output.AppendLine("WHERE TimestampEventId in (3,7) AND OvertimeMins <> 0")
            output.AppendLine("")
            output.AppendLine("UNION ALL")
            output.AppendLine("")
            ' This is the final branch: event 3 and 7 double time, using the stored
            ' DoubleTimeMins, the DoubleTimePayrollItem and a nonzero filter.
            output.AppendLine("-- Break, unaccounted time double time minutes")
            output.AppendLine("SELECT null AS [Customer Name], null AS [Job Name], null AS Active,null AS Class, ")
            output.AppendLine("null AS Company, null AS Salutation, null AS [First Name], ")
            output.AppendLine("null AS [Middle Name],null AS [Last Name],null AS [Bill Address 1], ")
            output.AppendLine("null AS [Bill Address 2], null AS [Bill Address 3], null AS [Bill Address 4], ")
            output.AppendLine("null AS [Bill Address City State Zip], null AS [Bill City], ")
            output.AppendLine("null AS [Bill State],null AS [Bill Zip Code], null AS [Bill Country], ")
            output.AppendLine("null AS [Service Address 1], null AS [Service Address 2], null AS [Service Address 3],null AS [Service Address 4], ")
            output.AppendLine("null AS [Service Address City State Zip],null AS [Service City], ")
            output.AppendLine("null AS [Service State], null AS [Service Zip Code], null AS [Service Country],null AS Phone, ")
            output.AppendLine("null AS [Alternate Phone], null AS [SMS Number], null AS [SMS Opted In], ")
            output.AppendLine("null AS Fax, null AS [Billing E-Mail], null AS [Service E-Mail], null AS Contact, ")
            output.AppendLine("null AS [Alternate Contact], null AS Type, null AS Terms,null AS [Sales Rep], ")
            output.AppendLine("null AS Balance, null AS [Sales Tax Code], null AS [Item Sales Tax Code], ")
            output.AppendLine("null AS [Sales Tax Percent], null AS [Price Level], null AS Location, ")
            output.AppendLine("null AS [Map Code], null AS [Resale Number], null AS [Account Number], ")
            output.AppendLine("null AS [Credit Limit], null AS [Customer Notes], null AS [Job Status], ")
            output.AppendLine("null AS [Job Start Date], null AS [Job Projected End Date], null AS [Job End Date], ")
            output.AppendLine("null AS [Internal PO], null AS [Customer PO], null AS [Job Description], null AS [Job Type], ")
            output.AppendLine("null AS [Invoice Number], null AS [Job Instructions],null AS [Job Amount], ")
            output.AppendLine("null AS [Job Tax], ")
            output.AppendLine("null AS [Job Total], ")
            output.AppendLine("null as [Job Taxable Amount],")
            output.AppendLine("null AS [Job Non Taxable Amount], ")
            output.AppendLine("null as [Allow Marketing],")
            output.AppendLine("null as [Marketing Campaign],")
            output.AppendLine("null AS [Scheduled Employee], ")
            output.AppendLine("null AS [Scheduled Date], null AS [Scheduled Start Time], ")
            output.AppendLine("null AS [Scheduled End Time], null AS [Scheduled Hours], ")
            output.AppendLine("null AS [Completed By], null AS [Completed Date], ")
            output.AppendLine("null AS Recurring, null AS [Recurring Description], ")
            output.AppendLine("te.Type AS [Timesheet Type], u.UInitial AS [Timesheet Employee], (CASE WHEN dbo.fnDateOnly(StartTime) IS NULL THEN dbo.fnDateOnly(EndTime) ELSE StartTime END) AS [Timesheet Date], ")
            output.AppendLine("ts.Starttime AS [Timesheet Start], ts.EndTime AS [Timesheet End], ")
            ' The stored DoubleTimeMins feeds both the minutes column and the hh:mm conversion
            ' below, with no fallback to a computed duration.
            output.AppendLine("DoubleTimeMins AS [Timesheet Minutes], ")
            output.AppendLine("dbo.fnTimeMinsToHrs(DoubleTimeMins) AS [Timesheet hh:mm], ")
            output.AppendLine("ts.Description AS [Timesheet Description], ")
            ' DoubleTimePayrollItem takes the place of PayrollItem, the last of the three payroll
            ' columns that split one timestamp across rows.
            output.AppendLine("ts.DoubleTimePayrollItem As [Timesheet Payroll Item], ts.ServiceItem As [Timesheet Service Item], ")
            output.AppendLine("null AS [Target Pest],null AS [Customer User Definable Field 1], ")
            output.AppendLine("null AS [Customer User Definable Field 2], null AS [Customer User Definable Field 3], ")
            output.AppendLine("null AS [Customer User Definable Field 4], null AS [Customer User Definable Field 5], ")
            output.AppendLine("null AS [Customer User Definable Field 6], null AS [Customer User Definable Field 7], ")
            output.AppendLine("null AS [Customer User Definable Field 8], null AS [Customer User Definable Field 9], ")
            output.AppendLine("null AS [Customer User Definable Field 10], null AS [Customer User Definable Field 11], ")
            output.AppendLine("null AS [Customer User Definable Field 12], null AS [Job User Definable Field 1], null AS [Job User Definable Field 2], ")
            output.AppendLine("null AS [Job User Definable Field 3], null AS [Job User Definable Field 4], null AS [Job User Definable Field 5], ")
            output.AppendLine("null AS [Job User Definable Field 6], null AS [Job User Definable Field 7], null AS [Job User Definable Field 8], ")
            output.AppendLine("null AS [Job User Definable Field 9], null AS [Job User Definable Field 10], null AS [Job User Definable Field 11], ")
            output.AppendLine("null AS [Job User Definable Field 12], null AS [Create Date/Time]")
            output.AppendLine("FROM tblTimestamps as ts JOIN tblUser as u ON ts.EmployeeId = u.UserId JOIN tblTimeStampEvents as te on ts.TimestampEventId = te.Id")
            ' The last branch ends without a trailing UNION ALL or a semicolon, so the returned
            ' text is one CREATE VIEW batch. Any branch added after it needs a UNION ALL line in
            ' front of it.
            output.AppendLine("WHERE TimestampEventId in (3,7) AND DoubleTimeMins <> 0")
        End If
        ' When the version check fails, the builder is still empty, so ToString returns an empty
        ' string. That is the only result other than the full CREATE VIEW text.
        Return output.ToString()
    End Function

End Class
