' Builds the SQL Server view vwReportInvoice, one reporting row per history entry that carries an
' invoice transaction. It combines invoice amounts, customer and job details, totals and
' time-tracking columns. The constructor passes the view name and both databases to TableBase and
' marks the object as a view. Create_Table_Sql, for a version at or above 1.0.198, calls
' Drop_Object and returns the CREATE VIEW text, and otherwise it returns an empty string.
Imports System.Windows.Forms
Imports SSSettings
Imports MiroRia

Public Class vwReportInvoice
    Inherits TableBase

    ''' <summary>
    ''' IsView is assigned after the base constructor has run with the view name and both databases.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportInvoice", pSource, pTarget)
        Me.IsView = True
    End Sub

    ''' <summary>
    ''' An unparseable pCheckVerision makes System.Version raise an exception before any SQL is
    ''' produced.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sSql As New System.Text.StringBuilder("")

        ' The comparison is numeric per component, so "1.0.200" qualifies and "1.0.99" does not.
        If (New Version(pCheckVerision) >= New Version("1.0.198")) Then
            ' Drop_Object is called only when the view text is about to be returned.
            Drop_Object()

            sSql.AppendLine("CREATE VIEW [dbo].[vwReportInvoice] AS")
            ' Invoice Total adds subtotal and sales tax, so 100 and 8 give 108. A NULL in either
            ' column makes the total NULL.
            sSql.AppendLine("SELECT c1.CFullName [Customer Name], h.CName [Job Name], h.TxnDate [Invoice Date], h.CJobInvoice [Invoice Number], h.TxnSubtotal + h.TxnSalesTaxTotal [Invoice Total]")
            ' abs reports the applied amount as a positive figure whatever its stored sign, so -50
            ' shows as 50.
            sSql.AppendLine("    , abs(h.TxnAppliedAmount) [Payment Total], h.TxnBalanceRemaining [Total Due], dbo.fnFormatYesNo(h.TxnIsPending) [Invoice Is Pending], dbo.fnFormatYesNo(h.TxnNotFound) [Invoice Not Found]")
            sSql.AppendLine("    , h.CClass Class, h.CCompanyName Company, h.CSalutation Salutation")
            sSql.AppendLine("    , h.CFirstName [First Name], h.CMiddleName [Middle Name], h.CLastName [Last Name], h.CBAddr1 [Bill Address 1], h.CBAddr2 [Bill Address 2]")
            sSql.AppendLine("    , h.CBAddr3 [Bill Address 3], h.CBAddr4 [Bill Address 4], dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) [Bill Address City State Zip]")
            sSql.AppendLine("    , h.CBCity [Bill City], h.CBState [Bill State], h.CBPostalCode [Bill Zip Code], h.CBCountry [Bill Country], h.CSAddr1 [Service Address 1]")
            sSql.AppendLine("    , h.CSAddr2 [Service Address 2], h.CSAddr3 [Service Address 3], h.CSAddr4 [Service Address 4]")
            sSql.AppendLine("    , dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) [Service Address City State Zip], h.CSCity [Service City]")
            sSql.AppendLine("    , h.CSState [Service State], h.CSPostalCode [Service Zip Code], h.CSCountry [Service Country], h.CPhone Phone, h.CAltPhone [Alternate Phone]")
            sSql.AppendLine("    , c1.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c1.SMSOptedIn) AS [SMS Opted In]")
            sSql.AppendLine("    , h.CFax Fax, h.CEMail [Billing E-Mail], h.CSEMail [Service E-Mail], h.CContact Contact, h.CAltContact [Alternate Contact], h.CTypeRef [Type], h.CTermsRef Terms")
            sSql.AppendLine("    , h.CSalesRepRef [Sales Rep], c1.COpenBalance Balance, h.CSalesTaxCodeRef [Sales Tax Code], h.CItemSalesTaxRef [Item Sales Tax Code]")
            sSql.AppendLine("    , v.SalesTaxPercent [Sales Tax Percent], h.CPriceLevel [Price Level], h.CLocation [Location], h.CMapCode [Map Code]")
            sSql.AppendLine("    , h.CResaleNumber [Resale Number], h.CAccountNumber [Account Number], h.CCreditLimit [Credit Limit], h.CNote [Customer Notes]")
            sSql.AppendLine("    , dbo.fnJobStatusToString(h.CJobStatus) [Job Status], h.CJobStartDate [Job Start Date], h.CJobProjEndDate [Job Projected End Date]")
            sSql.AppendLine("    , h.CJobEndDate [Job End Date], h.CJobPO [Internal PO], h.CJobCustPO [Customer PO], h.CJobDesc [Job Description], h.CJobTypeRef [Job Type]")
            sSql.AppendLine("    , h.CJobInstructions [Job Instructions], v.Cost [Total Cost], v.GrossProfit [Gross Profit], v.GrossProfitPercentage [Gross Profit Percentage]")
            ' The stored percent is multiplied directly. A taxable amount of 200 at 0.08 gives a
            ' Job Tax of 16, added to v.Total for Job Total.
            sSql.AppendLine("    , v.Total [Job Amount], v.TaxableAmount * v.SalesTaxPercent [Job Tax], v.TaxableAmount * v.SalesTaxPercent + v.Total [Job Total]")
            sSql.AppendLine("    , v.TaxableAmount [Job Taxable Amount], v.NonTaxableAmount [Job Non Taxable Amount], dbo.fnFormatYesNo(h.CMktgAllow) [Allow Marketing]")
            sSql.AppendLine("    , h.CMktgCampaign [Marketing Campaign], h.CompleteUser [Completed By], h.CompleteDate [Completed Date]")
            ' This keeps only the time of day of CompleteDate and places it on 1899-12-30, so
            ' 09:45 on any day becomes 1899-12-30 09:45.
            sSql.AppendLine("    , '1899-12-30' + dateadd(day, -datediff(day, 0, h.CompleteDate), h.CompleteDate) [Completed Time]")
            sSql.AppendLine("    , h.CompleteStart [Job Start Time], h.CompleteEnd [Job End Time]")
            sSql.AppendLine("    , Cast(Convert(varchar(50), h.ScheduledStart, 120) AS datetime) [Scheduled Start]")
            sSql.AppendLine("    , Cast(Convert(varchar(50), h.ScheduledEnd, 120) AS datetime) [Scheduled End]")
            ' Without the DECIMAL cast, 90 minutes / 60 would truncate to 1 instead of 1.5.
            sSql.AppendLine("    , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 [Scheduled Hours]")
            sSql.AppendLine("    , CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Actual Hours]")
            ' Each subquery must return at most one row per job and event, or the query fails. A
            ' missing row makes Actual Hours, and therefore this difference, NULL.
            sSql.AppendLine("    , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 - CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Scheduled vs Actual Hours]")
            sSql.AppendLine("    , dbo.fnRecurToString(h.CompleteRecur) Recurring, h.CompleteRecurDesc [Recurring Description], h.CTargetPest [Target Pest], h.JobException [Job Exception], c1.CUDF1 [Customer User Definable Field 1]")
            sSql.AppendLine("    , c1.CUDF2 [Customer User Definable Field 2], c1.CUDF3 [Customer User Definable Field 3], c1.CUDF4 [Customer User Definable Field 4]")
            sSql.AppendLine("    , c1.CUDF5 [Customer User Definable Field 5], c1.CUDF6 [Customer User Definable Field 6], c1.CUDF7 [Customer User Definable Field 7]")
            sSql.AppendLine("    , c1.CUDF8 [Customer User Definable Field 8], c1.CUDF9 [Customer User Definable Field 9], c1.CUDF10 [Customer User Definable Field 10]")
            sSql.AppendLine("    , c1.CUDF11 [Customer User Definable Field 11], c1.CUDF12 [Customer User Definable Field 12], h.JUDF1 [Job User Definable Field 1]")
            sSql.AppendLine("    , h.JUDF2 [Job User Definable Field 2], h.JUDF3 [Job User Definable Field 3], h.JUDF4 [Job User Definable Field 4], h.JUDF5 [Job User Definable Field 5]")
            sSql.AppendLine("    , h.JUDF6 [Job User Definable Field 6], h.JUDF7 [Job User Definable Field 7], h.JUDF8 [Job User Definable Field 8], h.JUDF9 [Job User Definable Field 9]")
            sSql.AppendLine("    , h.JUDF10 [Job User Definable Field 10], h.JUDF11 [Job User Definable Field 11], h.JUDF12 [Job User Definable Field 12]")
            sSql.AppendLine("    , Cast(Convert(varchar(50), h.HistoryTimestamp, 120) AS datetime) [Create Date/Time], h.PostedBy [Posted By]")
            sSql.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 4) [Production Time]")
            sSql.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 5) [Travel Time]")
            sSql.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 6) [Other Time]")
            ' The plain JOIN is an inner join, so history rows whose ParentId has no customer are
            ' dropped. The LEFT JOIN keeps rows with no totals, with their v columns NULL.
            sSql.AppendLine("FROM tblHistory h LEFT JOIN vwGetHistoryItemTotals v ON h.HistoryId = v.HistoryId JOIN tblCustomer c1 ON h.ParentId = c1.CustomerId")
            ' COALESCE turns a NULL TxnId into the comparison value, so NULL and empty TxnIds are
            ' both filtered out instead of yielding unknown. Only rows whose TxnType is exactly
            ' 'Invoice' and whose customer has Deleted = 0 remain.
            sSql.AppendLine("WHERE COALESCE(h.TxnId, '') <> '' AND h.TxnType = 'Invoice' AND c1.Deleted = 0")

        End If

        ' When the version check fails, the builder is untouched and an empty string is returned.
        Return sSql.ToString()
    End Function

End Class
