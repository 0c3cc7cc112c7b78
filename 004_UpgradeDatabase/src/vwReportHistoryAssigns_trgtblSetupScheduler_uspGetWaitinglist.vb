' Builds the SQL text that creates three database objects during an upgrade: a reporting view over
' job history, an update trigger on the scheduler setup table, and a stored procedure that lists
' waiting-list customers. Each class passes its object name to TableBase and sets the flag for its
' object kind. Create_Table_Sql then calls Drop_Object and returns the CREATE script as a string.
' For the view and the trigger, both steps happen only when the target version reaches a
' threshold; otherwise the result is an empty string. The trigger script also rebuilds two helper
' views whenever the scheduler setup row is updated.
Imports MiroRia.Constants
Imports System.Text


''' <summary>
''' Reporting view with one row per history record plus one extra row per assignment of that record,
''' for customers not marked deleted.
''' </summary>
Public Class vwReportHistoryAssigns
    Inherits TableBase
    ''' <summary>
    ''' IsView marks this object as a view for TableBase; the name passed to MyBase.New matches the
    ''' view named in the CREATE text.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportHistoryAssigns", pSource, pTarget)

        IsView = True

    End Sub

    ''' <summary>
    ''' Returns the full CREATE VIEW script, or an empty string when pCheckVerision is below the
    ''' threshold.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sbSQL As New StringBuilder

        ' System.Version compares each component as a number, so "1.0.200" passes while "1.0.99"
        ' does not, because 99 is less than 198 (a plain string comparison would rank them the
        ' other way). A string that Version cannot parse throws instead of returning.
        If New Version(pCheckVerision) >= New Version("1.0.198") Then
            ' Drop_Object runs only inside the version check, so below the threshold nothing is
            ' dropped and no SQL is returned.
            Drop_Object()
            ' The two SELECTs of the UNION ALL below must keep the same number, order and types of
            ' columns, because UNION ALL pairs columns by position, not by alias; any column added
            ' to one branch must be added to the other at the same place.
            sbSQL.AppendLine("CREATE VIEW [dbo].[vwReportHistoryAssigns] AS")
            sbSQL.AppendLine("SELECT")
            sbSQL.AppendLine("  c1.CName AS [Customer Name]")
            sbSQL.AppendLine("  , h.CName AS [Job Name]")
            sbSQL.AppendLine("  , h.CClass AS [Class]")
            sbSQL.AppendLine("  , h.CCompanyName AS [Company]")
            sbSQL.AppendLine("  , h.CSalutation AS [Salutation]")
            sbSQL.AppendLine("  , h.CFirstName AS [First Name]")
            sbSQL.AppendLine("  , h.CMiddleName AS [Middle Name]")
            sbSQL.AppendLine("  , h.CLastName AS [Last Name]")
            sbSQL.AppendLine("  , h.CBAddr1 AS [Bill Address 1]")
            sbSQL.AppendLine("  , h.CBAddr2 AS [Bill Address 2]")
            sbSQL.AppendLine("  , h.CBAddr3 AS [Bill Address 3]")
            sbSQL.AppendLine("  , h.CBAddr4 AS [Bill Address 4]")
            sbSQL.AppendLine("  , dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) AS [Bill Address City State Zip]")
            sbSQL.AppendLine("  , h.CBCity AS [Bill City]")
            sbSQL.AppendLine("  , h.CBState AS [Bill State]")
            sbSQL.AppendLine("  , h.CBPostalCode AS [Bill Zip Code]")
            sbSQL.AppendLine("  , h.CBCountry AS [Bill Country]")
            sbSQL.AppendLine("  , h.CSAddr1 AS [Service Address 1]")
            sbSQL.AppendLine("  , h.CSAddr2 AS [Service Address 2]")
            sbSQL.AppendLine("  , h.CSAddr3 AS [Service Address 3]")
            sbSQL.AppendLine("  , h.CSAddr4 AS [Service Address 4]")
            sbSQL.AppendLine("  , dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) AS [Service Address City State Zip]")
            sbSQL.AppendLine("  , h.CSCity AS [Service City]")
            sbSQL.AppendLine("  , h.CSState AS [Service State]")
            sbSQL.AppendLine("  , h.CSPostalCode AS [Service Zip Code]")
            sbSQL.AppendLine("  , h.CSCountry AS [Service Country]")
            sbSQL.AppendLine("  , h.CPhone AS Phone")
            sbSQL.AppendLine("  , h.CAltPhone AS [Alternate Phone]")
            sbSQL.AppendLine("  , c1.SMSNumber AS [SMS Number]")
            sbSQL.AppendLine("  , dbo.fnFormatYesNo(c1.SMSOptedIn) AS [SMS Opted In]")
            sbSQL.AppendLine("  , h.CFax AS Fax")
            sbSQL.AppendLine("  , h.CEMail AS [Billing E-Mail]")
            sbSQL.AppendLine("  , h.CSEMail AS [Service E-Mail]")
            sbSQL.AppendLine("  , h.CContact AS Contact")
            sbSQL.AppendLine("  , h.CAltContact AS [Alternate Contact]")
            sbSQL.AppendLine("  , h.CTypeRef AS [Type]")
            sbSQL.AppendLine("  , h.CTermsRef AS Terms")
            sbSQL.AppendLine("  , h.CSalesRepRef AS [Sales Rep]")
            ' Balance, the SMS fields and the customer UDFs come from the current customer row c1,
            ' while most other columns come from the history row h, so they show the customer's
            ' present values rather than those stored with the job.
            sbSQL.AppendLine("  , c1.COpenBalance AS [Balance]")
            sbSQL.AppendLine("  , h.CSalesTaxCodeRef AS [Sales Tax Code]")
            sbSQL.AppendLine("  , h.CItemSalesTaxRef AS [Item Sales Tax Code]")
            sbSQL.AppendLine("  , v.SalesTaxPercent AS [Sales Tax Percent]")
            sbSQL.AppendLine("  , h.CLocation AS Location")
            sbSQL.AppendLine("  , h.CMapCode AS [Map Code]")
            sbSQL.AppendLine("  , h.CResaleNumber AS [Resale Number]")
            sbSQL.AppendLine("  , h.CAccountNumber AS [Account Number]")
            sbSQL.AppendLine("  , h.CCreditLimit AS [Credit Limit]")
            sbSQL.AppendLine("  , h.CNote AS [Customer Notes]")
            sbSQL.AppendLine("  , dbo.fnJobStatusToString(h.CJobStatus) AS [Job Status]")
            sbSQL.AppendLine("  , h.CJobStartDate AS [Job Start Date]")
            sbSQL.AppendLine("  , h.CJobProjEndDate AS [Job Projected End Date]")
            sbSQL.AppendLine("  , h.CJobEndDate AS [Job End Date]")
            sbSQL.AppendLine("  , h.CJobPO AS [Internal PO]")
            sbSQL.AppendLine("  , h.CJobCustPO AS [Customer PO]")
            sbSQL.AppendLine("  , h.CJobDesc AS [Job Description]")
            sbSQL.AppendLine("  , h.CJobTypeRef AS [Job Type]")
            sbSQL.AppendLine("  , h.CJobInvoice AS [Invoice Number]")
            sbSQL.AppendLine("  , h.CJobInstructions AS [Job Instructions]")
            sbSQL.AppendLine("  , v.Total AS [Job Amount]")
            ' Tax is TaxableAmount multiplied directly by SalesTaxPercent; for example, 100
            ' taxable at 0.08 gives 8, and with a Total of 150 the Job Total is 158. When the LEFT
            ' JOIN finds no totals row, all of these columns are NULL.
            sbSQL.AppendLine("  , (v.TaxableAmount * v.SalesTaxPercent) AS [Job Tax]")
            sbSQL.AppendLine("  , (v.TaxableAmount * v.SalesTaxPercent)+ v.Total AS [Job Total]")
            sbSQL.AppendLine("  , v.TaxableAmount AS [Job Taxable Amount]")
            sbSQL.AppendLine("  , v.NonTaxableAmount AS [Job Non Taxable Amount]")
            sbSQL.AppendLine("  , dbo.fnFormatYesNo(h.CMktgAllow) AS [Allow Marketing]")
            sbSQL.AppendLine("  , h.CMktgCampaign AS [Marketing Campaign]")
            sbSQL.AppendLine("  , h.CompleteUser AS [Completed By]")
            sbSQL.AppendLine("  , h.CompleteDate AS [Completed Date]")
            ' datediff(day, 0, x) counts whole days from day zero, and dateadd moves CompleteDate
            ' back by that many days, keeping only its time of day. Adding the literal then puts
            ' that time on the literal's day; a completion at 14:30 on any day becomes 14:30 on
            ' that fixed day.
            sbSQL.AppendLine("  , '1899-12-30' + dateadd(day, -datediff(day, 0, h.CompleteDate), h.CompleteDate) [Completed Time]")
            sbSQL.AppendLine("  , h.CompleteStart AS [Job Start Time]")
            sbSQL.AppendLine("  , h.CompleteEnd AS [Job End Time]")
            ' Converting with style 120 (yyyy-mm-dd hh:mi:ss) and casting back drops fractional
            ' seconds, so 10:15:30.457 becomes 10:15:30.
            sbSQL.AppendLine("  , Cast(Convert(varchar(50), h.ScheduledStart, 120) AS datetime) [Scheduled Start]")
            sbSQL.AppendLine("  , Cast(Convert(varchar(50), h.ScheduledEnd, 120) AS datetime) [Scheduled End]")
            ' The minute count is cast to DECIMAL before dividing so that 90 minutes gives 1.5
            ' hours; without the cast, integer division would give 1.
            sbSQL.AppendLine("  , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 AS [Scheduled Hours]")
            ' The correlated subquery must return at most one vwTimestampTotal row per HistoryId
            ' and event id 4, or SQL Server raises an error at query time. With no row, Actual
            ' Hours is NULL.
            sbSQL.AppendLine("  , CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Actual Hours]")
            ' Scheduled minus actual hours; for example, 120 scheduled minutes and 90 logged
            ' minutes give 2 − 1.5 = 0.5. It is NULL whenever either side is NULL.
            sbSQL.AppendLine("  , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 - CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Scheduled vs Actual Hours]")
            sbSQL.AppendLine("  , dbo.fnRecurToString(h.CompleteRecur) AS Recurring")
            sbSQL.AppendLine("  , h.CompleteRecurDesc AS [Recurring Description]")
            sbSQL.AppendLine("  , h.CTargetPest AS [Target Pest]")
            sbSQL.AppendLine("  , h.JobException AS [Job Exception]")
            sbSQL.AppendLine("  , c1.CUDF1 AS [Customer User Definable Field 1]")
            sbSQL.AppendLine("  , c1.CUDF2 AS [Customer User Definable Field 2]")
            sbSQL.AppendLine("  , c1.CUDF3 AS [Customer User Definable Field 3]")
            sbSQL.AppendLine("  , c1.CUDF4 AS [Customer User Definable Field 4]")
            sbSQL.AppendLine("  , c1.CUDF5 AS [Customer User Definable Field 5]")
            sbSQL.AppendLine("  , c1.CUDF6 AS [Customer User Definable Field 6]")
            sbSQL.AppendLine("  , c1.CUDF7 AS [Customer User Definable Field 7]")
            sbSQL.AppendLine("  , c1.CUDF8 AS [Customer User Definable Field 8]")
            sbSQL.AppendLine("  , c1.CUDF9 AS [Customer User Definable Field 9]")
            sbSQL.AppendLine("  , c1.CUDF10 AS [Customer User Definable Field 10]")
            sbSQL.AppendLine("  , c1.CUDF11 AS [Customer User Definable Field 11]")
            sbSQL.AppendLine("  , c1.CUDF12 AS [Customer User Definable Field 12]")
            sbSQL.AppendLine("  , h.JUDF1 AS [Job User Definable Field 1]")
            sbSQL.AppendLine("  , h.JUDF2 AS [Job User Definable Field 2]")
            sbSQL.AppendLine("  , h.JUDF3 AS [Job User Definable Field 3]")
            sbSQL.AppendLine("  , h.JUDF4 AS [Job User Definable Field 4]")
            sbSQL.AppendLine("  , h.JUDF5 AS [Job User Definable Field 5]")
            sbSQL.AppendLine("  , h.JUDF6 AS [Job User Definable Field 6]")
            sbSQL.AppendLine("  , h.JUDF7 AS [Job User Definable Field 7]")
            sbSQL.AppendLine("  , h.JUDF8 AS [Job User Definable Field 8]")
            sbSQL.AppendLine("  , h.JUDF9 AS [Job User Definable Field 9]")
            sbSQL.AppendLine("  , h.JUDF10 AS [Job User Definable Field 10]")
            sbSQL.AppendLine("  , h.JUDF11 AS [Job User Definable Field 11]")
            sbSQL.AppendLine("  , h.JUDF12 AS [Job User Definable Field 12]")
            sbSQL.AppendLine("  , Cast(Convert(varchar(50), h.HistoryTimestamp, 120) AS datetime) AS [Create Date/Time]")
            sbSQL.AppendLine("  , h.PostedBy AS [Posted By]")
            ' Event ids 4, 5 and 6 select the three preformatted time strings; id 4 is the same
            ' event used for Actual Hours above.
            sbSQL.AppendLine("  , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 4) [Production Time]")
            sbSQL.AppendLine("  , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 5) [Travel Time]")
            sbSQL.AppendLine("  , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 6) [Other Time]")
            sbSQL.AppendLine("")
            ' The LEFT JOIN keeps history rows that have no totals row. The inner join to
            ' tblCustomer drops history rows whose ParentId matches no customer, and the WHERE
            ' clause excludes deleted customers.
            sbSQL.AppendLine("FROM tblHistory h LEFT JOIN vwGetHistoryItemTotals v ON h.HistoryId = v.HistoryId JOIN tblCustomer c1 ON h.ParentId = c1.CustomerId")
            sbSQL.AppendLine("WHERE c1.Deleted = 0")
            sbSQL.AppendLine("")
            ' UNION ALL keeps duplicates, so a history record with two assignments appears three
            ' times: once from the first branch and once per assignment from the second.
            sbSQL.AppendLine("UNION ALL")
            sbSQL.AppendLine("")
            sbSQL.AppendLine("SELECT")
            sbSQL.AppendLine("  c1.CName AS [Customer Name]")
            sbSQL.AppendLine("  , h.CName AS [Job Name]")
            sbSQL.AppendLine("  , h.CClass AS [Class]")
            sbSQL.AppendLine("  , h.CCompanyName AS [Company]")
            sbSQL.AppendLine("  , h.CSalutation AS [Salutation]")
            sbSQL.AppendLine("  , h.CFirstName AS [First Name]")
            sbSQL.AppendLine("  , h.CMiddleName AS [Middle Name]")
            sbSQL.AppendLine("  , h.CLastName AS [Last Name]")
            sbSQL.AppendLine("  , h.CBAddr1 AS [Bill Address 1]")
            sbSQL.AppendLine("  , h.CBAddr2 AS [Bill Address 2]")
            sbSQL.AppendLine("  , h.CBAddr3 AS [Bill Address 3]")
            sbSQL.AppendLine("  , h.CBAddr4 AS [Bill Address 4]")
            ' fnFormatCityStateZip is used here as in the first branch, so both branches
            ' format city, state and postal code the same way.
            sbSQL.AppendLine("  , dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) AS [Bill Address City State Zip]")
            sbSQL.AppendLine("  , h.CBCity AS [Bill City]")
            sbSQL.AppendLine("  , h.CBState AS [Bill State]")
            sbSQL.AppendLine("  , h.CBPostalCode AS [Bill Zip Code]")
            sbSQL.AppendLine("  , h.CBCountry AS [Bill Country]")
            sbSQL.AppendLine("  , h.CSAddr1 AS [Service Address 1]")
            sbSQL.AppendLine("  , h.CSAddr2 AS [Service Address 2]")
            sbSQL.AppendLine("  , h.CSAddr3 AS [Service Address 3]")
            sbSQL.AppendLine("  , h.CSAddr4 AS [Service Address 4]")
            sbSQL.AppendLine("  , dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) AS [Service Address City State Zip]")
            sbSQL.AppendLine("  , h.CSCity AS [Service City]")
            sbSQL.AppendLine("  , h.CSState AS [Service State]")
            sbSQL.AppendLine("  , h.CSPostalCode AS [Service Zip Code]")
            sbSQL.AppendLine("  , h.CSCountry AS [Service Country]")
            sbSQL.AppendLine("  , h.CPhone AS Phone")
            sbSQL.AppendLine("  , h.CAltPhone AS [Alternate Phone]")
            sbSQL.AppendLine("  , c1.SMSNumber AS [SMS Number]")
            sbSQL.AppendLine("  , dbo.fnFormatYesNo(c1.SMSOptedIn) AS [SMS Opted In]")
            sbSQL.AppendLine("  , h.CFax AS Fax")
            sbSQL.AppendLine("  , h.CEMail AS [Billing E-Mail]")
            sbSQL.AppendLine("  , h.CSEMail AS [Service E-Mail]")
            sbSQL.AppendLine("  , h.CContact AS Contact")
            sbSQL.AppendLine("  , h.CAltContact AS [Alternate Contact]")
            sbSQL.AppendLine("  , h.CTypeRef AS [Type]")
            sbSQL.AppendLine("  , h.CTermsRef AS Terms")
            sbSQL.AppendLine("  , h.CSalesRepRef AS [Sales Rep]")
            sbSQL.AppendLine("  , c1.COpenBalance AS [Balance]")
            sbSQL.AppendLine("  , h.CSalesTaxCodeRef AS [Sales Tax Code]")
            sbSQL.AppendLine("  , h.CItemSalesTaxRef AS [Item Sales Tax Code]")
            sbSQL.AppendLine("  , v.SalesTaxPercent AS [Sales Tax Percent]")
            sbSQL.AppendLine("  , h.CLocation AS Location")
            sbSQL.AppendLine("  , h.CMapCode AS [Map Code]")
            sbSQL.AppendLine("  , h.CResaleNumber AS [Resale Number]")
            sbSQL.AppendLine("  , h.CAccountNumber AS [Account Number]")
            sbSQL.AppendLine("  , h.CCreditLimit AS [Credit Limit]")
            sbSQL.AppendLine("  , h.CNote AS [Customer Notes]")
            sbSQL.AppendLine("  , dbo.fnJobStatusToString(h.CJobStatus) AS [Job Status]")
            sbSQL.AppendLine("  , h.CJobStartDate AS [Job Start Date]")
            sbSQL.AppendLine("  , h.CJobProjEndDate AS [Job Projected End Date]")
            sbSQL.AppendLine("  , h.CJobEndDate AS [Job End Date]")
            sbSQL.AppendLine("  , h.CJobPO AS [Internal PO]")
            sbSQL.AppendLine("  , h.CJobCustPO AS [Customer PO]")
            sbSQL.AppendLine("  , h.CJobDesc AS [Job Description]")
            sbSQL.AppendLine("  , h.CJobTypeRef AS [Job Type]")
            sbSQL.AppendLine("  , h.CJobInvoice AS [Invoice Number]")
            sbSQL.AppendLine("  , h.CJobInstructions AS [Job Instructions]")
            sbSQL.AppendLine("  , v.Total AS [Job Amount]")
            sbSQL.AppendLine("  , (v.TaxableAmount * v.SalesTaxPercent) AS [Job Tax]")
            sbSQL.AppendLine("  , (v.TaxableAmount * v.SalesTaxPercent)+ v.Total AS [Job Total]")
            sbSQL.AppendLine("  , v.TaxableAmount AS [Job Taxable Amount]")
            sbSQL.AppendLine("  , v.NonTaxableAmount AS [Job Non Taxable Amount]")
            sbSQL.AppendLine("  , dbo.fnFormatYesNo(h.CMktgAllow) AS [Allow Marketing]")
            sbSQL.AppendLine("  , h.CMktgCampaign AS [Marketing Campaign]")
            ' In this branch Completed By is the assigned user from tblHistoryAssigns, not the
            ' history's CompleteUser; this is the only column that differs from the first branch.
            sbSQL.AppendLine("  , tblHistoryAssigns.SchedUser AS [Completed By]")
            sbSQL.AppendLine("  , h.CompleteDate AS [Completed Date]")
            sbSQL.AppendLine("  , '1899-12-30' + dateadd(day, -datediff(day, 0, h.CompleteDate), h.CompleteDate) [Completed Time]")
            sbSQL.AppendLine("  , h.CompleteStart AS [Job Start Time]")
            sbSQL.AppendLine("  , h.CompleteEnd AS [Job End Time]")
            sbSQL.AppendLine("  , Cast(Convert(varchar(50), h.ScheduledStart, 120) AS datetime) [Scheduled Start]")
            sbSQL.AppendLine("  , Cast(Convert(varchar(50), h.ScheduledEnd, 120) AS datetime) [Scheduled End]")
            sbSQL.AppendLine("  , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 AS [Scheduled Hours]")
            sbSQL.AppendLine("  , CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Actual Hours]")
            sbSQL.AppendLine("  , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 - CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Scheduled vs Actual Hours]")
            sbSQL.AppendLine("  , dbo.fnRecurToString(h.CompleteRecur) AS Recurring")
            sbSQL.AppendLine("  , h.CompleteRecurDesc AS [Recurring Description]")
            sbSQL.AppendLine("  , h.CTargetPest AS [Target Pest]")
            sbSQL.AppendLine("  , h.JobException AS [Job Exception]")
            sbSQL.AppendLine("  , c1.CUDF1 AS [Customer User Definable Field 1]")
            sbSQL.AppendLine("  , c1.CUDF2 AS [Customer User Definable Field 2]")
            sbSQL.AppendLine("  , c1.CUDF3 AS [Customer User Definable Field 3]")
            sbSQL.AppendLine("  , c1.CUDF4 AS [Customer User Definable Field 4]")
            sbSQL.AppendLine("  , c1.CUDF5 AS [Customer User Definable Field 5]")
            sbSQL.AppendLine("  , c1.CUDF6 AS [Customer User Definable Field 6]")
            sbSQL.AppendLine("  , c1.CUDF7 AS [Customer User Definable Field 7]")
            sbSQL.AppendLine("  , c1.CUDF8 AS [Customer User Definable Field 8]")
            sbSQL.AppendLine("  , c1.CUDF9 AS [Customer User Definable Field 9]")
            sbSQL.AppendLine("  , c1.CUDF10 AS [Customer User Definable Field 10]")
            sbSQL.AppendLine("  , c1.CUDF11 AS [Customer User Definable Field 11]")
            sbSQL.AppendLine("  , c1.CUDF12 AS [Customer User Definable Field 12]")
            sbSQL.AppendLine("  , h.JUDF1 AS [Job User Definable Field 1]")
            sbSQL.AppendLine("  , h.JUDF2 AS [Job User Definable Field 2]")
            sbSQL.AppendLine("  , h.JUDF3 AS [Job User Definable Field 3]")
            sbSQL.AppendLine("  , h.JUDF4 AS [Job User Definable Field 4]")
            sbSQL.AppendLine("  , h.JUDF5 AS [Job User Definable Field 5]")
            sbSQL.AppendLine("  , h.JUDF6 AS [Job User Definable Field 6]")
            sbSQL.AppendLine("  , h.JUDF7 AS [Job User Definable Field 7]")
            sbSQL.AppendLine("  , h.JUDF8 AS [Job User Definable Field 8]")
            sbSQL.AppendLine("  , h.JUDF9 AS [Job User Definable Field 9]")
            sbSQL.AppendLine("  , h.JUDF10 AS [Job User Definable Field 10]")
            sbSQL.AppendLine("  , h.JUDF11 AS [Job User Definable Field 11]")
            sbSQL.AppendLine("  , h.JUDF12 AS [Job User Definable Field 12]")
            sbSQL.AppendLine("  , Cast(Convert(varchar(50), h.HistoryTimestamp, 120) AS datetime) AS [Create Date/Time]")
            sbSQL.AppendLine("  , h.PostedBy AS [Posted By]")
            sbSQL.AppendLine("  , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 4) [Production Time]")
            sbSQL.AppendLine("  , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 5) [Travel Time]")
            sbSQL.AppendLine("  , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 6) [Other Time]")
            sbSQL.AppendLine("")
            ' The inner join to tblHistoryAssigns yields one row per assignment; history records
            ' with no assignment add no rows here.
            sbSQL.AppendLine("FROM tblHistory h LEFT JOIN vwGetHistoryItemTotals v ON h.HistoryId = v.HistoryId JOIN tblCustomer c1 ON h.ParentId = c1.CustomerId JOIN tblHistoryAssigns ON h.HistoryId = tblHistoryAssigns.HistoryId")
            sbSQL.AppendLine("WHERE c1.Deleted = 0;")
        End If


        ' Empty when the version check fails, so the caller receives no statement for this object.
        Return sbSQL.ToString
    End Function

End Class

''' <summary>
''' Installs an update trigger on tblSetupScheduler that regenerates the schedule text views from
''' the configured field names.
''' </summary>
Public Class trgtblSetupScheduler
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' The name passed to the base is trgtblSetupSchedule, without the final r of the class
        ' name; it matches the trigger name in the CREATE TRIGGER text below, so keep the two in
        ' step.
        MyBase.New("trgtblSetupSchedule", pSource, pTarget)

        IsTrigger = True

    End Sub

    ''' <summary>
    ''' Returns a script that creates a default vwSchedBody if none exists, creates the trigger, and
    ''' then fires it once. Below the threshold it returns an empty string.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sbSQL As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.162") Then
            Drop_Object()
            ' CREATE VIEW and CREATE TRIGGER must each be the first statement of their batch in
            ' SQL Server, so both are passed as strings to sp_executesql. This lets them sit
            ' behind an IF in one script.
            sbSQL.AppendLine("IF NOT EXISTS (SELECT * FROM sys.views WHERE object_id = OBJECT_ID(N'[dbo].[vwSchedBody]'))")
            sbSQL.AppendLine("EXEC dbo.sp_executesql @statement = N'Create View [dbo].[vwSchedBody] ")
            sbSQL.AppendLine("as ")
            ' Inside the N'...' statement every quote is doubled, so '''' here becomes '' in the
            ' view, an empty string for NULL columns. This default view uses fixed customer
            ' columns: Subject is name and company, Location is the service postal code, and Body
            ' is six contact and job fields, each followed by char(10) + char(13).
            sbSQL.AppendLine("Select case when [CName] is null then '''' else Convert(nvarchar(max),")
            sbSQL.AppendLine("				[CName]) + ''-'' end  + case when [CCompanyName] is null then '''' else Convert(nvarchar(max),[CCompanyName]) + char(10) + char(13) end  as Subject, case when [CSPostalCode] is null then '''' else Convert(nvarchar(max),[CSPostalCode]) + char(10) + char(13) end  as Location , case when [CTargetPest] is null then '''' else Convert(nvarchar(max),[CTargetPest]) + char(10) + char(13) end  + case when [CPhone] is null then '''' else Convert(nvarchar(max),[CPhone]) + char(10) + char(13) end  + case when [JUDF1] is null then '''' else Convert(nvarchar(max),[JUDF1]) + char(10) + char(13) end  + case when [CContact] is null then '''' else Convert(nvarchar(max),[CContact]) + char(10) + char(13) end  + case when [CAltContact] is null then '''' else Convert(nvarchar(max),[CAltContact]) + char(10) + char(13) end  + case when [CAltPhone] is null then '''' else Convert(nvarchar(max),[CAltPhone]) + char(10) + char(13) end   as Body, ")
            sbSQL.AppendLine("				CustomerID from tblCustomer';")
            ' Quotes inside this literal are doubled once for the outer N'...' and again for the
            ' dynamic SQL the trigger builds, giving three levels of quoting.
            sbSQL.AppendLine("EXEC dbo.sp_executesql @statement = N'Create TRIGGER [dbo].[trgtblSetupSchedule]")
            sbSQL.AppendLine("    ON  [dbo].[tblSetupScheduler]")
            sbSQL.AppendLine("    For UPDATE")
            sbSQL.AppendLine("AS ")
            sbSQL.AppendLine("BEGIN")
            sbSQL.AppendLine("	")
            sbSQL.AppendLine("	SET NOCOUNT ON")
            sbSQL.AppendLine("	declare @sSql nvarchar(max)")
            sbSQL.AppendLine("")
            ' Each firing drops the view first, because a CREATE VIEW for an existing name fails.
            sbSQL.AppendLine("	if exists(Select * from sysobjects where name = ''vwSchedBody'')")
            sbSQL.AppendLine("		Drop view vwSchedBody")
            sbSQL.AppendLine("		")
            ' The view text is assembled from the column names stored in SchedField1 to
            ' SchedField9 of one row of inserted, so the scheduler settings decide which columns
            ' appear. Field 1 and field 2 form Subject, field 3 forms Location, and fields 4 to 9
            ' form Body.
            sbSQL.AppendLine("	select top 1 @sSql = ''Create View vwSchedBody as Select '' + ")
            ' Quote trace: eight quotes here become four in the trigger source and then two in the
            ' generated view. For a stored column name CName, the generated view contains: case
            ' when CName is null then '' else Convert(nvarchar(255),CName) + '-' end.
            sbSQL.AppendLine("					''case when '' + SchedField1 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField1 +'') + ''''-'''' end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField2 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField2 +'') + char(10) + char(13) end  as Subject, '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField3 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField3 +'') + char(10) + char(13) end  as Location , '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField4 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField4 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField5 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField5 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField6 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField6 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField7 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField7 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField8 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField8 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField9 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField9 +'') + char(10) + char(13) end  '' + ")
            ' The customer view reads tblCustomer with a left join to tblSetupJobException aliased
            ' e, so stored field names may refer to columns of either table. Every value is
            ' converted to nvarchar(255), so longer text is cut to 255 characters.
            sbSQL.AppendLine("							'' as Body, CustomerID from tblCustomer c left join tblSetupJobException e on c.JobExceptionId = e.Id'' from inserted ")
            sbSQL.AppendLine("	 exec sp_executesql @sSql")
            sbSQL.AppendLine("")
            sbSQL.AppendLine("	if exists(Select * from sysobjects where name = ''vwSchedBodyHistory'')")
            sbSQL.AppendLine("		Drop view vwSchedBodyHistory")
            sbSQL.AppendLine("		")
            ' The same nine fields build vwSchedBodyHistory over tblHistory, keyed by HistoryId
            ' instead of CustomerID.
            sbSQL.AppendLine("	select top 1 @sSql = ''Create View vwSchedBodyHistory as Select '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField1 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField1 +'') + ''''-'''' end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField2 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField2 +'') + char(10) + char(13) end  as Subject, '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField3 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField3 +'') + char(10) + char(13) end  as Location , '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField4 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField4 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField5 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField5 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField6 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField6 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField7 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField7 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField8 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField8 +'') + char(10) + char(13) end  + '' + ")
            sbSQL.AppendLine("					''case when '' + SchedField9 +'' is null then '''''''' else Convert(nvarchar(255),'' + SchedField9 +'') + char(10) + char(13) end  '' + ")
            sbSQL.AppendLine("							'' as Body, HistoryId from tblHistory'' from inserted ")
            sbSQL.AppendLine("	 ")
            ' Any SchedRecurDesc in the generated text becomes CompleteRecurDesc before execution,
            ' so the history view reads CompleteRecurDesc where the customer view reads
            ' SchedRecurDesc.
            sbSQL.AppendLine("	 set @sSql = replace(@sSql, N''SchedRecurDesc'', N''CompleteRecurDesc'')")
            sbSQL.AppendLine("	 exec sp_executesql @sSql")
            sbSQL.AppendLine("END")
            sbSQL.AppendLine("';")
            ' This update leaves every value unchanged but fires the new trigger, so both views
            ' are rebuilt from the current settings as part of the upgrade rather than at the next
            ' settings change.
            sbSQL.AppendLine("Update tblSetupScheduler set SchedField1=SchedField1;")
        End If

        ' Empty when the version check fails, in which case Drop_Object was not called.
        Return sbSQL.ToString
    End Function

End Class

''' <summary>
''' Stored procedure that returns waiting-list customers, with extra columns named by the job UDF
''' labels in tblSetupUDF.
''' </summary>
Public Class uspGetWaitinglist
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetWaitinglist", pSource, pTarget)

        ' IsProc marks the object as a stored procedure for TableBase.
        IsProc = True

    End Sub

    ''' <summary>
    ''' pCheckVerision is not read here. Drop_Object and the CREATE script happen on every call,
    ''' whatever the version.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sbSQL As New StringBuilder
        Drop_Object()

        sbSQL.AppendLine("Create procedure uspGetWaitinglist(@Customerid uniqueidentifier = null)")
        sbSQL.AppendLine("as")
        sbSQL.AppendLine("declare @sql varchar(max)")
        sbSQL.AppendLine("declare @udfs varchar(max)")
        ' Fixed column list of the dynamic query; the UDF columns and the FROM and WHERE clauses
        ' are appended after it.
        sbSQL.AppendLine("set @sql = 'SELECT CustomerId, CListID, SchedColor, CName as [Name], CSAddr1 as [Address 1], CSAddr2 as [Address 2], CSAddr3 as [Address 3], CSCity as [City], CSState as [State], CSPostalCode as [Postal Code], CLocation as [Location], CMapCode as [Map Code], SchedWaitingListInst as [Instructions] '")
        ' For each non-NULL label JudfN in the first tblSetupUDF row, the customer's JudfN column
        ' is added under that label. For example, if only Judf1 holds the label Gate, @udfs is ",
        ' Judf1 as [Gate]".
        sbSQL.AppendLine("Select top 1  @udfs = case when Judf1 is null then '' else  ', Judf1 as [' + judf1 + ']' end + ")
        sbSQL.AppendLine("					  case when Judf2 is null then '' else  ', Judf2 as [' + judf2 + ']' end + ")
        sbSQL.AppendLine("					  case when Judf3 is null then '' else  ', Judf3 as [' + judf3 + ']' end + ")
        sbSQL.AppendLine("					  case when Judf4 is null then '' else  ', Judf4 as [' + judf4 + ']' end + ")
        sbSQL.AppendLine("					  case when Judf5 is null then '' else  ', Judf5 as [' + judf5 + ']' end + ")
        sbSQL.AppendLine("					  case when Judf6 is null then '' else  ', Judf6 as [' + judf6 + ']' end + ")
        sbSQL.AppendLine("					  case when Judf7 is null then '' else  ', Judf7 as [' + judf7 + ']' end + ")
        sbSQL.AppendLine("					  case when Judf8 is null then '' else  ', Judf8 as [' + judf8 + ']' end + ")
        sbSQL.AppendLine("					  case when Judf9 is null then '' else  ', Judf9 as [' + judf9+ ']' end + ")
        sbSQL.AppendLine("					  case when Judf10 is null then '' else  ', Judf10 as [' + judf10+ ']' end + ")
        sbSQL.AppendLine("					  case when Judf11 is null then '' else  ', Judf11 as [' + judf11 + ']' end +")
        sbSQL.AppendLine("					  case when Judf12 is null then '' else  ', Judf12 as [' + judf12 + ']' end")
        sbSQL.AppendLine("					  from dbo.tblSetupUDF")
        ' With no customer id, the list holds active customers that are not deleted and are on the
        ' waiting list, sorted by name.
        sbSQL.AppendLine("if @Customerid is null ")
        sbSQL.AppendLine("	set @sql = @sql + @udfs + ' FROM tblCustomer WHERE SchedWaitingList <> 0 AND Deleted = 0 AND CIsActive <> 0 ORDER BY CName'")
        sbSQL.AppendLine("else")
        ' With a customer id, only the waiting-list flag is checked, not Deleted or CIsActive. The
        ' three and four quotes put the converted GUID inside single quotes, giving CustomerID =
        ' '<36-character GUID>'.
        sbSQL.AppendLine("	set @sql = @sql + @udfs + ' FROM tblCustomer WHERE SchedWaitingList <> 0 AND CustomerID = ''' + CONVERT(varchar(50),@Customerid) + ''''")
        ' execute runs the assembled string as its own batch, so the column labels from
        ' tblSetupUDF become the result column names.
        sbSQL.AppendLine("execute (@sql)")


        Return sbSQL.ToString
    End Function

End Class
