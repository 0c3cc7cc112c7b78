' Produces the CREATE VIEW script for vwReportServicedEquipment, a flat report whose rows come
' from the tblEquipmentServiced records attached to each job. Each row also carries columns from
' the job's own customer row, its parent customer row and the equipment, plus job totals, tax,
' marketing, scheduling and user lookups. The class gives its view name to TableBase and marks
' itself as a view. Create_Table_Sql builds the text only when the supplied version is 1.0.200 or
' later, and in that case calls Drop_Object while building it.
Imports System.Text

Public Class vwReportServicedEquipment
	Inherits TableBase
	''' <summary>
	''' The name passed to the base constructor is the object's identity for TableBase. IsView can
	''' only be set after MyBase.New returns, because Visual Basic requires the base constructor
	''' call to be the first statement.
	''' </summary>
	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("vwReportServicedEquipment", pSource, pTarget)
		IsView = True
	End Sub

	''' <summary>
	''' pCheckVerision is parsed with System.Version, so it must be a dotted numeric string; a
	''' malformed value throws before anything is dropped or built. The result is either the
	''' complete view script or an empty string.
	''' </summary>
	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		' System.Version compares component by component as integers, so "1.0.1000" counts as
		' newer than "1.0.200" even though a plain string comparison would put it earlier.
		' "1.0.199" fails the test and leaves the builder empty.
		If New Version(pCheckVerision) >= New Version("1.0.200") Then

			' Drop_Object runs only inside the gate, so for older versions this class leaves the
			' object alone. SQL Server rejects CREATE VIEW when the name is already taken, which
			' is why the drop precedes use of the returned script.
			Me.Drop_Object()

			strSql.AppendLine("CREATE VIEW [dbo].[vwReportServicedEquipment] AS")
			' Customer Name is read from the parent row (tblCustomer_1), while Job Name and most
			' other columns come from the job row, because the view is built on job records joined
			' to their parent.
			strSql.AppendLine("SELECT     tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
			strSql.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], tblCustomer.CMiddleName AS [Middle Name], ")
			strSql.AppendLine("                      tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], ")
			strSql.AppendLine("                      tblCustomer.CBAddr4 AS [Bill Address 4], dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], ")
			strSql.AppendLine("                      tblCustomer.CBCity AS [Bill City], tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
			strSql.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
			strSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
			strSql.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CLatitude AS Latitude, ")
			strSql.AppendLine("                      tblCustomer.CLongitude AS Longitude, tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
			strSql.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], ")
			strSql.AppendLine("                      tblCustomer.CContact AS Contact, tblCustomer.CAltContact AS [Alternate Contact], tblEquipment.EItem AS [Equipment Item], tblEquipment.EDescription AS [Equipment Description], ")
			strSql.AppendLine("                      tblEquipment.EQuantity AS [Equipment Quantity], tblEquipment.ERate AS [Equipment Rate], ")
			strSql.AppendLine("                      tblEquipment.ELocation AS [Equipment Location], tblEquipment.EModel AS [Equipment Model], tblEquipment.ESerial AS [Equipment Serial], ")
			strSql.AppendLine("                      tblEquipment.EInstallDate AS [Equipment Install Date], tblEquipment.EWarrantyExpires AS [Equipment Warranty Expires], ")
			strSql.AppendLine("                      tblEquipment.ELastServiceDate AS [Equipment Last Service Date], tblEquipment.ENextServiceDate AS [Equipment Next Service Date], ")
			' vwEquipmentGroup and tblSetupEquipmentType are left-joined, so equipment without a
			' group or type still appears, with Equipment Group or Equipment Type NULL.
			strSql.AppendLine("                      vwEquipmentGroup.FullName AS [Equipment Group], tblSetupEquipmentType.Type AS [Equipment Type], ")
			strSql.AppendLine("                      tblEquipment.EStatus AS [Equipment Status], tblEquipment.ENotes AS [Equipment Notes], tblEquipmentServiced.Note AS [Serviced Equipment Notes], ")
			' CONVERT style 120 yields a yyyy-mm-dd hh:mi:ss string with no fractional seconds.
			' Casting it back to datetime therefore truncates the stamp to whole seconds, so
			' 10:15:30.997 becomes 10:15:30. Create Date/Time at the end of the list uses the same
			' pattern.
			strSql.AppendLine("                      CAST(CONVERT(varchar(50), tblEquipmentServiced.CreateDateTime, 120) AS datetime) AS [Serviced Equipment Create Date/Time], tblEquipmentServiced.CreateUser AS [Serviced Equipment Create Logon], ")
			strSql.AppendLine("                      tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
			strSql.AppendLine("                      tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
			strSql.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, tblCustomer.CMapCode AS [Map Code], ")
			' Customer Notes comes from the parent row, whereas Job Memo on the next line comes
			' from the job row.
			strSql.AppendLine("                      tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], ")
			strSql.AppendLine("                      tblCustomer.CMemo AS [Job Memo], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], tblCustomer.CJobStartDate AS [Job Start Date], ")
			strSql.AppendLine("                      tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], ")
			strSql.AppendLine("                      tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], ")
			strSql.AppendLine("                      vwJobTotals.Cost AS [Total Cost], vwJobTotals.GrossProfit AS [Gross Profit], vwJobTotals.GrossProfitPercentage AS [Gross Profit Percentage], vwJobTotals.Total AS [Job Amount], ")
			' Job Tax multiplies the taxable amount by the sales-tax percent, and COALESCE turns a
			' missing tax row into zero tax. With TaxableAmount 100, a stored percent of 0.07 and
			' Total 150, Job Tax is 7 and Job Total is 157. When vwJobTotals has no row for the
			' job, TaxableAmount is NULL and both columns stay NULL.
			strSql.AppendLine("                      vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) + vwJobTotals.Total AS [Job Total], ")
			strSql.AppendLine("                      vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], ")
			strSql.AppendLine("                      tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], tblCustomer.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(tblCustomer.SchedStart) ")
			' Scheduled Hours casts the SchedEnd minus SchedStart difference to DECIMAL before
			' dividing by 60. A difference of 90 therefore gives 1.5 rather than the 1 that
			' integer division would give.
			strSql.AppendLine("                      AS [Scheduled Start Time], dbo.fnFormatTimeToDateTime(tblCustomer.SchedEnd) AS [Scheduled End Time], CAST(tblCustomer.SchedEnd - tblCustomer.SchedStart AS DECIMAL(18, 2)) / 60 AS [Scheduled Hours], ")
			strSql.AppendLine("                      tblUser_1.UInitial AS [Completed By], tblCustomer.CompletedDate AS [Completed Date], tblSetupSchedulerColor.ColorKey AS Category, dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, ")
			strSql.AppendLine("                      tblCustomer.SchedRecurDesc AS [Recurring Description], dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, ")
			strSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListDateAdded AS [Added to Waiting List], tblCustomer.TmTravelStart AS [Travel Start], ")
			strSql.AppendLine("                      tblCustomer.TmTravelEnd AS [Travel End], tblCustomer.TmTravelDesc AS [Travel Desc], tblCustomer.TmJobStart AS [Job Start], tblCustomer.TmJobEnd AS [Job End], ")
			strSql.AppendLine("                      tblCustomer.TmJobDesc AS [Job Desc], tblCustomer.TmOtherStart AS [Other Start], tblCustomer.TmOtherEnd AS [Other End], tblCustomer.TmOtherDesc AS [Other Desc], ")
			strSql.AppendLine("                      tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], tblCustomer.CTargetPest AS [Target Pest], tblCustomer.CAlertMessage AS [Alert Message], ")
			' Customer user-definable fields come from the parent row and job user-definable
			' fields from the job row, following the same split as Customer Name and Job Name.
			strSql.AppendLine("                      tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], ")
			strSql.AppendLine("                      tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], ")
			strSql.AppendLine("                      tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], ")
			strSql.AppendLine("                      tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
			strSql.AppendLine("                      tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], ")
			strSql.AppendLine("                      tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], ")
			strSql.AppendLine("                      tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], ")
			strSql.AppendLine("                      tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], ")
			strSql.AppendLine("                      tblEquipment.EUDF1 AS [Equipment User Definable Field 1], tblEquipment.EUDF2 AS [Equipment User Definable Field 2], ")
			strSql.AppendLine("                      tblEquipment.EUDF3 AS [Equipment User Definable Field 3], tblEquipment.EUDF4 AS [Equipment User Definable Field 4], ")
			strSql.AppendLine("                      tblEquipment.EUDF5 AS [Equipment User Definable Field 5], tblEquipment.EUDF6 AS [Equipment User Definable Field 6], ")
			strSql.AppendLine("                      tblEquipment.EUDF7 AS [Equipment User Definable Field 7], tblEquipment.EUDF8 AS [Equipment User Definable Field 8], ")
			strSql.AppendLine("                      tblEquipment.EUDF9 AS [Equipment User Definable Field 9], tblEquipment.EUDF10 AS [Equipment User Definable Field 10], ")
			strSql.AppendLine("                      tblEquipment.EUDF11 AS [Equipment User Definable Field 11], tblEquipment.EUDF12 AS [Equipment User Definable Field 12], ")
			strSql.AppendLine("                      tblEquipmentServiced.SEUDF1 AS [Serviced Equipment User Definable Field 1], tblEquipmentServiced.SEUDF2 AS [Serviced Equipment User Definable Field 2], ")
			strSql.AppendLine("                      tblEquipmentServiced.SEUDF3 AS [Serviced Equipment User Definable Field 3], tblEquipmentServiced.SEUDF4 AS [Serviced Equipment User Definable Field 4], ")
			strSql.AppendLine("                      tblEquipmentServiced.SEUDF5 AS [Serviced Equipment User Definable Field 5], tblEquipmentServiced.SEUDF6 AS [Serviced Equipment User Definable Field 6], ")
			strSql.AppendLine("                      tblEquipmentServiced.SEUDF7 AS [Serviced Equipment User Definable Field 7], tblEquipmentServiced.SEUDF8 AS [Serviced Equipment User Definable Field 8], ")
			strSql.AppendLine("                      tblEquipmentServiced.SEUDF9 AS [Serviced Equipment User Definable Field 9], tblEquipmentServiced.SEUDF10 AS [Serviced Equipment User Definable Field 10], ")
			strSql.AppendLine("                      tblEquipmentServiced.SEUDF11 AS [Serviced Equipment User Definable Field 11], tblEquipmentServiced.SEUDF12 AS [Serviced Equipment User Definable Field 12], ")
			strSql.AppendLine("                      CAST(CONVERT(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon] ")
			' tblCustomer here is the job row. The LEFT joins to vwJobTotals and tblSalesTax keep
			' jobs that have no totals or tax code, while the INNER joins that follow drop any job
			' lacking a parent row or a serviced-equipment record.
			strSql.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
			strSql.AppendLine("                      vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN")
			strSql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
			' Joining tblCustomer to itself on ParentId gives each job its parent row under the
			' alias tblCustomer_1; a job whose ParentId matches no row is excluded.
			strSql.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId INNER JOIN")
			' Each tblEquipmentServiced row for the job yields a report row, and its EquipmentId
			' must match a tblEquipment row or that record is left out.
			strSql.AppendLine("                      tblEquipmentServiced ON tblCustomer.CustomerId = tblEquipmentServiced.CustomerId INNER JOIN")
			strSql.AppendLine("                      tblEquipment ON tblEquipmentServiced.EquipmentId = tblEquipment.Id LEFT OUTER JOIN")
			strSql.AppendLine("                      vwEquipmentGroup ON tblEquipment.EGroupId = vwEquipmentGroup.Id LEFT OUTER JOIN")
			strSql.AppendLine("                      tblSetupEquipmentType ON tblEquipment.ETypeId = tblSetupEquipmentType.Id LEFT OUTER JOIN")
			strSql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
			' SchedColor is matched to ColorValue with no ColorType condition here; the ColorType
			' test is applied in the WHERE clause instead.
			strSql.AppendLine("                      tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue LEFT OUTER JOIN")
			' tblUser is joined twice, once for the scheduled employee and once (as tblUser_1) for
			' the user in CompletedBy, so either can be NULL independently.
			strSql.AppendLine("                      tblUser ON tblCustomer.SchedUserId = tblUser.UserId LEFT OUTER JOIN")
			strSql.AppendLine("                      tblUser AS tblUser_1 ON tblCustomer.CompletedBy = tblUser_1.UserId")
			' Only rows with RecordType 2 qualify, and neither the job nor its parent may be
			' deleted. Because the ColorType test sits in WHERE rather than in the join, a job
			' with no matching color stays in (ColorType IS NULL). A job whose SchedColor matches
			' only rows with a non-zero ColorType drops out of the view.
			strSql.AppendLine("WHERE     (tblCustomer.RecordType = 2) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0) AND (tblSetupSchedulerColor.ColorType = 0 OR")
			strSql.AppendLine("                      tblSetupSchedulerColor.ColorType IS NULL)")
		End If

		' Returns an empty string when the version gate was not passed; otherwise it returns the
		' whole script, with one line break per AppendLine call.
		Return strSql.ToString

	End Function

End Class
