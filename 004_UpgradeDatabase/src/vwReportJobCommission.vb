' Produces the T-SQL that recreates a reporting view with one row per commission entry on an
' active job. Each row joins the job to its parent customer, sales tax rate, job totals,
' scheduling color, marketing campaign and users. The class gives TableBase the view name and both
' databases and flags itself as a view. Create_Table_Sql checks a version string, calls the
' inherited Drop_Object, and returns the CREATE VIEW text for the caller to run. Below the
' threshold nothing is dropped and an empty string comes back.
Imports System.Text

Public Class vwReportJobCommission
    Inherits TableBase

    ''' <summary>
    ''' Passes the fixed object name and both databases to TableBase. IsView is assigned only after
    ''' the base constructor has finished, so code running inside that constructor still sees its
    ''' earlier value.
    ''' </summary>
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportJobCommission", pSource, pTarget)
        IsView = True
    End Sub

    ''' <summary>
    ''' New Version compares major, minor and build in turn, so '1.0.198' and '1.0.250' produce the
    ''' view while '1.0.99' and '1.0' do not. A string that Version cannot parse throws an exception
    ''' instead of returning.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.198") Then
            ' Drop_Object is called while the text is still being built, before the caller
            ' executes it, and only on the branch that returns SQL. CREATE VIEW fails when an
            ' object of that name already exists, so the earlier definition has to be out of the
            ' way first.
            Drop_Object()
            strSql.AppendLine("CREATE VIEW [dbo].[vwReportJobCommission] AS")
            ' tblCustomer is the job row and tblCustomer_1 is its parent, reached through
            ' ParentId. Customer Name, Customer Notes and the twelve CUDF columns come from the
            ' parent; every other customer column comes from the job. The dbo.fn functions are
            ' referenced by name and must already exist when the view is created.
            strSql.AppendLine("SELECT     tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
            strSql.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
            strSql.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
            strSql.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
            strSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
            strSql.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            strSql.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
            strSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
            strSql.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CPhone AS Phone, ")
            strSql.AppendLine("                      tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            strSql.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
            strSql.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
            strSql.AppendLine("                      tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            strSql.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
            strSql.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
            strSql.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], ")
            strSql.AppendLine("                      tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], ")
            strSql.AppendLine("                      tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], ")
            strSql.AppendLine("                      tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], vwJobTotals.Total AS [Job Amount], ")
            ' A missing tax rate, whether there is no tblSalesTax match or a NULL percent, counts
            ' as 0. With TaxableAmount 200, percent 0.0825 and Total 250, Job Tax is 16.5 and Job
            ' Total is 266.5; with no rate they are 0 and 250. A job with no vwJobTotals row gets
            ' NULL in all three amounts.
            strSql.AppendLine("                      vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ")
            strSql.AppendLine("                      vwJobTotals.Total + vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Total], tblUser.UInitial AS Employee, ")
            ' A CType of 0 reads as Sales. Any other value, NULL included, falls to the ELSE and
            ' reads as Production.
            strSql.AppendLine("                      CASE [tblJobCommission].[CType] WHEN 0 THEN 'Sales' ELSE 'Production' END AS [Commission Type], tblJobCommission.CComm AS Commission, ")
            strSql.AppendLine("                      tblJobCommission.CTotal AS [Commission Total], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], ")
            strSql.AppendLine("                      tblMarketing.MCampaign AS [Marketing Campaign], tblUser_1.UInitial AS [Scheduled Employee], tblCustomer.SchedDate AS [Scheduled Date], ")
            strSql.AppendLine("                      dbo.fnFormatTimeToDateTime(tblCustomer.SchedStart) AS [Scheduled Start Time], dbo.fnFormatTimeToDateTime(tblCustomer.SchedEnd) AS [Scheduled End Time], tblSetupSchedulerColor.ColorKey AS Category, ")
            strSql.AppendLine("                      dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], ")
            strSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, ")
            strSql.AppendLine("                      tblCustomer.CTargetPest AS [Target Pest], tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
            strSql.AppendLine("                      tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], ")
            strSql.AppendLine("                      tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], ")
            strSql.AppendLine("                      tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], ")
            strSql.AppendLine("                      tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], ")
            ' Style 120 formats as yyyy-mm-dd hh:mi:ss with no fractional part. Converting to text
            ' and back keeps the datetime type while cutting the value to whole seconds.
            strSql.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
            ' vwJobTotals is attached last, through the RIGHT OUTER JOIN whose ON clause closes
            ' the FROM, so jobs without totals are kept. The INNER JOINs drop any job that lacks a
            ' parent customer, a commission row, or a user for that commission. Each commission
            ' row yields its own output row, so a job with two commission entries appears twice
            ' with the same Job Amount.
            strSql.AppendLine("FROM         vwJobTotals RIGHT OUTER JOIN")
            strSql.AppendLine("                      tblCustomer LEFT OUTER JOIN")
            strSql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
            strSql.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId INNER JOIN")
            strSql.AppendLine("                      tblJobCommission ON tblCustomer.CustomerId = tblJobCommission.CustomerId LEFT OUTER JOIN")
            strSql.AppendLine("                      tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue LEFT OUTER JOIN")
            strSql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId INNER JOIN")
            strSql.AppendLine("                      tblUser ON tblJobCommission.UserID = tblUser.UserId LEFT OUTER JOIN")
            strSql.AppendLine("                      tblUser AS tblUser_1 ON tblCustomer.SchedUserId = tblUser_1.UserId ON vwJobTotals.CustomerId = tblCustomer.CustomerId")
            ' The ColorType test sits in WHERE on a LEFT JOINed table. A job whose SchedColor
            ' matches a color of another type is therefore removed entirely, not shown with a NULL
            ' Category. The IS NULL branch keeps jobs with no color match. Both the job and its
            ' parent must have Deleted = 0.
            strSql.AppendLine("WHERE     (tblCustomer.RecordType = 2) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0) AND ((tblSetupSchedulerColor.ColorType = 0) OR (tblSetupSchedulerColor.ColorType is null))")
        End If

        ' Returns an empty string when the version test failed, and in that case nothing was
        ' dropped.
        Return strSql.ToString
    End Function


End Class
