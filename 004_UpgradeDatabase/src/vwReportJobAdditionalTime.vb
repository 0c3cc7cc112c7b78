' Builds the T-SQL script for a reporting view with one row per additional-time record on a job.
' tblCustomer is joined twice: the unaliased row supplies Job Name and the job columns, and
' tblCustomer_1, matched through ParentId, supplies Customer Name, Customer Notes and the customer
' user fields. Optional lookups for sales tax, marketing, scheduler color and scheduled user are
' LEFT JOINed. The additional-time row and its user are INNER JOINed. As in the other views,
' Create_Table_Sql calls Drop_Object and returns the script only for version 1.0.198 or above, and
' an empty string otherwise.
Imports MiroRia

Public Class vwReportJobAdditionalTime
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwReportJobAdditionalTime", pSource, pTarget)
    Me.IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim v As New System.Text.StringBuilder

    ' System.Version compares numerically, so 1.0.200 passes and 1.0.99 does not. Null or
    ' malformed text throws.
    If New System.Version(pCheckVerision) >= New System.Version("1.0.198") Then

      ' Called only when the gate passes and before the CREATE VIEW text is assembled, since
      ' CREATE VIEW fails if the name is already taken.
      Drop_Object()
      v.AppendLine("CREATE VIEW [dbo].[vwReportJobAdditionalTime] AS")
      v.AppendLine("SELECT     tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
      v.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
      v.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
      v.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
      v.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
      v.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
      v.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
      v.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
      v.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CPhone AS Phone, ")
      v.AppendLine("                      tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
      v.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
      v.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
      v.AppendLine("                      tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
      v.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
      v.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
      ' Customer Notes is read from the parent row tblCustomer_1, while Credit Limit and the
      ' surrounding columns come from the unaliased tblCustomer row.
      v.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], ")
      v.AppendLine("                      tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], ")
      v.AppendLine("                      tblCustomer.CJobPO AS [Purchase Order], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], ")
      v.AppendLine("                      tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], ")
      ' tblMarketing and tblUser are LEFT JOINed, so Marketing Campaign and Scheduled Employee are
      ' NULL when MarketingId or SchedUserId has no match.
      v.AppendLine("                      tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], tblCustomer.SchedDate AS [Scheduled Date], ")
      ' Scheduled start and end pass through fnFormatTimeToDateTime. The additional-time start and
      ' end further down are returned as stored.
      v.AppendLine("                      dbo.fnFormatTimeToDateTime(tblCustomer.SchedStart) AS [Scheduled Start Time], dbo.fnFormatTimeToDateTime(tblCustomer.SchedEnd) AS [Scheduled End Time], tblSetupSchedulerColor.ColorKey AS Category, ")
      v.AppendLine("                      dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, tblCustomer.SchedRecurDesc AS [Recurring Description], ")
      v.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, ")
      v.AppendLine("                      tblCustomer.CTargetPest AS [Target Pest], tblJobAdditionalTime.AddTmDate AS [Additional Time Date], tblJobAdditionalTime.AddTmStart AS [Additional Time Start], ")
      v.AppendLine("                      tblJobAdditionalTime.AddTmEnd AS [Additional Time End], tblUser_1.UInitial AS [Additional Time Employee], ")
      v.AppendLine("                      tblJobAdditionalTime.AddTmType AS [Additional Time Type], tblJobAdditionalTime.AddTmDesc AS [Additional Time Desc], ")
      ' Customer user fields come from the parent row tblCustomer_1; the Job user fields that
      ' follow come from the unaliased tblCustomer row.
      v.AppendLine("                      tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], ")
      v.AppendLine("                      tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], ")
      v.AppendLine("                      tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], ")
      v.AppendLine("                      tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], ")
      v.AppendLine("                      tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], ")
      v.AppendLine("                      tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
      v.AppendLine("                      tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], ")
      v.AppendLine("                      tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], ")
      v.AppendLine("                      tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], ")
      v.AppendLine("                      tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], ")
      ' Style 120 omits fractional seconds, so the round trip through varchar drops milliseconds:
      ' 10:15:30.567 becomes 10:15:30.000.
      v.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
      v.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
      ' With the LEFT OUTER JOIN, a job whose CItemSalesTaxRef has no tblSalesTax row still
      ' appears, with NULL Sales Tax Percent.
      v.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
      ' This INNER JOIN drops any job whose ParentId has no matching tblCustomer row.
      v.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId LEFT OUTER JOIN")
      v.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
      v.AppendLine("                      tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue LEFT OUTER JOIN")
      v.AppendLine("                      tblUser ON tblCustomer.SchedUserId = tblUser.UserId INNER JOIN")
      ' This INNER JOIN gives one output row per additional-time record. A job with four records
      ' appears four times, and a job with none is absent.
      v.AppendLine("                      tblJobAdditionalTime ON tblCustomer.CustomerId = tblJobAdditionalTime.CustomerId INNER JOIN")
      ' The second tblUser join is INNER, so an additional-time record whose CustomUserId has no
      ' user row is excluded. A missing scheduled user only yields NULL.
      v.AppendLine("                      tblUser AS tblUser_1 ON tblJobAdditionalTime.CustomUserId = tblUser_1.UserId")
      ' The IS NULL branch keeps jobs whose SchedColor matched no color row. Without it, the
      ' filter would turn that LEFT JOIN into an inner one. A job whose color matches only rows
      ' with a nonzero ColorType is excluded. Both the job and its parent must have Deleted = 0.
      v.AppendLine("WHERE     (tblCustomer.RecordType = 2) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0) AND ((tblSetupSchedulerColor.ColorType = 0) OR (tblSetupSchedulerColor.ColorType is null))")
    End If
    Return v.ToString
  End Function

End Class
