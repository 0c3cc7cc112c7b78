' Builds the SQL Server view vwReportHistoryServicedEquipment, a flat reporting row for each
' serviced-equipment record attached to a job history entry. Each row carries customer, job,
' totals, time-tracking, equipment and user-definable columns. The constructor passes the view
' name and both databases to TableBase and marks the object as a view. Create_Table_Sql then
' checks the supplied database version: at or above 1.0.198 it calls Drop_Object and returns the
' CREATE VIEW text, and otherwise it returns an empty string. The statement is only assembled
' here, and running it is left to the caller.
Imports System.Windows.Forms
Imports SSSettings
Imports MiroRia

Public Class vwReportHistoryServicedEquipment
    Inherits TableBase

    ''' <summary>
    ''' Both databases go straight to TableBase. IsView is set only after the base constructor has
    ''' finished, so anything TableBase reads during construction still sees its own default.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportHistoryServicedEquipment", pSource, pTarget)
        Me.IsView = True
    End Sub

    ''' <summary>
    ''' pCheckVerision is parsed with System.Version, so a string that class cannot parse raises an
    ''' exception here instead of returning SQL.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sSql As New System.Text.StringBuilder("")

        ' Version compares component by component, so "1.0.200" passes while "1.0.99" fails, even
        ' though "1.0.99" sorts after "1.0.198" as plain text.
        If (New Version(pCheckVerision) >= New Version("1.0.198")) Then
            ' Drop_Object is reached only on this branch, so below the version threshold nothing
            ' is dropped and the method returns an empty string.
            Drop_Object()

            sSql.AppendLine("CREATE VIEW [dbo].[vwReportHistoryServicedEquipment] AS")
            ' Customer Name is read from the customer row (c1), while Job Name and most contact
            ' and address columns are read from the history row (h). Those columns therefore show
            ' what the history row holds, not the current customer record.
            sSql.AppendLine("SELECT c1.CName [Customer Name], h.CName [Job Name], h.CClass Class, h.CCompanyName Company, h.CSalutation Salutation")
            sSql.AppendLine("    , h.CFirstName [First Name], h.CMiddleName [Middle Name], h.CLastName [Last Name], h.CBAddr1 [Bill Address 1], h.CBAddr2 [Bill Address 2]")
            sSql.AppendLine("    , h.CBAddr3 [Bill Address 3], h.CBAddr4 [Bill Address 4], dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) [Bill Address City State Zip]")
            sSql.AppendLine("    , h.CBCity [Bill City], h.CBState [Bill State], h.CBPostalCode [Bill Zip Code], h.CBCountry [Bill Country], h.CSAddr1 [Service Address 1]")
            sSql.AppendLine("    , h.CSAddr2 [Service Address 2], h.CSAddr3 [Service Address 3], h.CSAddr4 [Service Address 4]")
            sSql.AppendLine("    , dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) [Service Address City State Zip], h.CSCity [Service City]")
            sSql.AppendLine("    , h.CSState [Service State], h.CSPostalCode [Service Zip Code], h.CSCountry [Service Country], h.CPhone Phone, h.CAltPhone [Alternate Phone]")
            ' The SMS columns and Balance come from c1, so they reflect the customer table, unlike
            ' the neighbouring h columns.
            sSql.AppendLine("    , c1.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(c1.SMSOptedIn) AS [SMS Opted In]")
            sSql.AppendLine("    , h.CFax Fax, h.CEMail [Billing E-Mail], h.CSEMail [Service E-Mail], h.CContact Contact, h.CAltContact [Alternate Contact]")
            sSql.AppendLine("    , e.EItem AS [Equipment Item], e.EDescription AS [Equipment Description]")
            sSql.AppendLine("    , e.EQuantity AS [Equipment Quantity], e.ERate AS [Equipment Rate]")
            sSql.AppendLine("    , e.ELocation AS [Equipment Location], e.EModel AS [Equipment Model], e.ESerial AS [Equipment Serial]")
            sSql.AppendLine("    , e.EInstallDate AS [Equipment Install Date], e.EWarrantyExpires AS [Equipment Warranty Expires]")
            sSql.AppendLine("    , e.ELastServiceDate AS [Equipment Last Service Date], e.ENextServiceDate AS [Equipment Next Service Date]")
            sSql.AppendLine("    , g.FullName AS [Equipment Group], t.Type AS [Equipment Type]")
            sSql.AppendLine("    , e.EStatus AS [Equipment Status], e.ENotes AS [Equipment Notes], s.Note AS [Serviced Equipment Notes]")
            ' CONVERT style 120 renders yyyy-mm-dd hh:mi:ss text, so casting it back to datetime
            ' drops fractional seconds; a time of 10:15:30.457 becomes 10:15:30. The same pattern
            ' is used for the scheduled and create timestamps.
            sSql.AppendLine("    , CAST(CONVERT(varchar(50), s.CreateDateTime, 120) AS datetime) AS [Serviced Equipment Create Date/Time], s.CreateUser AS [Serviced Equipment Create Logon]")
            sSql.AppendLine("    , h.CTypeRef [Type], h.CTermsRef Terms")
            sSql.AppendLine("    , h.CSalesRepRef [Sales Rep], c1.COpenBalance Balance, h.CSalesTaxCodeRef [Sales Tax Code], h.CItemSalesTaxRef [Item Sales Tax Code]")
            sSql.AppendLine("    , v.SalesTaxPercent [Sales Tax Percent], h.CPriceLevel [Price Level], h.CLocation [Location], h.CMapCode [Map Code]")
            sSql.AppendLine("    , h.CResaleNumber [Resale Number], h.CAccountNumber [Account Number], h.CCreditLimit [Credit Limit], h.CNote [Customer Notes]")
            sSql.AppendLine("    , dbo.fnJobStatusToString(h.CJobStatus) [Job Status], h.CJobStartDate [Job Start Date], h.CJobProjEndDate [Job Projected End Date]")
            sSql.AppendLine("    , h.CJobEndDate [Job End Date], h.CJobPO [Internal PO], h.CJobCustPO [Customer PO], h.CJobDesc [Job Description], h.CJobTypeRef [Job Type], h.CJobInvoice [Invoice Number]")
            sSql.AppendLine("    , h.CJobInstructions [Job Instructions], v.Cost [Total Cost], v.GrossProfit [Gross Profit], v.GrossProfitPercentage [Gross Profit Percentage]")
            ' Job Tax multiplies the taxable amount by the stored percent as-is. If
            ' SalesTaxPercent holds 0.08 and TaxableAmount is 200, Job Tax is 16, and with Total
            ' at 250 Job Total is 266. When no totals row matches, all of these are NULL.
            sSql.AppendLine("    , v.Total [Job Amount], v.TaxableAmount * v.SalesTaxPercent [Job Tax], v.TaxableAmount * v.SalesTaxPercent + v.Total [Job Total]")
            sSql.AppendLine("    , v.TaxableAmount [Job Taxable Amount], v.NonTaxableAmount [Job Non Taxable Amount], dbo.fnFormatYesNo(h.CMktgAllow) [Allow Marketing]")
            sSql.AppendLine("    , h.CMktgCampaign [Marketing Campaign], h.CompleteUser [Completed By], h.CompleteDate [Completed Date]")
            ' The dateadd/datediff pair moves CompleteDate back to day 0 while keeping its time of
            ' day, and adding the '1899-12-30' literal shifts that to the same time on 1899-12-30.
            ' A completion at 14:30 on any day therefore yields 1899-12-30 14:30.
            sSql.AppendLine("    , '1899-12-30' + dateadd(day, -datediff(day, 0, h.CompleteDate), h.CompleteDate) [Completed Time]")
            sSql.AppendLine("    , h.CompleteStart [Job Start Time], h.CompleteEnd [Job End Time]")
            sSql.AppendLine("    , Cast(Convert(varchar(50), h.ScheduledStart, 120) AS datetime) [Scheduled Start]")
            sSql.AppendLine("    , Cast(Convert(varchar(50), h.ScheduledEnd, 120) AS datetime) [Scheduled End]")
            ' The DECIMAL cast keeps the division by 60 from being integer division. A 90-minute
            ' schedule gives 1.5 rather than 1.
            sSql.AppendLine("    , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 [Scheduled Hours]")
            ' The scalar subquery must return at most one vwTimestampTotal row per job and event,
            ' or the query fails at run time. When it returns no row, Actual Hours is NULL.
            sSql.AppendLine("    , CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Actual Hours]")
            ' This repeats both expressions rather than reusing the aliases, which a SELECT list
            ' cannot reference. With 120 scheduled minutes and 90 recorded it gives 2 - 1.5 = 0.5,
            ' and it is NULL whenever either side is NULL.
            sSql.AppendLine("    , CAST(DATEDIFF(minute, h.ScheduledStart, h.ScheduledEnd) AS DECIMAL(18, 0)) / 60 - CAST((SELECT TotalMins FROM vwTimestampTotal WHERE (HistoryId = h.HistoryId) AND (TimestampEventId = 4)) AS DECIMAL(18, 0)) / 60 [Scheduled vs Actual Hours]")
            sSql.AppendLine("    , dbo.fnRecurToString(h.CompleteRecur) Recurring, h.CompleteRecurDesc [Recurring Description], h.CTargetPest [Target Pest], h.JobException [Job Exception], c1.CUDF1 [Customer User Definable Field 1]")
            sSql.AppendLine("    , c1.CUDF2 [Customer User Definable Field 2], c1.CUDF3 [Customer User Definable Field 3], c1.CUDF4 [Customer User Definable Field 4]")
            sSql.AppendLine("    , c1.CUDF5 [Customer User Definable Field 5], c1.CUDF6 [Customer User Definable Field 6], c1.CUDF7 [Customer User Definable Field 7]")
            sSql.AppendLine("    , c1.CUDF8 [Customer User Definable Field 8], c1.CUDF9 [Customer User Definable Field 9], c1.CUDF10 [Customer User Definable Field 10]")
            sSql.AppendLine("    , c1.CUDF11 [Customer User Definable Field 11], c1.CUDF12 [Customer User Definable Field 12], h.JUDF1 [Job User Definable Field 1]")
            sSql.AppendLine("    , h.JUDF2 [Job User Definable Field 2], h.JUDF3 [Job User Definable Field 3], h.JUDF4 [Job User Definable Field 4], h.JUDF5 [Job User Definable Field 5]")
            sSql.AppendLine("    , h.JUDF6 [Job User Definable Field 6], h.JUDF7 [Job User Definable Field 7], h.JUDF8 [Job User Definable Field 8], h.JUDF9 [Job User Definable Field 9]")
            sSql.AppendLine("    , h.JUDF10 [Job User Definable Field 10], h.JUDF11 [Job User Definable Field 11], h.JUDF12 [Job User Definable Field 12]")
            sSql.AppendLine("    , e.EUDF1 AS [Equipment User Definable Field 1], e.EUDF2 AS [Equipment User Definable Field 2]")
            sSql.AppendLine("    , e.EUDF3 AS [Equipment User Definable Field 3], e.EUDF4 AS [Equipment User Definable Field 4]")
            sSql.AppendLine("    , e.EUDF5 AS [Equipment User Definable Field 5], e.EUDF6 AS [Equipment User Definable Field 6]")
            sSql.AppendLine("    , e.EUDF7 AS [Equipment User Definable Field 7], e.EUDF8 AS [Equipment User Definable Field 8]")
            sSql.AppendLine("    , e.EUDF9 AS [Equipment User Definable Field 9], e.EUDF10 AS [Equipment User Definable Field 10]")
            sSql.AppendLine("    , e.EUDF11 AS [Equipment User Definable Field 11], e.EUDF12 AS [Equipment User Definable Field 12]")
            sSql.AppendLine("    , s.SEUDF1 AS [Serviced Equipment User Definable Field 1], s.SEUDF2 AS [Serviced Equipment User Definable Field 2]")
            sSql.AppendLine("    , s.SEUDF3 AS [Serviced Equipment User Definable Field 3], s.SEUDF4 AS [Serviced Equipment User Definable Field 4]")
            sSql.AppendLine("    , s.SEUDF5 AS [Serviced Equipment User Definable Field 5], s.SEUDF6 AS [Serviced Equipment User Definable Field 6]")
            sSql.AppendLine("    , s.SEUDF7 AS [Serviced Equipment User Definable Field 7], s.SEUDF8 AS [Serviced Equipment User Definable Field 8]")
            sSql.AppendLine("    , s.SEUDF9 AS [Serviced Equipment User Definable Field 9], s.SEUDF10 AS [Serviced Equipment User Definable Field 10]")
            sSql.AppendLine("    , s.SEUDF11 AS [Serviced Equipment User Definable Field 11], s.SEUDF12 AS [Serviced Equipment User Definable Field 12]")
            sSql.AppendLine("    , Cast(Convert(varchar(50), h.HistoryTimestamp, 120) AS datetime) [Create Date/Time], h.PostedBy [Posted By]")
            ' These three subqueries differ only in the event id and carry the same
            ' at-most-one-row requirement. A job with no matching row shows NULL for that column.
            sSql.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 4) [Production Time]")
            sSql.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 5) [Travel Time]")
            sSql.AppendLine("    , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 6) [Other Time]")
            ' The totals view is LEFT joined, so a history row without totals still appears, with
            ' every v column NULL.
            sSql.AppendLine("FROM tblHistory AS h LEFT OUTER JOIN")
            sSql.AppendLine("    vwGetHistoryItemTotals AS v ON h.HistoryId = v.HistoryId INNER JOIN")
            sSql.AppendLine("    tblCustomer AS c1 ON h.ParentId = c1.CustomerId INNER JOIN")
            ' The INNER joins to serviced equipment and equipment produce one row per
            ' serviced-equipment record. A job with no serviced equipment, or whose EquipmentId
            ' has no tblEquipment row, is left out of the view.
            sSql.AppendLine("    tblHistoryEquipmentServiced AS s ON h.HistoryId = s.HistoryId INNER JOIN")
            sSql.AppendLine("    tblEquipment AS e ON s.EquipmentId = e.Id LEFT OUTER JOIN")
            ' Type and group are LEFT joined, so equipment with no matching type or group still
            ' appears with NULL in those two columns.
            sSql.AppendLine("    tblSetupEquipmentType AS t ON e.ETypeId = t.Id LEFT OUTER JOIN")
            sSql.AppendLine("    vwEquipmentGroup AS g ON e.EGroupId = g.Id")
            ' Rows whose customer has Deleted set to anything other than 0 are excluded. A NULL
            ' Deleted also fails this test.
            sSql.AppendLine("WHERE c1.Deleted = 0")
        End If

        ' When the version check fails, the builder is still empty and an empty string is
        ' returned.
        Return sSql.ToString()
    End Function

End Class
