' Builds the script that recreates a reporting view listing each additional-time entry recorded
' against a job, alongside that job's history details and its customer. TableBase receives the
' view name and the two databases. Create_Table_Sql compares the given version with 1.0.198 and,
' only at or above it, drops the existing object and returns the CREATE VIEW text; otherwise it
' returns an empty string. The join chain starts from history and adds the optional sales tax
' lookup, then requires both a customer and at least one additional-time row.
Imports MiroRia.Database

Public Class vwReportHistoryAdditionalTime
    Inherits TableBase

#Region "Constructors"
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportHistoryAdditionalTime", pSource, pTarget)
        ' Set after the base constructor, so the flag is not yet true while MyBase.New runs.
        IsView = True
    End Sub
#End Region

#Region "Override"
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSQL As New System.Text.StringBuilder

        'get correct version structure
        If New System.Version(pCheckVerision) >= New System.Version("1.0.198") Then

            ' Dropping first is required because CREATE VIEW fails if the name is already taken;
            ' it sits inside the branch so a lower version leaves the existing view in place.
            Drop_Object()
            vSQL.AppendLine("CREATE VIEW [dbo].[vwReportHistoryAdditionalTime] AS")
            ' Job contact and address columns are taken from tblHistory, so they show the values
            ' saved with the job, not the customer's current record.
            vSQL.AppendLine("SELECT     tblCustomer.CName AS [Customer Name], tblHistory.CName AS [Job Name], tblHistory.CClass AS Class, tblHistory.CCompanyName AS Company, ")
            vSQL.AppendLine("                      tblHistory.CSalutation AS Salutation, tblHistory.CFirstName AS [First Name], tblHistory.CMiddleName AS [Middle Name], tblHistory.CLastName AS [Last Name], ")
            vSQL.AppendLine("                      tblHistory.CBAddr1 AS [Bill Address 1], tblHistory.CBAddr2 AS [Bill Address 2], tblHistory.CBAddr3 AS [Bill Address 3], tblHistory.CBAddr4 AS [Bill Address 4], ")
            vSQL.AppendLine("                      dbo.fnFormatCityStateZip(tblHistory.CBCity, tblHistory.CBState, tblHistory.CBPostalCode) AS [Bill Address City State Zip], tblHistory.CBCity AS [Bill City], ")
            vSQL.AppendLine("                      tblHistory.CBState AS [Bill State], tblHistory.CBPostalCode AS [Bill Zip Code], tblHistory.CBCountry AS [Bill Country], tblHistory.CSAddr1 AS [Service Address 1], ")
            vSQL.AppendLine("                      tblHistory.CSAddr2 AS [Service Address 2], tblHistory.CSAddr3 AS [Service Address 3], tblHistory.CSAddr4 AS [Service Address 4], ")
            vSQL.AppendLine("                      dbo.fnFormatCityStateZip(tblHistory.CSCity, tblHistory.CSState, tblHistory.CSPostalCode) AS [Service Address City State Zip], tblHistory.CSCity AS [Service City], ")
            vSQL.AppendLine("                      tblHistory.CSState AS [Service State], tblHistory.CSPostalCode AS [Service Zip Code], tblHistory.CSCountry AS [Service Country], tblHistory.CPhone AS Phone, ")
            ' SMS details, balance and customer user fields come from tblCustomer instead, so
            ' those columns reflect the customer as it is now.
            vSQL.AppendLine("                      tblHistory.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            vSQL.AppendLine("                      tblHistory.CFax AS Fax, tblHistory.CEMail AS [Billing E-Mail], tblHistory.CSEMail AS [Service E-Mail], tblHistory.CContact AS Contact, ")
            vSQL.AppendLine("                      tblHistory.CAltContact AS [Alternate Contact], tblHistory.CTypeRef AS Type, tblHistory.CTermsRef AS Terms, tblHistory.CSalesRepRef AS [Sales Rep], ")
            vSQL.AppendLine("                      tblCustomer.COpenBalance AS Balance, tblHistory.CSalesTaxCodeRef AS [Sales Tax Code], tblHistory.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            ' Sales Tax Percent comes from the outer-joined tblSalesTax, matched on the job's own
            ' tax reference, and is NULL when that reference has no match.
            vSQL.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblHistory.CPriceLevel AS [Price Level], tblHistory.CLocation AS Location, ")
            vSQL.AppendLine("                      tblHistory.CMapCode AS [Map Code], tblHistory.CResaleNumber AS [Resale Number], tblHistory.CAccountNumber AS [Account Number], ")
            vSQL.AppendLine("                      tblHistory.CCreditLimit AS [Credit Limit], tblHistory.CNote AS [Customer Notes], dbo.fnJobStatusToString(tblHistory.CJobStatus) AS [Job Status], ")
            vSQL.AppendLine("                      tblHistory.CJobStartDate AS [Job Start Date], tblHistory.CJobProjEndDate AS [Job Projected End Date], tblHistory.CJobEndDate AS [Job End Date], ")
            vSQL.AppendLine("                      tblHistory.CJobPO AS [Internal PO], tblHistory.CJobCustPO AS [Customer PO], tblHistory.CJobDesc AS [Job Description], tblHistory.CJobTypeRef AS [Job Type], tblHistory.CJobInvoice AS [Invoice Number], ")
            vSQL.AppendLine("                      tblHistory.CJobInstructions AS [Job Instructions], dbo.fnFormatYesNo(tblHistory.CMktgAllow) AS [Allow Marketing], tblHistory.CMktgCampaign AS [Marketing Campaign], ")
            ' CompleteDate is exposed here as Job Date, whereas the history view labels the same
            ' column Completed Date.
            vSQL.AppendLine("                      tblHistory.CompleteUser AS [Completed By], tblHistory.CompleteDate AS [Job Date], tblHistory.CompleteStart AS [Job Start Time], ")
            vSQL.AppendLine("                      tblHistory.CompleteEnd AS [Job End Time], ")
            ' Converting with style 120 and casting back to datetime drops fractional seconds from
            ' the scheduled times.
            vSQL.AppendLine("                      Cast(Convert(varchar(50), tblHistory.ScheduledStart, 120) AS datetime) AS [Scheduled Start], Cast(Convert(varchar(50), tblHistory.ScheduledEnd, 120) AS datetime) AS [Scheduled End], ")
            vSQL.AppendLine("                      dbo.fnRecurToString(tblHistory.CompleteRecur) AS Recurring, tblHistory.CompleteRecurDesc AS [Recurring Description], ")
            ' From here each row carries one additional-time entry, so job and customer columns
            ' repeat once per entry.
            vSQL.AppendLine("                      tblHistory.CTargetPest AS [Target Pest], tblHistory.JobException AS [Job Exception], tblHistoryAdditionalTime.AddTmDate AS [Additional Time Date], tblHistoryAdditionalTime.AddTmStart AS [Additional Time Start], ")
            vSQL.AppendLine("                      tblHistoryAdditionalTime.AddTmEnd AS [Additional Time End], tblHistoryAdditionalTime.CustomUInitial AS [Additional Time Employee], ")
            vSQL.AppendLine("                      tblHistoryAdditionalTime.AddTmType AS [Additional Time Type], tblHistoryAdditionalTime.AddTmDesc AS [Additional Time Desc], ")
            vSQL.AppendLine("                      tblCustomer.CUDF1 AS [Customer User Definable Field 1], tblCustomer.CUDF2 AS [Customer User Definable Field 2], ")
            vSQL.AppendLine("                      tblCustomer.CUDF3 AS [Customer User Definable Field 3], tblCustomer.CUDF4 AS [Customer User Definable Field 4], ")
            vSQL.AppendLine("                      tblCustomer.CUDF5 AS [Customer User Definable Field 5], tblCustomer.CUDF6 AS [Customer User Definable Field 6], ")
            vSQL.AppendLine("                      tblCustomer.CUDF7 AS [Customer User Definable Field 7], tblCustomer.CUDF8 AS [Customer User Definable Field 8], ")
            vSQL.AppendLine("                      tblCustomer.CUDF9 AS [Customer User Definable Field 9], tblCustomer.CUDF10 AS [Customer User Definable Field 10], ")
            vSQL.AppendLine("                      tblCustomer.CUDF11 AS [Customer User Definable Field 11], tblCustomer.CUDF12 AS [Customer User Definable Field 12], ")
            vSQL.AppendLine("                      tblHistory.JUDF1 AS [Job User Definable Field 1], tblHistory.JUDF2 AS [Job User Definable Field 2], tblHistory.JUDF3 AS [Job User Definable Field 3], ")
            vSQL.AppendLine("                      tblHistory.JUDF4 AS [Job User Definable Field 4], tblHistory.JUDF5 AS [Job User Definable Field 5], tblHistory.JUDF6 AS [Job User Definable Field 6], ")
            vSQL.AppendLine("                      tblHistory.JUDF7 AS [Job User Definable Field 7], tblHistory.JUDF8 AS [Job User Definable Field 8], tblHistory.JUDF9 AS [Job User Definable Field 9], ")
            vSQL.AppendLine("                      tblHistory.JUDF10 AS [Job User Definable Field 10], tblHistory.JUDF11 AS [Job User Definable Field 11], tblHistory.JUDF12 AS [Job User Definable Field 12], ")
            ' Create Date/Time is the history timestamp, truncated to whole seconds by the same
            ' style 120 round trip.
            vSQL.AppendLine("                      Cast(Convert(varchar(50), tblHistory.HistoryTimestamp, 120) AS datetime) AS [Create Date/Time], tblHistory.PostedBy AS [Posted By]")
            vSQL.AppendLine("FROM         tblHistory LEFT OUTER JOIN")
            ' The outer join keeps jobs whose tax reference is missing or unmatched.
            vSQL.AppendLine("                      tblSalesTax ON tblHistory.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
            ' The inner join drops history whose ParentId has no customer row, which also lets the
            ' WHERE clause below filter on customer columns.
            vSQL.AppendLine("                      tblCustomer ON tblHistory.ParentId = tblCustomer.CustomerId INNER JOIN")
            ' Because this join is inner, a job with no additional-time entries does not appear at
            ' all, and a job with two entries appears twice.
            vSQL.AppendLine("                      tblHistoryAdditionalTime ON tblHistory.HistoryId = tblHistoryAdditionalTime.HistoryId")
            ' Excludes every job belonging to a customer whose Deleted flag is not 0; there is no
            ' filter on the history or additional-time rows themselves.
            vSQL.AppendLine("WHERE     (tblCustomer.Deleted = 0)")
        End If

        ' Returns an empty string when the version is below the threshold.
        Return vSQL.ToString
    End Function

#End Region
End Class
