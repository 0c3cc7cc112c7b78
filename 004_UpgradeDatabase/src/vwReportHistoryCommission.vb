' Builds the T-SQL script for a reporting view with one row per commission record on a history
' entry. Each row carries the history row's job and contact columns, the customer row, and item
' totals from vwGetHistoryItemTotals. The constructor passes the view name to TableBase and flags
' it as a view. Create_Table_Sql returns the script only for version 1.0.198 or above, calling
' Drop_Object first; for lower versions it returns an empty string.
Imports MiroRia

Public Class vwReportHistoryCommission
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwReportHistoryCommission", pSource, pTarget)
    Me.IsView = True
  End Sub

  ''' <summary>
  ''' A null or malformed pCheckVerision makes the System.Version constructor throw before anything
  ''' is built.
  ''' </summary>
  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim v As New System.Text.StringBuilder

    If New System.Version(pCheckVerision) >= New System.Version("1.0.198") Then

      Drop_Object()
      v.AppendLine("CREATE VIEW [dbo].[vwReportHistoryCommission] AS")
      v.AppendLine("SELECT c.CName [Customer Name], h.CName [Job Name], h.CClass Class, h.CCompanyName Company, h.CSalutation Salutation")
      v.AppendLine("    , h.CFirstName [First Name], h.CMiddleName [Middle Name], h.CLastName [Last Name], h.CBAddr1 [Bill Address 1], h.CBAddr2 [Bill Address 2]")
      v.AppendLine("    , h.CBAddr3 [Bill Address 3], h.CBAddr4 [Bill Address 4], dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) [Bill Address City State Zip], h.CBCity [Bill City], h.CBState [Bill State]")
      v.AppendLine("    , h.CBPostalCode [Bill Zip Code], h.CBCountry [Bill Country], h.CSAddr1 [Service Address 1], h.CSAddr2 [Service Address 2]")
      v.AppendLine("    , h.CSAddr3 [Service Address 3], h.CSAddr4 [Service Address 4], dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) [Service Address City State Zip], h.CSCity [Service City]")
      v.AppendLine("    , h.CSState [Service State], h.CSPostalCode [Service Zip Code], h.CSCountry [Service Country], h.CPhone Phone, h.CAltPhone [Alternate Phone]")
      v.AppendLine("    , c.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In]")
      v.AppendLine("    , h.CFax Fax, h.CEMail [Billing E-Mail], h.CSEMail [Service E-Mail], h.CContact Contact, h.CAltContact [Alternate Contact], h.CTypeRef [Type], h.CTermsRef Terms")
      v.AppendLine("    , h.CSalesRepRef [Sales Rep], c.COpenBalance Balance, h.CSalesTaxCodeRef [Sales Tax Code], h.CItemSalesTaxRef [Item Sales Tax Code]")
      ' Unlike the asset usage view, the tax percent here comes from the item totals row v, not
      ' from tblSalesTax.
      v.AppendLine("    , v.SalesTaxPercent [Sales Tax Percent], h.CPriceLevel [Price Level], h.CLocation [Location], h.CMapCode [Map Code]")
      v.AppendLine("    , h.CResaleNumber [Resale Number], h.CAccountNumber [Account Number], h.CCreditLimit [Credit Limit], h.CNote [Customer Notes]")
      v.AppendLine("    , dbo.fnJobStatusToString(h.CJobStatus) [Job Status], h.CJobStartDate [Job Start Date], h.CJobProjEndDate [Job Projected End Date]")
      v.AppendLine("    , h.CJobEndDate [Job End Date], h.CJobPO [Internal PO], h.CJobCustPO [Customer PO], h.CJobDesc [Job Description], h.CJobTypeRef [Job Type], h.CJobInvoice [Invoice Number]")
      ' Job Tax is TaxableAmount times SalesTaxPercent. With Total 250, TaxableAmount 200 and
      ' SalesTaxPercent 0.08, Job Tax is 16 and Job Total on the next line is 266.
      v.AppendLine("    , h.CJobInstructions [Job Instructions], v.Total [Job Amount], v.TaxableAmount * v.SalesTaxPercent [Job Tax]")
      ' Because v is LEFT JOINed, a history row with no totals row gets NULL for Job Amount, Job
      ' Tax and Job Total.
      v.AppendLine("    , v.Total + (v.TaxableAmount * v.SalesTaxPercent) [Job Total], hc.CUser Employee, hc.CType [Commission Type]")
      v.AppendLine("    , hc.CComm Commission, hc.CTotal [Commission Total], dbo.fnFormatYesNo(h.CMktgAllow) [Allow Marketing], h.CMktgCampaign [Marketing Campaign]")
      v.AppendLine("    , h.CompleteUser [Completed By], h.CompleteDate [Completed Date]")
      ' datediff(day, 0, x) counts whole days from SQL Server's day zero, and dateadd subtracts
      ' them, leaving only the time of day. Adding the literal, implicitly converted to datetime,
      ' moves that time onto the literal's date. A completion at 14:30 therefore yields 14:30 on
      ' that fixed date.
      v.AppendLine("    , '1899-12-30' + dateadd(day, -datediff(day, 0, h.CompleteDate), h.CompleteDate) [Completed Time]")
      v.AppendLine("    , h.CompleteStart [Job Start Time], h.CompleteEnd [Job End Time]")
      v.AppendLine("    , Cast(Convert(varchar(50), h.ScheduledStart, 120) AS datetime) [Scheduled Start]")
      v.AppendLine("    , Cast(Convert(varchar(50), h.ScheduledEnd, 120) AS datetime) [Scheduled End]")
      v.AppendLine("    , dbo.fnRecurToString(h.CompleteRecur) Recurring, h.CompleteRecurDesc [Recurring Description], h.CTargetPest [Target Pest], h.JobException [Job Exception]")
      v.AppendLine("    , c.CUDF1 [Customer User Definable Field 1], c.CUDF2 [Customer User Definable Field 2], c.CUDF3 [Customer User Definable Field 3]")
      v.AppendLine("    , c.CUDF4 [Customer User Definable Field 4], c.CUDF5 [Customer User Definable Field 5], c.CUDF6 [Customer User Definable Field 6]")
      v.AppendLine("    , c.CUDF7 [Customer User Definable Field 7], c.CUDF8 [Customer User Definable Field 8], c.CUDF9 [Customer User Definable Field 9]")
      v.AppendLine("    , c.CUDF10 [Customer User Definable Field 10], c.CUDF11 [Customer User Definable Field 11], c.CUDF12 [Customer User Definable Field 12]")
      v.AppendLine("    , h.JUDF1 [Job User Definable Field 1], h.JUDF2 [Job User Definable Field 2], h.JUDF3 [Job User Definable Field 3], h.JUDF4 [Job User Definable Field 4]")
      v.AppendLine("    , h.JUDF5 [Job User Definable Field 5], h.JUDF6 [Job User Definable Field 6], h.JUDF7 [Job User Definable Field 7], h.JUDF8 [Job User Definable Field 8]")
      v.AppendLine("    , h.JUDF9 [Job User Definable Field 9], h.JUDF10 [Job User Definable Field 10], h.JUDF11 [Job User Definable Field 11]")
      v.AppendLine("    , h.JUDF12 [Job User Definable Field 12]")
      v.AppendLine("    , Cast(Convert(varchar(50), h.HistoryTimestamp, 120) AS datetime) [Create Date/Time], h.PostedBy [Posted By]")
      ' Each scalar subquery is NULL when no vwTimestampTotal row matches and raises an error if
      ' several do.
      v.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 4) [Production Time]")
      v.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 5) [Travel Time]")
      v.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 6) [Other Time]")
      ' The INNER JOINs to tblCustomer and tblHistoryCommission drop history rows lacking either.
      ' A history entry with two commission rows appears twice, once per employee commission.
      v.AppendLine("FROM tblHistory h JOIN tblCustomer c ON h.ParentId = c.CustomerId JOIN tblHistoryCommission hc ON h.HistoryId = hc.HistoryId LEFT JOIN vwGetHistoryItemTotals v ON h.HistoryId = v.HistoryId")
      ' Only the customer's Deleted flag filters rows.
      v.AppendLine("WHERE c.Deleted = 0")

    End If
    Return v.ToString
  End Function

End Class
