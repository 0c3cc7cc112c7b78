''' <summary>
''' Builds the SQL text that recreates the vwReportJobs reporting view when the database is being
''' upgraded to version 1.0.200 or later. The constructor registers the object under the same name
''' the CREATE VIEW statement uses and sets IsView to True. Create_Table_Sql then compares the
''' target version, calls Drop_Object, and assembles one SELECT. That SELECT reads tblCustomer rows
''' with RecordType 2 and pairs each row with the tblCustomer row its ParentId points at. It adds
''' totals, payments, tax, scheduling, user and lookup columns from the joined tables.
''' </summary>
Public Class vwReportJobs
	Inherits TableBase

#Region "Sub New"

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("vwReportJobs", pSource, pTarget)

		' Set Flags
		Me.IsView = True

	End Sub

#End Region

#Region "Public Functions"

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		' Declare Variables
		Dim sb As New System.Text.StringBuilder

		' Check against the database we are going to upgrade to
		If New Version(pCheckVerision) >= New Version("1.0.200") Then
			' Drop_Object runs while the text is being built, not when the text is later executed.
			' Calling this function therefore has a side effect before any CREATE runs. SQL Server
			' rejects CREATE VIEW when a view of that name already exists.
			Me.Drop_Object()
			' CREATE VIEW has to be the first statement of its batch in SQL Server, so nothing may
			' be appended before this line.
			sb.AppendLine("CREATE VIEW [dbo].[vwReportJobs] AS")
			' tblCustomer_1 is the row that ParentId points at. Customer Name, Customer Notes and
			' the customer user-definable fields come from that parent row. Job Name and the other
			' unprefixed fields come from the job row itself.
			sb.AppendLine("SELECT     tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
			sb.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
			sb.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
			sb.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
			sb.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
			sb.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
			sb.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
			sb.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
			sb.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
			sb.AppendLine("                      tblCustomer.CLatitude AS [Latitude], tblCustomer.CLongitude AS [Longitude], ")
			sb.AppendLine("                      tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
			sb.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
			sb.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
			sb.AppendLine("                      tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
			sb.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
			sb.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
			sb.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes],tblCustomer.CMemo AS [Job Memo], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], ")
			sb.AppendLine("                      tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], ")
			sb.AppendLine("                      tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], ")
			sb.AppendLine("                      tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], vwJobTotals.Cost AS [Total Cost], vwJobTotals.GrossProfit AS [Gross Profit], vwJobTotals.GrossProfitPercentage AS [Gross Profit Percentage], vwJobTotals.Total AS [Job Amount], ")
			' With no matching tblSalesTax row, COALESCE makes the rate 0 and Job Tax 0. If the
			' stored rate is 0.04 and TaxableAmount is 400, Job Tax is 16.
			sb.AppendLine("                      vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ")
			' Continuing that example with vwJobTotals.Total 500 gives 16 + 500 = 516. With no
			' vwJobTotals row, TaxableAmount and Total are NULL, so Job Tax, Job Total and Total
			' Due are NULL as well.
			sb.AppendLine("                      (vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total AS [Job Total], ")
			sb.AppendLine("                      vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], ")
			' Payment Total is not coalesced, so it shows NULL when the job has no
			' vwJobPaymentTotals row. Total Due below still treats that case as 0.
			sb.AppendLine("                      vwJobPaymentTotals.PaymentTotal AS [Payment Total], ")
			' Total Due is Job Total minus payments, e.g. 516 − 300 = 216. With no
			' vwJobPaymentTotals row payments count as 0, so Total Due is the full Job Total.
			sb.AppendLine("                      ((vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total) - COALESCE(vwJobPaymentTotals.PaymentTotal, 0) AS [Total Due], ")
			sb.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], ")
			sb.AppendLine("                      tblCustomer.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(tblCustomer.SchedStart) AS [Scheduled Start Time], ")
			' Casting the difference before dividing keeps the fraction. A difference of 90 gives
			' 1.5, where integer operands would give 90/60 = 1.
			sb.AppendLine("                      dbo.fnFormatTimeToDateTime(tblCustomer.SchedEnd) AS [Scheduled End Time], CAST(tblCustomer.SchedEnd - tblCustomer.SchedStart AS DECIMAL(18, 2)) / 60 AS [Scheduled Hours], ")
			sb.AppendLine("                      tblUser_1.UInitial AS [Completed By], tblCustomer.CompletedDate AS [Completed Date], ")
			' Category comes from the scheduler-color row matched on SchedColor. The WHERE clause
			' keeps only matches with ColorType 0, or no match at all.
			sb.AppendLine("                      tblSetupSchedulerColor.ColorKey AS Category, ")
			sb.AppendLine("                      dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], ")
			sb.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, ")
			sb.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListDateAdded AS [Added to Waiting List], tblCustomer.TmTravelStart AS [Travel Start], tblCustomer.TmTravelEnd AS [Travel End], ")
			sb.AppendLine("                      tblCustomer.TmTravelDesc AS [Travel Desc], tblCustomer.TmJobStart AS [Job Start], tblCustomer.TmJobEnd AS [Job End], tblCustomer.TmJobDesc AS [Job Desc], ")
			sb.AppendLine("                      tblCustomer.TmOtherStart AS [Other Start], tblCustomer.TmOtherEnd AS [Other End], tblCustomer.TmOtherDesc AS [Other Desc], ")
			sb.AppendLine("                      tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], tblCustomer.CTargetPest AS [Target Pest], tblCustomer.CAlertMessage AS [Alert Message], tblSetupJobException.JobException AS [Job Exception], tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], ")
			sb.AppendLine("                      tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], ")
			sb.AppendLine("                      tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], ")
			sb.AppendLine("                      tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], ")
			sb.AppendLine("                      tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], ")
			sb.AppendLine("                      tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], ")
			sb.AppendLine("                      tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], ")
			sb.AppendLine("                      tblCustomer.JUDF3 AS [Job User Definable Field 3], tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], ")
			sb.AppendLine("                      tblCustomer.JUDF6 AS [Job User Definable Field 6], tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], ")
			sb.AppendLine("                      tblCustomer.JUDF9 AS [Job User Definable Field 9], tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], ")
			' Style 120 converts to "yyyy-mm-dd hh:mi:ss", so casting back to datetime drops
			' fractional seconds. For example, 10:15:30.997 becomes 10:15:30.
			sb.AppendLine("                      tblCustomer.JUDF12 AS [Job User Definable Field 12], Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
			sb.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
			' LEFT joins keep the job row when the totals, payments, tax, exception, marketing,
			' color or user lookups have no match. The columns from those tables are then NULL.
			sb.AppendLine("                      vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN")
			sb.AppendLine("                      vwJobPaymentTotals ON tblCustomer.CustomerId = vwJobPaymentTotals.CustomerId LEFT OUTER JOIN")
			sb.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
			' This join is INNER, so a job whose ParentId matches no tblCustomer row is excluded
			' from the view.
			sb.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId LEFT OUTER JOIN")
			sb.AppendLine("                      tblSetupJobException ON tblCustomer.JobExceptionId = tblSetupJobException.Id LEFT OUTER JOIN")
			sb.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
			sb.AppendLine("                      tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue LEFT OUTER JOIN")
			sb.AppendLine("                      tblUser ON tblCustomer.SchedUserId = tblUser.UserId LEFT OUTER JOIN")
			' tblUser is joined twice under separate aliases. tblUser supplies the scheduled
			' employee's initials and tblUser_1 supplies the completing user's initials.
			sb.AppendLine("                      tblUser AS tblUser_1 ON tblCustomer.CompletedBy = tblUser_1.UserId")
			' The parent's Deleted flag is checked as well, so jobs under a deleted customer
			' disappear. A job whose SchedColor matches only rows with a nonzero ColorType is also
			' filtered out, because that ColorType is neither 0 nor NULL.
			sb.AppendLine("WHERE     (tblCustomer.RecordType = 2) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0) AND ((tblSetupSchedulerColor.ColorType = 0) OR (tblSetupSchedulerColor.ColorType is null))")

		End If

		' Return
		Return sb.ToString

	End Function

#End Region

End Class
