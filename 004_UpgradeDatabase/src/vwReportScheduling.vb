''' <summary>
''' Supplies the SQL for the vwReportScheduling reporting view. It lists each undeleted tblCustomer
''' row with RecordType 2 that has an undeleted parent row, with its scheduled employee, totals from
''' vwJobTotals and computed tax, scheduling and time fields, and user definable fields from both
''' rows. tblCustomer is joined to itself: the unaliased table is the row being reported and
''' tblCustomer_1, reached through ParentId, is its parent. The constructor registers the name with
''' TableBase as a view. From version 1.0.200, Create_Table_Sql calls Drop_Object and returns the
''' CREATE VIEW text; otherwise it returns the empty builder's text.
''' </summary>
Public Class vwReportScheduling
  Inherits TableBase

  Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwReportScheduling", pSource, pTarget)
    IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim lSql As New System.Text.StringBuilder
    ' Parts are compared numerically, so 1.0.199 fails and 1.0.200 passes. A malformed
    ' pCheckVerision throws before anything is dropped.
    If New System.Version(pCheckVerision) >= New System.Version("1.0.200") Then
      ' Drop_Object is called only when the threshold is met.
      Drop_Object()

      lSql.AppendLine("CREATE VIEW [dbo].[vwReportScheduling] AS")
      ' Customer Name comes from the parent row and Job Name from the row itself. The same split
      ' applies further down, where Customer Notes and the CUDF columns come from tblCustomer_1
      ' and the JUDF columns come from the unaliased row.
      lSql.AppendLine("SELECT     tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
      lSql.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
      lSql.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
      lSql.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
      lSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
      lSql.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
      lSql.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
      lSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
      lSql.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CPhone AS Phone, ")
      lSql.AppendLine("                      tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
      lSql.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
      lSql.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
      lSql.AppendLine("                      tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
      lSql.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
      lSql.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
      lSql.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], ")
      lSql.AppendLine("                      tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], ")
      lSql.AppendLine("                      tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], ")
      ' vwJobTotals is another view, so it and the dbo functions used here must exist in the
      ' target when this statement runs. If vwJobTotals has no matching CustomerId, Job Amount and
      ' the taxable figures are NULL.
      lSql.AppendLine("                      tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], vwJobTotals.Total AS [Job Amount], ")
      ' A missing tax rate counts as 0. For example, TaxableAmount 200 and percent 0.05 give Job
      ' Tax 10, and with Total 300 Job Total is 310. With no tblSalesTax match, Job Tax is 0 and
      ' Job Total equals Total; if vwJobTotals has no row, both are NULL.
      lSql.AppendLine("                      vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ")
      lSql.AppendLine("                      (vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0)) + vwJobTotals.Total AS [Job Total], ")
      lSql.AppendLine("                      vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], ")
      lSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], ")
      ' Start and end times pass through fnFormatTimeToDateTime, while Scheduled Hours still uses
      ' the raw columns. A difference of 90 gives 1.50, because the DECIMAL cast keeps the
      ' fraction.
      lSql.AppendLine("                      tblCustomer.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(tblCustomer.SchedStart) AS [Scheduled Start Time], ")
      lSql.AppendLine("                      dbo.fnFormatTimeToDateTime(tblCustomer.SchedEnd) AS [Scheduled End Time], CAST(tblCustomer.SchedEnd - tblCustomer.SchedStart AS DECIMAL(18, 2)) / 60 AS [Scheduled Hours], ")
      ' Category is the ColorKey of the tblSetupSchedulerColor row whose ColorValue equals
      ' SchedColor; the WHERE clause decides which color rows count.
      lSql.AppendLine("                      tblSetupSchedulerColor.ColorKey AS Category, dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], ")
      lSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, ")
      lSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListDateAdded AS [Added to Waiting List], tblCustomer.TmTravelStart AS [Travel Start], tblCustomer.TmTravelEnd AS [Travel End], ")
      lSql.AppendLine("                      tblCustomer.TmTravelDesc AS [Travel Desc], tblCustomer.TmJobStart AS [Job Start], tblCustomer.TmJobEnd AS [Job End], tblCustomer.TmJobDesc AS [Job Desc], ")
      lSql.AppendLine("                      tblCustomer.TmOtherStart AS [Other Start], tblCustomer.TmOtherEnd AS [Other End], tblCustomer.TmOtherDesc AS [Other Desc], ")
      ' Job Exception is NULL when JobExceptionId has no tblSetupJobException match.
      lSql.AppendLine("                      tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], tblCustomer.CTargetPest AS [Target Pest], tblSetupJobException.JobException AS [Job Exception], tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], ")
      lSql.AppendLine("                      tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], ")
      lSql.AppendLine("                      tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], ")
      lSql.AppendLine("                      tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], ")
      lSql.AppendLine("                      tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], ")
      lSql.AppendLine("                      tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], ")
      lSql.AppendLine("                      tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], ")
      lSql.AppendLine("                      tblCustomer.JUDF3 AS [Job User Definable Field 3], tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], ")
      lSql.AppendLine("                      tblCustomer.JUDF6 AS [Job User Definable Field 6], tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], ")
      lSql.AppendLine("                      tblCustomer.JUDF9 AS [Job User Definable Field 9], tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], ")
      ' The same style 120 round trip drops fractional seconds from Create Date/Time, so
      ' 14:05:07.123 reports as 14:05:07.
      lSql.AppendLine("                      tblCustomer.JUDF12 AS [Job User Definable Field 12], Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
      lSql.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
      lSql.AppendLine("                      vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN")
      ' Because of these INNER JOINs, a row with no parent, or whose SchedUserId has no tblUser
      ' row, is left out of the view entirely, unlike rows missing one of the outer-joined
      ' lookups.
      lSql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
      lSql.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId INNER JOIN")
      lSql.AppendLine("                      tblUser ON tblCustomer.SchedUserId = tblUser.UserId LEFT OUTER JOIN")
      lSql.AppendLine("                      tblSetupJobException ON tblCustomer.JobExceptionId = tblSetupJobException.Id LEFT OUTER JOIN")
      lSql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
      lSql.AppendLine("                      tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue")
      ' The ColorType test sits in WHERE rather than in the join. A row with no matching color
      ' (ColorType NULL) is kept, and one matching a ColorType 0 row is kept. A row whose
      ' SchedColor matches only rows of other ColorTypes is dropped, and two ColorType 0 rows with
      ' the same ColorValue would list it twice.
      lSql.AppendLine("WHERE     (tblCustomer.RecordType = 2) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0) AND ((tblSetupSchedulerColor.ColorType = 0) OR (tblSetupSchedulerColor.ColorType is null))")
    End If
    Return lSql.ToString
  End Function

End Class
