''' <summary>
''' Produces the SQL Server script that recreates the vwReportAssetUsage reporting view, which pairs
''' each job's asset usage records with job, parent customer, tax, scheduling and asset columns. The
''' constructor hands the view name and the source and target databases to TableBase and flags the
''' object as a view. Create_Table_Sql compares the given version with 1.0.202, and only from that
''' version on does it call Drop_Object and assemble the CREATE VIEW text. The returned text is not
''' executed here, so running it against the target is left to the caller.
''' </summary>
Public Class vwReportAssetUsage
    Inherits TableBase

#Region "Constructor"

    ''' <summary>
    ''' Both databases arrive ByRef but are only forwarded to the base constructor. Nothing here
    ''' reassigns them, so the caller's variables keep pointing at the same objects.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportAssetUsage", pSource, pTarget)
        ' The flag is set only after MyBase.New has finished, so any code in the base constructor
        ' runs while IsView still holds its earlier value.
        Me.IsView = True
    End Sub

#End Region

#Region "Create_Table_Sql"

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        ' Below 1.0.202 nothing is dropped and an empty string is returned. The view reads
        ' vwJobTotals, so that view must already exist in the target when this SQL runs.
        If New Version(pCheckVerision) >= New Version("1.0.202") Then
            ' Drop_Object is called while the text is still being built, before the caller has run
            ' any of it. Whatever it does therefore happens at generation time, and only on the
            ' version path.
            Drop_Object()
            ' SQL Server requires CREATE VIEW to be the first statement of its batch, so nothing
            ' may be prepended to this builder and the returned text must run as a batch of its
            ' own.
            sb.AppendLine("CREATE VIEW [dbo].[vwReportAssetUsage] AS")
            ' tblCustomer is the job row and tblCustomer_1 is its parent customer. Customer Name,
            ' Customer Notes and the customer definable fields come from the parent, and every
            ' other customer column comes from the job.
            sb.AppendLine("SELECT     tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
            sb.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
            sb.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
            sb.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
            ' Each address block is exposed twice: once merged through fnFormatCityStateZip and
            ' once as separate city, state and zip columns.
            sb.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
            sb.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            sb.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
            sb.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
            sb.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CPhone AS Phone, ")
            sb.AppendLine("                      tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            sb.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
            ' Asset Location and the usage notes come from the usage row, so one asset can show
            ' different locations on different rows. Asset ID and Maintenance Required come from
            ' the tblAssets row.
            sb.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblAssets.AName AS [Asset ID], tblAssetUsage.ULocation AS [Asset Location], tblAssetUsage.UNotes AS [Asset Usage Notes], dbo.fnFormatYesNo(tblAssets.AMaintReq) AS [Maintenance Required], ")
            sb.AppendLine("                      tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, ")
            sb.AppendLine("                      tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            ' Sales Tax Percent is read raw from the outer-joined tblSalesTax and is NULL for a
            ' job whose tax reference has no match. The Job Tax column below treats the same case
            ' as a rate of 0.
            sb.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], ")
            sb.AppendLine("                      tblCustomer.CAccountNumber AS [Account Number], tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], ")
            sb.AppendLine("                      dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], tblCustomer.CJobStartDate AS [Job Start Date], ")
            sb.AppendLine("                      tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], ")
            sb.AppendLine("                      tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], tblCustomer.CJobInvoice AS [Invoice Number], ")
            ' Job Amount is NULL for a job with no vwJobTotals row, since that view is outer
            ' joined.
            sb.AppendLine("                      tblCustomer.CJobInstructions AS [Job Instructions], vwJobTotals.Total AS [Job Amount], ")
            ' Tax is recomputed here from TaxableAmount and the rate, without rounding. A missing
            ' rate gives 0 tax, and a job with no vwJobTotals row gives NULL. Example: 200 taxable
            ' at 0.0825 gives 16.5, and with a Total of 250 the Job Total is 266.5.
            sb.AppendLine("                      vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ")
            ' Because both terms are added, a NULL TaxableAmount or a NULL Total in an existing
            ' vwJobTotals row also makes Job Total NULL.
            sb.AppendLine("                      vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) + vwJobTotals.Total AS [Job Total], ")
            sb.AppendLine("                      vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], ")
            ' Scheduled Employee is NULL when SchedUserId matches no tblUser row, and Marketing
            ' Campaign is NULL when MarketingId has no match.
            sb.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], ")
            sb.AppendLine("                      tblCustomer.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(tblCustomer.SchedStart) AS [Scheduled Start Time], ")
            ' Casting before dividing by 60 keeps the fraction, so a difference of 90 gives 1.5
            ' rather than integer 1.
            sb.AppendLine("                      dbo.fnFormatTimeToDateTime(tblCustomer.SchedEnd) AS [Scheduled End Time], CAST(tblCustomer.SchedEnd - tblCustomer.SchedStart AS DECIMAL(18, 2)) / 60 AS [Scheduled Hours], ")
            sb.AppendLine("                      dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], ")
            sb.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, ")
            sb.AppendLine("                      tblCustomer.CTargetPest AS [Target Pest], tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], ")
            sb.AppendLine("                      tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], ")
            sb.AppendLine("                      tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], ")
            sb.AppendLine("                      tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], ")
            sb.AppendLine("                      tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], ")
            sb.AppendLine("                      tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
            ' Job definable fields are read from the job row, unlike the customer definable fields
            ' above.
            sb.AppendLine("                      tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], ")
            sb.AppendLine("                      tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], ")
            sb.AppendLine("                      tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], ")
            sb.AppendLine("                      tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], ")
            ' Usage definable fields belong to each tblAssetUsage row, so they can differ between
            ' the rows of one job.
            sb.AppendLine("                      tblAssetUsage.AUUDF1 AS [Asset Usage Definable Field 1], tblAssetUsage.AUUDF2 AS [Asset Usage Definable Field 2], ")
            sb.AppendLine("                      tblAssetUsage.AUUDF3 AS [Asset Usage Definable Field 3], tblAssetUsage.AUUDF4 AS [Asset Usage Definable Field 4], ")
            sb.AppendLine("                      tblAssetUsage.AUUDF5 AS [Asset Usage Definable Field 5], tblAssetUsage.AUUDF6 AS [Asset Usage Definable Field 6], ")
            sb.AppendLine("                      tblAssetUsage.AUUDF7 AS [Asset Usage Definable Field 7], tblAssetUsage.AUUDF8 AS [Asset Usage Definable Field 8], ")
            sb.AppendLine("                      tblAssetUsage.AUUDF9 AS [Asset Usage Definable Field 9], tblAssetUsage.AUUDF10 AS [Asset Usage Definable Field 10], ")
            sb.AppendLine("                      tblAssetUsage.AUUDF11 AS [Asset Usage Definable Field 11], tblAssetUsage.AUUDF12 AS [Asset Usage Definable Field 12], ")
            ' Style 120 has no fractional seconds, so the round trip through varchar drops the
            ' milliseconds from CreateDateTime.
            sb.AppendLine("                      Cast(Convert(varchar(50), tblAssetUsage.CreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
            ' The inner joins to the parent, tblAssetUsage and tblAssets drop jobs that have no
            ' parent or no asset usage. They give one row per usage record and repeat the job
            ' columns on each. Their conditions touch only tblCustomer, the parent and the usage
            ' tables, so they leave the outer joins intact; keep it that way when reordering.
            sb.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
            ' The outer joins to vwJobTotals and tblSalesTax keep jobs with no totals or no tax
            ' match. If either side holds more than one row for a key, each match adds its own
            ' output row.
            sb.AppendLine("                      vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN")
            sb.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
            ' The self join reads the parent through ParentId. A row whose ParentId matches no
            ' CustomerId is dropped by this inner join.
            sb.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId INNER JOIN")
            sb.AppendLine("                      tblAssetUsage ON tblCustomer.CustomerId = tblAssetUsage.CustomerId INNER JOIN")
            ' A usage row whose AssetID has no tblAssets row is dropped here.
            sb.AppendLine("                      tblAssets ON tblAssetUsage.AssetID = tblAssets.AssetID LEFT OUTER JOIN")
            ' These two joins are outer, so missing marketing or scheduled user data only nulls
            ' their columns.
            sb.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
            sb.AppendLine("                      tblUser ON tblCustomer.SchedUserId = tblUser.UserId")
            ' Only RecordType 2 rows are listed, although vwJobTotals also covers 12. Both the job
            ' and its parent must be undeleted.
            sb.AppendLine("WHERE     (tblCustomer.RecordType = 2) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0)")
        End If
        ' Each AppendLine adds a line terminator, so the text ends with one after the WHERE clause
        ' and carries no batch separator or trailing semicolon.
        Return sb.ToString
    End Function

#End Region
End Class
