Imports SSSettings
''' <summary>
''' Script for a report view with one row per job schedule. The first SELECT uses the job's own
''' schedule fields. The second adds one row for each matching tblJobCustomDates entry.
''' </summary>
Public Class vwReportScheduleAdditionalDates
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportScheduleAdditionalDates", pSource, pTarget)
        IsView = True
    End Sub
    ''' <summary>
    ''' Returns an empty string when pCheckVerision is below 1.0.198. New Version throws if the
    ''' string is not a dotted version of two to four numeric parts.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lRet As New Text.StringBuilder

        ' Compared as versions, not as text: 1.0.1000 passes and 1.0.99 does not.
        If New Version(pCheckVerision) >= New Version("1.0.198") Then
            ' Drop_Object runs only when the version qualifies. Below 1.0.198 this method calls
            ' nothing.
            Drop_Object()
            lRet.AppendLine("CREATE VIEW [dbo].[vwReportScheduleAdditionalDates] AS")
            ' UNION ALL matches columns by position and takes names from this SELECT. Any column
            ' added, removed or moved here must be mirrored at the same place in the second
            ' SELECT.
            lRet.AppendLine("SELECT tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS [Active], tblCustomer.CClass AS [Class], tblCustomer.CCompanyName AS [Company], tblCustomer.CSalutation AS [Salutation], tblCustomer.CFirstName AS [First Name], tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], ")
            lRet.AppendLine("tblCustomer.CBAddr1 AS [Bill Address 1], tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            lRet.AppendLine("tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
            lRet.AppendLine("tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            lRet.AppendLine("tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], ")
            lRet.AppendLine("tblCustomer.CLocation AS Location, tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], ")
            ' [TaxableAmount] and [Total] are unqualified. They resolve to vwJobTotals only while
            ' no other joined table has a column of that name. COALESCE treats a missing tax row
            ' as zero: TaxableAmount 200 at 0.05 gives Job Tax 10, and with Total 500 gives Job
            ' Total 510. A job with no vwJobTotals row gets NULL for both.
            lRet.AppendLine("tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], vwJobTotals.Total AS [Job Amount], [TaxableAmount] * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ([TaxableAmount] * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0))+[Total] AS [Job Total], ")
            ' Converting to Float before dividing by 60 keeps fractions. A difference of 90 gives
            ' 1.5, not the integer result 1.
            lRet.AppendLine("vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], tblCustomer.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime([tblCustomer].[SchedStart]) AS [Scheduled Start Time], dbo.fnFormatTimeToDateTime([tblCustomer].[SchedEnd]) AS [Scheduled End Time], Convert(Float, (tblCustomer.SchedEnd-tblCustomer.SchedStart))/60 AS [Scheduled Hours], tblSetupSchedulerColor.ColorKey AS Category, ")
            lRet.AppendLine("dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], ")
            lRet.AppendLine("tblCustomer.CTargetPest AS [Target Pest], tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
            ' Style 120 text has no fractional seconds, so the round trip through varchar drops
            ' milliseconds. For example, 12:30:45.678 becomes 12:30:45.
            lRet.AppendLine("tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon],")
            lRet.AppendLine("tblCustomer.TmTravelStart as [Travel Start], tblCustomer.TmTravelEnd as [Travel End], tblCustomer.TmTravelDesc as [Travel Desc], tblCustomer.TmJobStart as  [Job Start],")
            lRet.AppendLine("tblCustomer.TmJobEnd as [Job End], tblCustomer.TmJobDesc as [Job Desc], tblCustomer.TmOtherStart as [Other Start], tblCustomer.TmOtherEnd as [Other End], tblCustomer.TmOtherDesc as [Other Desc]")
            ' The inner joins drop a job whose parent row or SchedUserId user has no match. The
            ' left joins keep the job and yield NULLs.
            lRet.AppendLine("FROM (((((tblCustomer LEFT JOIN vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId) LEFT JOIN tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef) INNER JOIN tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId) INNER JOIN tblUser ON tblCustomer.SchedUserId = tblUser.UserId) LEFT JOIN tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId) LEFT JOIN tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue")
            ' The IS NULL branch keeps jobs with no matching color row. Without it, this WHERE
            ' would turn the color LEFT JOIN into an inner join. If a color value's only rows have
            ' a nonzero ColorType, the job is removed.
            lRet.AppendLine("WHERE (((tblCustomer.RecordType)=2) And ((tblCustomer.Deleted)=0) And ((tblCustomer_1.Deleted)=0) And ((tblSetupSchedulerColor.ColorType = 0) Or (tblSetupSchedulerColor.ColorType Is null)))")
            lRet.AppendLine("")
            ' This half gives one row per tblJobCustomDates entry, so a job with three custom
            ' dates adds three rows. Jobs with no custom dates are absent from this half.
            lRet.AppendLine("UNION ALL SELECT tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS [Active], tblCustomer.CClass AS [Class], tblCustomer.CCompanyName AS [Company], tblCustomer.CSalutation AS [Salutation], tblCustomer.CFirstName AS [First Name], tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], ")
            ' Built with + instead of fnFormatCityStateZip. Under the default
            ' CONCAT_NULL_YIELDS_NULL setting, a NULL city, state or postal code makes the whole
            ' value NULL.
            lRet.AppendLine("tblCustomer.CBAddr1 AS [Bill Address 1], tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], tblCustomer.CBCity + ' ' + tblCustomer.CBState + ' ' + tblCustomer.CBPostalCode AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            lRet.AppendLine("tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], tblCustomer.CSCity + ' ' + tblCustomer.CSState + ' ' + tblCustomer.CSPostalCode AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
            lRet.AppendLine("tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            lRet.AppendLine("tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], ")
            lRet.AppendLine("tblCustomer.CLocation AS Location, tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], ")
            lRet.AppendLine("tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], vwJobTotals.Total AS [Job Amount], [TaxableAmount] * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ([TaxableAmount] * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0))+[Total] AS [Job Total], ")
            ' Date, times, hours, user and color come from the custom date row, not the job's own
            ' schedule fields. All other columns repeat the job's values.
            lRet.AppendLine("vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], tblJobCustomDates.CustomDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime([tblJobCustomDates].[CustomStart]) AS [Scheduled Start Time], dbo.fnFormatTimeToDateTime([tblJobCustomDates].[CustomEnd]) AS [Scheduled End Time], Convert(Float, ([tblJobCustomDates].[CustomEnd]-[tblJobCustomDates].[CustomStart]))/60 AS [Scheduled Hours], tblSetupSchedulerColor.ColorKey AS Category, ")
            lRet.AppendLine("dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], ")
            lRet.AppendLine("tblCustomer.CTargetPest AS [Target Pest], tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
            lRet.AppendLine("tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon],")
            lRet.AppendLine("tblCustomer.TmTravelStart as [Travel Start], tblCustomer.TmTravelEnd as [Travel End], tblCustomer.TmTravelDesc as [Travel Desc], tblCustomer.TmJobStart as [Job Start],")
            lRet.AppendLine("tblCustomer.TmJobEnd as [Job End], tblCustomer.TmJobDesc as [Job Desc], tblCustomer.TmOtherStart as [Other Start], tblCustomer.TmOtherEnd as [Other End], tblCustomer.TmOtherDesc as [Other Desc]")
            ' tblUser and tblSetupSchedulerColor join on tblJobCustomDates here. The custom date's
            ' user and color therefore decide whether the row survives the inner join and the
            ' color filter.
            lRet.AppendLine("FROM ((((((tblCustomer LEFT JOIN vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId) LEFT JOIN tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef) INNER JOIN tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId) LEFT JOIN tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId) INNER JOIN tblJobCustomDates ON tblCustomer.CustomerId = tblJobCustomDates.CustomerId) LEFT JOIN tblSetupSchedulerColor ON tblJobCustomDates.SchedColor = tblSetupSchedulerColor.ColorValue) INNER JOIN tblUser ON tblJobCustomDates.CustomUserId = tblUser.UserId")
            lRet.AppendLine("WHERE (((tblCustomer.RecordType)=2) AND ((tblCustomer.Deleted)=0) AND ((tblCustomer_1.Deleted)=0) AND ((tblSetupSchedulerColor.ColorType = 0) OR (tblSetupSchedulerColor.ColorType is null)))")
        End If

        Return lRet.ToString
    End Function

End Class
