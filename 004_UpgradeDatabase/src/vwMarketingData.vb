' Defines the SQL Server view vwMarketingData, a flat export of customer, job and prospect rows
' with readable column headings. The constructor passes the view name to TableBase and sets
' IsView. Create_Table_Sql then calls Drop_Object and builds one CREATE VIEW statement as text,
' which it returns without executing. The view joins tblCustomer to tblUser, tblMarketing and the
' vwLastServiceDate view. It also calls fnFormatYesNo, fnJobStatusToString, fnFormatTime12Hour and
' fnRecurToString, so those objects must exist when the returned text is run.
Imports System.Text
Imports BriveNia.Utils
Imports BriveNia.MiroRia

Public Class vwMarketingData
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwMarketingData", pSource, pTarget)
        IsView = True
    End Sub
    ''' <summary>
    ''' The view script is returned only when pCheckVerision is at least 1.0.200; otherwise the
    ''' result is an empty string and Drop_Object is not called. System.Version compares each part
    ''' as a number, so "1.0.1000" passes and "1.0.199" does not, unlike a plain string comparison.
    ''' A string that is not a valid version makes the Version constructor throw.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lSql As New StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.200") Then
            Drop_Object()

            lSql.AppendLine("CREATE VIEW [dbo].[vwMarketingData]")
            lSql.AppendLine("AS")
            lSql.AppendLine("SELECT c.CListID AS [QuickBooks Customer ID], c.CustomerId AS [Smart Service Customer ID], c.CName AS [Customer Name],")
            ' RecordType 2 maps to Job, 10 and 11 map to Prospect, and 12 maps to Prospect Job.
            ' Every other value, including 1 and NULL, falls to Customer.
            lSql.AppendLine("    (CASE c.RecordType WHEN 2 THEN 'Job' WHEN 10 THEN 'Prospect' WHEN 11 THEN 'Prospect' WHEN 12 THEN 'Prospect Job' ELSE 'Customer' END) AS [Customer or Job],")
            lSql.AppendLine("    dbo.fnFormatYesNo(c.CIsActive) AS Active,")
            lSql.AppendLine("    c.CClass AS Class, c.CCompanyName AS Company, c.CSalutation AS Salutation,")
            lSql.AppendLine("    c.CFirstName AS [First Name], c.CMiddleName AS [Middle Name], c.CLastName AS [Last Name],")
            lSql.AppendLine("    c.CBAddr1 AS [Bill Address 1], c.CBAddr2 AS [Bill Address 2], c.CBAddr3 AS [Bill Address 3],")
            ' Under SQL Server's default CONCAT_NULL_YIELDS_NULL setting, one NULL part nulls the
            ' whole combined column. For example, city 'Austin' with a NULL state gives NULL, not
            ' 'Austin '.
            lSql.AppendLine("    c.CBCity + ' ' + c.CBState + ' ' + c.CBPostalCode AS [Bill Address City State Zip], c.CBCity AS [Bill City],")
            lSql.AppendLine("    c.CBState AS [Bill State], c.CBPostalCode AS [Bill Zip/Postal Code], c.CBCountry AS [Bill Country],")
            lSql.AppendLine("    c.CSAddr1 AS [Service Address 1], c.CSAddr2 AS [Service Address 2], c.CSAddr3 AS [Service Address 3],")
            lSql.AppendLine("    c.CSCity + ' ' + c.CSState + ' ' + c.CSPostalCode AS [Service Address City State Zip],")
            lSql.AppendLine("    c.CSCity AS [Service City], c.CSState AS [Service State], c.CSPostalCode AS [Service Zip/Postal Code],")
            lSql.AppendLine("    c.CSCountry AS [Service Country], c.CPhone AS Phone, c.CAltPhone AS [Alternate Phone], c.CFax AS Fax,")
            lSql.AppendLine("    c.CEMail AS [E-Mail], c.CSEMail AS [Service E-Mail], c.CContact AS Contact, c.CAltContact AS [Alternate Contact], c.CTypeRef AS Type,")
            lSql.AppendLine("    c.CTermsRef AS Terms, c.CSalesRepRef AS [Sales Rep], c.COpenBalance AS Balance,")
            lSql.AppendLine("    c.CSalesTaxCodeRef AS [Sales Tax Code], c.CItemSalesTaxRef AS [Item Sales Tax Code],")
            lSql.AppendLine("    c.CResaleNumber AS [Resale Number], c.CCreditLimit AS [Credit Limit], c.CNote AS [Customer Notes],")
            lSql.AppendLine("    dbo.fnJobStatusToString(c.CJobStatus) AS [Job Status], c.CJobStartDate AS [Job Start Date],")
            lSql.AppendLine("    c.CJobProjEndDate AS [Job Projected End Date], c.CJobEndDate AS [Job End Date], c.CJobDesc AS [Job Description],")
            lSql.AppendLine("    c.CJobTypeRef AS [Job Type], c.CJobInstructions AS [Job Instructions], dbo.fnFormatYesNo(c.CMktgAllow) AS [Allow Marketing],")
            ' u1.UInitial and m.MCampaign come from outer joins, so they are NULL when the
            ' customer has no matching scheduled user or campaign.
            lSql.AppendLine("    m.MCampaign AS [Marketing Campaign], u1.UInitial AS [Scheduled Employee],")
            lSql.AppendLine("    c.SchedDate AS [Scheduled Date], dbo.fnFormatTime12Hour(c.SchedStart) AS [Scheduled Start Time],")
            lSql.AppendLine("    dbo.fnFormatTime12Hour(c.SchedEnd) AS [Scheduled End Time], dbo.fnRecurToString(c.SchedRecur) AS Recurring,")
            lSql.AppendLine("    c.SchedRecurDesc AS [Recurring Description], c.CTargetPest AS [Target Pest],")
            lSql.AppendLine("    c.CUDF1 AS [Customer User Definable Field 1], c.CUDF2 AS [Customer User Definable Field 2],")
            lSql.AppendLine("    c.CUDF3 AS [Customer User Definable Field 3], c.CUDF4 AS [Customer User Definable Field 4],")
            lSql.AppendLine("    c.CUDF5 AS [Customer User Definable Field 5], c.CUDF6 AS [Customer User Definable Field 6],")
            lSql.AppendLine("    c.CUDF7 AS [Customer User Definable Field 7], c.CUDF8 AS [Customer User Definable Field 8],")
            lSql.AppendLine("    c.CUDF9 AS [Customer User Definable Field 9], c.CUDF10 AS [Customer User Definable Field 10],")
            lSql.AppendLine("    c.CUDF11 AS [Customer User Definable Field 11], c.CUDF12 AS [Customer User Definable Field 12],")
            lSql.AppendLine("    c.JUDF1 AS [Job User Definable Field 1], c.JUDF2 AS [Job User Definable Field 2],")
            lSql.AppendLine("    c.JUDF3 AS [Job User Definable Field 3], c.JUDF4 AS [Job User Definable Field 4],")
            lSql.AppendLine("    c.JUDF5 AS [Job User Definable Field 5], c.JUDF6 AS [Job User Definable Field 6],")
            lSql.AppendLine("    c.JUDF7 AS [Job User Definable Field 7], c.JUDF8 AS [Job User Definable Field 8],")
            lSql.AppendLine("    c.JUDF9 AS [Job User Definable Field 9], c.JUDF10 AS [Job User Definable Field 10],")
            lSql.AppendLine("    c.JUDF11 AS [Job User Definable Field 11], c.JUDF12 AS [Job User Definable Field 12],")
            lSql.AppendLine("    c.CCreateDateTime AS [Create Date/Time], c.CCreateUser AS [Create Logon],")
            ' The last service date is looked up by the customer's ParentId rather than
            ' CustomerId, and it is NULL when vwLastServiceDate has no matching row.
            lSql.AppendLine("    sd.MaxOfCompleteDate AS [Last Service Date]")
            ' LEFT OUTER joins keep every customer row even when the user, campaign or
            ' service-date lookup finds nothing.
            lSql.AppendLine("FROM dbo.tblCustomer as c LEFT OUTER JOIN dbo.tblUser as u1 ON c.SchedUserId = u1.UserId")
            lSql.AppendLine("    LEFT OUTER JOIN dbo.tblMarketing as m on c.MarketingId = m.MarketingId")
            lSql.AppendLine("    LEFT OUTER JOIN dbo.vwLastServiceDate as sd on c.ParentId = sd.ParentId")
            ' Only rows with Deleted = 0 are exported.
            lSql.AppendLine("WHERE (c.Deleted = 0)")

        End If

        Return lSql.ToString

    End Function

End Class
