' Builds the script that recreates a reporting view over job history, with one row per history
' record joined to its parent customer and to per-job item totals. TableBase receives the name and
' both databases. Create_Table_Sql checks the supplied version against a threshold and, only when
' it is met, drops the existing object and returns the CREATE VIEW text; otherwise it returns an
' empty string. The view reads vwGetHistoryItemTotals, vwTimestampTotal and several dbo formatting
' functions, so those must exist in the target before this script runs.
Imports MiroRia.Database

Public Class vwReportHistory
    Inherits TableBase

#Region "Constructors"
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportHistory", pSource, pTarget)
        IsView = True
    End Sub
#End Region

#Region "Override"
    ''' <summary>
    ''' The threshold here is 1.0.200, so a version such as 1.0.199 returns an empty string and
    ''' leaves the current view untouched.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSQL As New System.Text.StringBuilder

        'get correct version structure
        If New System.Version(pCheckVerision) >= New System.Version("1.0.200") Then

            Drop_Object()
            vSQL.AppendLine("CREATE VIEW [dbo].[vwReportHistory] AS")
            ' Columns prefixed h come from the history row itself, so names and addresses reflect
            ' what was recorded on the job. Columns from c1, such as balance, SMS details and
            ' customer user fields, are read live from the customer.
            vSQL.AppendLine("SELECT c1.CName [Customer Name], h.CName [Job Name], h.CClass Class, h.CCompanyName Company, h.CSalutation Salutation")
            vSQL.AppendLine("    , h.CFirstName [First Name], h.CMiddleName [Middle Name], h.CLastName [Last Name], h.CBAddr1 [Bill Address 1], h.CBAddr2 [Bill Address 2]")
            vSQL.AppendLine("    , h.CBAddr3 [Bill Address 3], h.CBAddr4 [Bill Address 4], dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) [Bill Address City State Zip]")
            vSQL.AppendLine("    , h.CBCity [Bill City], h.CBState [Bill State], h.CBPostalCode [Bill Zip Code], h.CBCountry [Bill Country], h.CSAddr1 [Service Address 1]")
            vSQL.AppendLine("    , h.CSAddr2 [Service Address 2], h.CSAddr3 [Service Address 3], h.CSAddr4 [Service Address 4]")
            vSQL.AppendLine("    , dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) [Service Address City State Zip], h.CSCity [Service City]")
            vSQL.AppendLine("    , h.CSState [Service State], h.CSPostalCode [Service Zip Code], h.CSCountry [Service Country], h.CPhone Phone, h.CAltPhone [Alternate Phone]")
            vSQL.AppendLine("    , c1.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c1.SMSOptedIn) AS [SMS Opted In]")
            vSQL.AppendLine("    , h.CFax Fax, h.CEMail [Billing E-Mail], h.CSEMail [Service E-Mail], h.CContact Contact, h.CAltContact [Alternate Contact], h.CTypeRef [Type], h.CTermsRef Terms")
            vSQL.AppendLine("    , h.CSalesRepRef [Sales Rep], c1.COpenBalance Balance, h.CSalesTaxCodeRef [Sales Tax Code], h.CItemSalesTaxRef [Item Sales Tax Code]")
            vSQL.AppendLine("    , v.SalesTaxPercent [Sales Tax Percent], h.CPriceLevel [Price Level], h.CLocation [Location], h.CMapCode [Map Code]")
            vSQL.AppendLine("    , h.CResaleNumber [Resale Number], h.CAccountNumber [Account Number], h.CCreditLimit [Credit Limit], h.CNote [Customer Notes]")
            vSQL.AppendLine("    , dbo.fnJobStatusToString(h.CJobStatus) [Job Status], h.CJobStartDate [Job Start Date], h.CJobProjEndDate [Job Projected End Date]")
            vSQL.AppendLine("    , h.CJobEndDate [Job End Date], h.CJobPO [Internal PO], h.CJobCustPO [Customer PO], h.CJobDesc [Job Description], h.CJobTypeRef [Job Type], h.CJobInvoice [Invoice Number]")
            vSQL.AppendLine("    , h.CJobInstructions [Job Instructions], v.Cost [Total Cost], v.GrossProfit [Gross Profit], v.GrossProfitPercentage [Gross Profit Percentage]")
            ' Tax is computed here rather than stored: with TaxableAmount 100, SalesTaxPercent
            ' 0.07 and Total 150, Job Tax is 7 and Job Total is 157. When no totals row exists,
            ' the outer join leaves all of these NULL.
            vSQL.AppendLine("    , v.Total [Job Amount], v.TaxableAmount * v.SalesTaxPercent [Job Tax], v.TaxableAmount * v.SalesTaxPercent + v.Total [Job Total]")
            vSQL.AppendLine("    , v.TaxableAmount [Job Taxable Amount], v.NonTaxableAmount [Job Non Taxable Amount], dbo.fnFormatYesNo(h.CMktgAllow) [Allow Marketing]")
            vSQL.AppendLine("    , h.CMktgCampaign [Marketing Campaign], h.CompleteUser [Completed By], h.CompleteDate [Completed Date]")
            ' Strips the date part and keeps only the time of day. Subtracting the whole days
            ' since day 0 leaves the time on day 0, and adding the literal moves it onto that base
            ' date, so any completion at 14:30 reports as 14:30 on the base date.
            vSQL.AppendLine("    , '1899-12-30' + dateadd(day, -datediff(day, 0, h.CompleteDate), h.CompleteDate) [Completed Time]")
            vSQL.AppendLine("    , h.CompleteStart [Job Start Time], h.CompleteEnd [Job End Time]")
            vSQL.AppendLine("    , Cast(Convert(varchar(50), h.ScheduledStart, 120) AS datetime) [Scheduled Start]")
            vSQL.AppendLine("    , Cast(Convert(varchar(50), h.ScheduledEnd, 120) AS datetime) [Scheduled End]")
            ' Minutes are cast to decimal before dividing by 60 so the result is fractional; a
            ' 90-minute slot gives 1.5 rather than the integer 1.
            vSQL.AppendLine("    , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 [Scheduled Hours]")
            ' This scalar subquery expects at most one vwTimestampTotal row per history id and
            ' event id. No row gives NULL, and more than one raises an error when the view is
            ' queried.
            vSQL.AppendLine("    , CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Actual Hours]")
            ' Scheduled minus actual, so a 2-hour slot with 1.5 actual hours shows 0.5; a NULL
            ' actual makes the whole difference NULL.
            vSQL.AppendLine("    , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 - CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Scheduled vs Actual Hours]")
            vSQL.AppendLine("    , dbo.fnRecurToString(h.CompleteRecur) Recurring, h.CompleteRecurDesc [Recurring Description], h.CTargetPest [Target Pest], h.JobException [Job Exception]")
            vSQL.AppendLine("    , CASE")
            ' WHEN branches are tested in order, so for bill types 0 and 2 a NULL or empty TxnId
            ' yields 'None' before the next branch can return TxnType. Bill types 1, 3 and 4 use
            ' the posted flag instead. Any other bill type or flag value falls through to NULL,
            ' since there is no ELSE.
            vSQL.AppendLine("         WHEN (h.CJobBillType = 0 OR h.CJobBillType = 2) AND (h.TxnId IS NULL OR h.TxnId = '') THEN 'None'")
            vSQL.AppendLine("         WHEN (h.CJobBillType = 0 OR h.CJobBillType = 2) THEN h.TxnType")
            vSQL.AppendLine("         WHEN (h.CJobBillType = 1 OR h.CJobBillType = 3 OR h.CJobBillType = 4) AND (h.CJobBillTypePosted = 0) THEN 'None'")
            vSQL.AppendLine("         WHEN (h.CJobBillType = 1 OR h.CJobBillType = 3 OR h.CJobBillType = 4) AND (h.CJobBillTypePosted = -1) THEN 'Batch Invoice'")
            vSQL.AppendLine("      END AS [QuickBooks Transaction Created]")
            vSQL.AppendLine("    , c1.CUDF1 [Customer User Definable Field 1], c1.CUDF2 [Customer User Definable Field 2], c1.CUDF3 [Customer User Definable Field 3], c1.CUDF4 [Customer User Definable Field 4]")
            vSQL.AppendLine("    , c1.CUDF5 [Customer User Definable Field 5], c1.CUDF6 [Customer User Definable Field 6], c1.CUDF7 [Customer User Definable Field 7]")
            vSQL.AppendLine("    , c1.CUDF8 [Customer User Definable Field 8], c1.CUDF9 [Customer User Definable Field 9], c1.CUDF10 [Customer User Definable Field 10]")
            vSQL.AppendLine("    , c1.CUDF11 [Customer User Definable Field 11], c1.CUDF12 [Customer User Definable Field 12], h.JUDF1 [Job User Definable Field 1]")
            vSQL.AppendLine("    , h.JUDF2 [Job User Definable Field 2], h.JUDF3 [Job User Definable Field 3], h.JUDF4 [Job User Definable Field 4], h.JUDF5 [Job User Definable Field 5]")
            vSQL.AppendLine("    , h.JUDF6 [Job User Definable Field 6], h.JUDF7 [Job User Definable Field 7], h.JUDF8 [Job User Definable Field 8], h.JUDF9 [Job User Definable Field 9]")
            vSQL.AppendLine("    , h.JUDF10 [Job User Definable Field 10], h.JUDF11 [Job User Definable Field 11], h.JUDF12 [Job User Definable Field 12]")
            ' The style 120 conversion round-trips the timestamp through text, truncating
            ' fractional seconds.
            vSQL.AppendLine("    , Cast(Convert(varchar(50), h.HistoryTimestamp, 120) AS datetime) [Create Date/Time], h.PostedBy [Posted By]")
            ' Each time column repeats the same single-row expectation on vwTimestampTotal,
            ' differing only in the event id filter.
            vSQL.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 4) [Production Time]")
            vSQL.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 5) [Travel Time]")
            vSQL.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 6) [Other Time]")
            ' The plain JOIN is inner, so history whose ParentId matches no customer is excluded,
            ' while the LEFT JOIN keeps history that has no item totals.
            vSQL.AppendLine("FROM tblHistory h LEFT JOIN vwGetHistoryItemTotals v ON h.HistoryId = v.HistoryId JOIN tblCustomer c1 ON h.ParentId = c1.CustomerId")
            ' Filtering on the customer rather than the history row hides every job belonging to a
            ' deleted customer.
            vSQL.AppendLine("WHERE c1.Deleted = 0")
        End If

        Return vSQL.ToString
    End Function

#End Region
End Class
