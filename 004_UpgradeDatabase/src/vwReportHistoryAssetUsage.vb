' Builds the T-SQL script for a reporting view with one row per asset usage record on a history
' entry, joined to its customer row and an optional sales tax row. The constructor passes the view
' name to TableBase and marks the object as a view. Create_Table_Sql is then called with a
' database version string. Only at version 1.0.198 or above does it call Drop_Object and assemble
' the CREATE VIEW text.
Imports MiroRia

Public Class vwReportHistoryAssetUsage
  Inherits TableBase

  ''' <summary>
  ''' The name passed to the base here is the same one written in the CREATE VIEW line below, so a
  ''' rename has to change both.
  ''' </summary>
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwReportHistoryAssetUsage", pSource, pTarget)
    Me.IsView = True
  End Sub

  ''' <summary>
  ''' pCheckVerision must parse as System.Version. Nothing is there to handle bad input: null throws
  ''' ArgumentNullException, and malformed text throws ArgumentException or FormatException.
  ''' </summary>
  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim v As New System.Text.StringBuilder

    ' System.Version compares each component as a number, not as text. So 1.0.200 passes and
    ' 1.0.99 fails because 99 < 198, even though "1.0.99" sorts after "1.0.198" as a string.
    If New System.Version(pCheckVerision) >= New System.Version("1.0.198") Then

      ' SQL Server's CREATE VIEW fails if a view of that name already exists. Drop_Object is
      ' called here, inside the version gate and before any text is built.
      Drop_Object()
      v.AppendLine("CREATE VIEW [dbo].[vwReportHistoryAssetUsage] AS")
      ' Job Name and most contact, address and job columns are read from the history row h.
      ' Customer Name is read from the customer row c.
      v.AppendLine("SELECT     c.CName AS [Customer Name], h.CName AS [Job Name], h.CClass AS Class, h.CCompanyName AS Company, h.CSalutation AS Salutation, ")
      v.AppendLine("                      h.CFirstName AS [First Name], h.CMiddleName AS [Middle Name], h.CLastName AS [Last Name], h.CBAddr1 AS [Bill Address 1], h.CBAddr2 AS [Bill Address 2], ")
      v.AppendLine("                      h.CBAddr3 AS [Bill Address 3], h.CBAddr4 AS [Bill Address 4], dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) AS [Bill Address City State Zip], h.CBCity AS [Bill City], h.CBState AS [Bill State], ")
      v.AppendLine("                      h.CBPostalCode AS [Bill Zip Code], h.CBCountry AS [Bill Country], h.CSAddr1 AS [Service Address 1], h.CSAddr2 AS [Service Address 2], ")
      v.AppendLine("                      h.CSAddr3 AS [Service Address 3], h.CSAddr4 AS [Service Address 4], dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) AS [Service Address City State Zip], h.CSCity AS [Service City], ")
      v.AppendLine("                      h.CSState AS [Service State], h.CSPostalCode AS [Service Zip Code], h.CSCountry AS [Service Country], h.CPhone AS Phone, h.CAltPhone AS [Alternate Phone], ")
      ' SMS fields, Balance and the Customer User Definable Fields come from c rather than h, so
      ' they show the customer table's values, not the history row's.
      v.AppendLine("                      c.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In], ")
      v.AppendLine("                      h.CFax AS Fax, h.CEMail AS [Billing E-Mail], h.CSEMail AS [Service E-Mail], h.CContact AS Contact, h.CAltContact AS [Alternate Contact], u.AssetName AS [Asset ID], u.ULocation AS [Asset Location], ")
      v.AppendLine("                      u.UNotes AS [Asset Usage Notes], h.CTypeRef AS Type, h.CTermsRef AS Terms, h.CSalesRepRef AS [Sales Rep], c.COpenBalance AS Balance, ")
      ' t comes from the LEFT OUTER JOIN on CItemSalesTaxRef, so Sales Tax Percent is NULL when no
      ' tblSalesTax row matches.
      v.AppendLine("                      h.CSalesTaxCodeRef AS [Sales Tax Code], h.CItemSalesTaxRef AS [Item Sales Tax Code], t.CItemSalesTaxPercent AS [Sales Tax Percent], ")
      v.AppendLine("                      h.CPriceLevel AS [Price Level], h.CLocation AS Location, h.CMapCode AS [Map Code], h.CResaleNumber AS [Resale Number], h.CAccountNumber AS [Account Number], ")
      v.AppendLine("                      h.CCreditLimit AS [Credit Limit], h.CNote AS [Customer Notes], dbo.fnJobStatusToString(h.CJobStatus) AS [Job Status], h.CJobStartDate AS [Job Start Date], ")
      v.AppendLine("                      h.CJobProjEndDate AS [Job Projected End Date], h.CJobEndDate AS [Job End Date], h.CJobPO AS [Internal PO], h.CJobCustPO AS [Customer PO], h.CJobDesc AS [Job Description], ")
      v.AppendLine("                      h.CJobTypeRef AS [Job Type], h.CJobInvoice AS [Invoice Number], h.CJobInstructions AS [Job Instructions], dbo.fnFormatYesNo(h.CMktgAllow) AS [Allow Marketing], ")
      v.AppendLine("                      h.CMktgCampaign AS [Marketing Campaign], h.CompleteUser AS [Completed By], h.CompleteDate AS [Completed Date], h.CompleteStart AS [Job Start Time], ")
      v.AppendLine("                      h.CompleteEnd AS [Job End Time], ")
      ' Style 120 writes yyyy-mm-dd hh:mi:ss with no fractional seconds. Casting that text back to
      ' datetime drops milliseconds, so 10:15:30.567 becomes 10:15:30.000.
      v.AppendLine("                      Cast(Convert(varchar(50), h.ScheduledStart, 120) AS datetime) [Scheduled Start], ")
      v.AppendLine("                      Cast(Convert(varchar(50), h.ScheduledEnd, 120) AS datetime) [Scheduled End], ")
      v.AppendLine("                      dbo.fnRecurToString(h.CompleteRecur) AS Recurring, h.CompleteRecurDesc AS [Recurring Description], ")
      v.AppendLine("                      h.CTargetPest AS [Target Pest], h.JobException AS [Job Exception], c.CUDF1 AS [Customer User Definable Field 1], c.CUDF2 AS [Customer User Definable Field 2], ")
      v.AppendLine("                      c.CUDF3 AS [Customer User Definable Field 3], c.CUDF4 AS [Customer User Definable Field 4], c.CUDF5 AS [Customer User Definable Field 5], ")
      v.AppendLine("                      c.CUDF6 AS [Customer User Definable Field 6], c.CUDF7 AS [Customer User Definable Field 7], c.CUDF8 AS [Customer User Definable Field 8], ")
      v.AppendLine("                      c.CUDF9 AS [Customer User Definable Field 9], c.CUDF10 AS [Customer User Definable Field 10], c.CUDF11 AS [Customer User Definable Field 11], ")
      v.AppendLine("                      c.CUDF12 AS [Customer User Definable Field 12], h.JUDF1 AS [Job User Definable Field 1], h.JUDF2 AS [Job User Definable Field 2], ")
      v.AppendLine("                      h.JUDF3 AS [Job User Definable Field 3], h.JUDF4 AS [Job User Definable Field 4], h.JUDF5 AS [Job User Definable Field 5], h.JUDF6 AS [Job User Definable Field 6], ")
      v.AppendLine("                      h.JUDF7 AS [Job User Definable Field 7], h.JUDF8 AS [Job User Definable Field 8], h.JUDF9 AS [Job User Definable Field 9], ")
      v.AppendLine("                      h.JUDF10 AS [Job User Definable Field 10], h.JUDF11 AS [Job User Definable Field 11], h.JUDF12 AS [Job User Definable Field 12], ")
      v.AppendLine("                      u.AUUDF1 AS [Asset Usage Definable Field 1], u.AUUDF2 AS [Asset Usage Definable Field 2], u.AUUDF3 AS [Asset Usage Definable Field 3], ")
      v.AppendLine("                      u.AUUDF4 AS [Asset Usage Definable Field 4], u.AUUDF5 AS [Asset Usage Definable Field 5], u.AUUDF6 AS [Asset Usage Definable Field 6], ")
      v.AppendLine("                      u.AUUDF7 AS [Asset Usage Definable Field 7], u.AUUDF8 AS [Asset Usage Definable Field 8], u.AUUDF9 AS [Asset Usage Definable Field 9], ")
      v.AppendLine("                      u.AUUDF10 AS [Asset Usage Definable Field 10], u.AUUDF11 AS [Asset Usage Definable Field 11], u.AUUDF12 AS [Asset Usage Definable Field 12], ")
      v.AppendLine("                      Cast(Convert(varchar(50), h.HistoryTimestamp, 120) AS datetime) AS [Create Date/Time], h.PostedBy AS [Posted By]")
      ' Each scalar subquery yields NULL when vwTimestampTotal has no row for this HistoryId and
      ' event id. If more than one row matches, SQL Server raises an error instead.
      v.AppendLine("                      , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 4) [Production Time]")
      v.AppendLine("                      , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 5) [Travel Time]")
      v.AppendLine("                      , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 6) [Other Time]")
      v.AppendLine("FROM         dbo.tblHistory AS h INNER JOIN")
      v.AppendLine("                      dbo.tblCustomer AS c ON h.ParentId = c.CustomerId INNER JOIN")
      ' This INNER JOIN gives one output row per usage record. A history entry with three usage
      ' rows appears three times, and one with none is left out.
      v.AppendLine("                      dbo.tblHistoryAssetUsage AS u ON h.HistoryId = u.HistoryId LEFT OUTER JOIN")
      v.AppendLine("                      dbo.tblSalesTax AS t ON h.CItemSalesTaxRef = t.CItemSalesTaxRef")
      ' Only the customer's Deleted flag is tested; history and usage rows are not filtered.
      v.AppendLine("WHERE     (c.Deleted = 0)")

    End If
    Return v.ToString
  End Function

End Class
