''' <summary>
''' Generates the SQL that creates a reporting view with one row per history item, joining each item
''' to its history header, its customer and, where they exist, a matching item-list entry and sales
''' tax row. The constructor hands the view name and both databases to TableBase and sets IsView.
''' Create_Table_Sql checks the version string, calls Drop_Object, builds the CREATE VIEW text and
''' returns it for the caller to run. Columns get bracketed display aliases, some pass through dbo
''' formatting functions, and three time totals come from correlated subqueries on vwTimestampTotal.
''' </summary>
Public Class vwReportHistoryItems
    Inherits TableBase

    ''' <summary>
    ''' The name given to the base constructor is the same as the one in the CREATE VIEW text below,
    ''' so a rename has to change both.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportHistoryItems", pSource, pTarget)
        IsView = True

    End Sub

    ''' <summary>
    ''' Only builds and returns the statement and does not execute it. pCheckVerision must parse as
    ''' a System.Version with two to four numeric parts, or the Version constructor throws before
    ''' anything else happens.
    ''' </summary>
    Public Overloads Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sSql As New System.Text.StringBuilder

        ' System.Version compares part by part as numbers, not as text. "1.0.200" passes. "1.0.99"
        ' fails because 99 is less than 198, even though a string comparison would put "9" after
        ' "1". "1.0" also fails, because its missing build part counts as -1.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.198") Then
            ' Drop_Object is reached only when the version check passes and runs before the text
            ' is built. For a lower version nothing here touches the database, and the builder
            ' stays empty.
            Drop_Object()
            sSql.AppendLine("CREATE VIEW [dbo].[vwReportHistoryItems] AS")
            sSql.AppendLine("SELECT   c.CName AS [Customer Name], ")
            sSql.AppendLine("			h.CName AS [Job Name], ")
            sSql.AppendLine("			h.CClass AS Class, ")
            sSql.AppendLine("			h.CCompanyName AS Company, ")
            sSql.AppendLine("			h.CSalutation AS Salutation, ")
            sSql.AppendLine("			h.CFirstName AS [First Name], ")
            sSql.AppendLine("			h.CMiddleName AS [Middle Name], ")
            sSql.AppendLine("			h.CLastName AS [Last Name], ")
            sSql.AppendLine("			h.CBAddr1 AS [Bill Address 1], ")
            sSql.AppendLine("			h.CBAddr2 AS [Bill Address 2], ")
            sSql.AppendLine("			h.CBAddr3 AS [Bill Address 3], ")
            sSql.AppendLine("			h.CBAddr4 AS [Bill Address 4], ")
            ' The combined city/state/zip column is computed by the dbo function. The three raw
            ' parts are still exposed as separate columns after it, so report layouts can use
            ' either form.
            sSql.AppendLine("			dbo.fnFormatCityStateZip(h.CBCity, h.CBState, h.CBPostalCode) AS [Bill Address City State Zip], ")
            sSql.AppendLine("			h.CBCity AS [Bill City], ")
            sSql.AppendLine("			h.CBState AS [Bill State], ")
            sSql.AppendLine("			h.CBPostalCode AS [Bill Zip Code], ")
            sSql.AppendLine("			h.CBCountry AS [Bill Country], ")
            sSql.AppendLine("			h.CSAddr1 AS [Service Address 1], ")
            sSql.AppendLine("			h.CSAddr2 AS [Service Address 2], ")
            sSql.AppendLine("			h.CSAddr3 AS [Service Address 3], ")
            sSql.AppendLine("			h.CSAddr4 AS [Service Address 4], ")
            sSql.AppendLine("			dbo.fnFormatCityStateZip(h.CSCity, h.CSState, h.CSPostalCode) AS [Service Address City State Zip], ")
            sSql.AppendLine("			h.CSCity AS [Service City], ")
            sSql.AppendLine("			h.CSState AS [Service State], ")
            sSql.AppendLine("			h.CSPostalCode AS [Service Zip Code], ")
            sSql.AppendLine("			h.CSCountry AS [Service Country], ")
            sSql.AppendLine("			h.CPhone AS Phone, ")
            sSql.AppendLine("			h.CAltPhone AS [Alternate Phone], ")
            ' SMS number, SMS opt-in, balance and the customer user fields are read from
            ' tblCustomer (c). Most other contact and job columns come from the tblHistory row
            ' (h).
            sSql.AppendLine("			c.SMSNumber AS [SMS Number], ")
            sSql.AppendLine("			dbo.fnFormatYesNo(c.SMSOptedIn) AS [SMS Opted In], ")
            sSql.AppendLine("			h.CFax AS Fax, ")
            sSql.AppendLine("			h.CEMail AS [Billing E-Mail], ")
            sSql.AppendLine("			h.CSEMail AS [Service E-Mail], ")
            sSql.AppendLine("			h.CContact AS Contact, ")
            sSql.AppendLine("			h.CAltContact AS [Alternate Contact], ")
            sSql.AppendLine("			h.CTypeRef AS Type, ")
            sSql.AppendLine("			h.CTermsRef AS Terms, ")
            sSql.AppendLine("			h.CSalesRepRef AS [Sales Rep], ")
            sSql.AppendLine("			c.COpenBalance AS Balance, ")
            sSql.AppendLine("			h.CSalesTaxCodeRef AS [Sales Tax Code], ")
            sSql.AppendLine("			h.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            ' t is a LEFT OUTER JOIN, so Sales Tax Percent is NULL when no tblSalesTax row has a
            ' matching CItemSalesTaxRef. The item row is still returned.
            sSql.AppendLine("			t.CItemSalesTaxPercent AS [Sales Tax Percent], ")
            sSql.AppendLine("			h.CPriceLevel AS [Price Level], ")
            sSql.AppendLine("			h.CLocation AS Location, ")
            sSql.AppendLine("			h.CMapCode AS [Map Code], ")
            sSql.AppendLine("			h.CResaleNumber AS [Resale Number], ")
            sSql.AppendLine("			h.CAccountNumber AS [Account Number], ")
            sSql.AppendLine("			h.CCreditLimit AS [Credit Limit], ")
            sSql.AppendLine("			h.CNote AS [Customer Notes], ")
            sSql.AppendLine("			dbo.fnJobStatusToString(h.CJobStatus) AS [Job Status], ")
            sSql.AppendLine("			h.CJobStartDate AS [Job Start Date], ")
            sSql.AppendLine("			h.CJobProjEndDate AS [Job Projected End Date], ")
            sSql.AppendLine("			h.CJobEndDate AS [Job End Date], ")
            sSql.AppendLine("			h.CJobPO AS [Internal PO], ")
            sSql.AppendLine("			h.CJobCustPO AS [Customer PO], ")
            sSql.AppendLine("			h.CJobDesc AS [Job Description], ")
            sSql.AppendLine("			h.CJobTypeRef AS [Job Type], ")
            sSql.AppendLine("			h.CJobInvoice AS [Invoice Number], ")
            sSql.AppendLine("			h.CJobInstructions AS [Job Instructions], ")
            ' The item columns come from tblHistoryItem (i). This is the driving table, which is
            ' why the view has one row per item rather than one per history record.
            sSql.AppendLine("			i.JItemRef AS Item, ")
            sSql.AppendLine("			i.JItemDesc AS [Item Description], ")
            sSql.AppendLine("			i.JItemQuantity AS [Item Quantity], ")
            sSql.AppendLine("			i.JItemCost AS [Unit Cost], ")
            sSql.AppendLine("			i.JItemTotalCost AS [Total Cost], ")
            sSql.AppendLine("			i.JItemRate AS [Item Rate], ")
            sSql.AppendLine("			i.JItemAmount AS [Item Amount], ")
            sSql.AppendLine("			i.JItemSalesTaxCode AS [Item Tax Code], ")
            sSql.AppendLine("			i.JItemClass AS [Item Class], ")
            sSql.AppendLine("			i.JItemSite AS [Item Site], ")
            sSql.AppendLine("			i.JItemBin AS [Item Bin], ")
            ' l is a LEFT OUTER JOIN on the item's full name. When no tblItemList row matches,
            ' l.ListType is NULL going into fnItemTypeToString, and the row is still kept.
            sSql.AppendLine("			dbo.fnItemTypeToString(l.ListType) AS [Item Type],")
            sSql.AppendLine("			dbo.fnFormatYesNo(h.CMktgAllow) AS [Allow Marketing], ")
            sSql.AppendLine("			h.CMktgCampaign AS [Marketing Campaign], ")
            sSql.AppendLine("			h.CompleteUser AS [Completed By], ")
            sSql.AppendLine("			h.CompleteDate AS [Completed Date], ")
            sSql.AppendLine("			h.CompleteStart AS [Job Start Time], ")
            sSql.AppendLine("			h.CompleteEnd AS [Job End Time], ")
            ' Convert style 120 writes the value as yyyy-mm-dd hh:mi:ss with no fraction of a
            ' second, and the Cast turns that text back into datetime. A time of 08:15:30.457
            ' therefore comes out as 08:15:30.000.
            sSql.AppendLine("         Cast(Convert(varchar(50), h.ScheduledStart, 120) AS datetime) [Scheduled Start], ")
            sSql.AppendLine("         Cast(Convert(varchar(50), h.ScheduledEnd, 120) AS datetime) [Scheduled End], ")
            sSql.AppendLine("			dbo.fnRecurToString(h.CompleteRecur) AS Recurring, ")
            sSql.AppendLine("			h.CompleteRecurDesc AS [Recurring Description], ")
            sSql.AppendLine("			h.CTargetPest AS [Target Pest], ")
            sSql.AppendLine("			h.JobException AS [Job Exception], ")
            sSql.AppendLine("			c.CUDF1 AS [Customer User Definable Field 1], ")
            sSql.AppendLine("			c.CUDF2 AS [Customer User Definable Field 2], ")
            sSql.AppendLine("			c.CUDF3 AS [Customer User Definable Field 3], ")
            sSql.AppendLine("			c.CUDF4 AS [Customer User Definable Field 4], ")
            sSql.AppendLine("			c.CUDF5 AS [Customer User Definable Field 5], ")
            sSql.AppendLine("			c.CUDF6 AS [Customer User Definable Field 6], ")
            sSql.AppendLine("			c.CUDF7 AS [Customer User Definable Field 7], ")
            sSql.AppendLine("			c.CUDF8 AS [Customer User Definable Field 8], ")
            sSql.AppendLine("			c.CUDF9 AS [Customer User Definable Field 9], ")
            sSql.AppendLine("			c.CUDF10 AS [Customer User Definable Field 10], ")
            sSql.AppendLine("			c.CUDF11 AS [Customer User Definable Field 11], ")
            sSql.AppendLine("			c.CUDF12 AS [Customer User Definable Field 12], ")
            sSql.AppendLine("			h.JUDF1 AS [Job User Definable Field 1], ")
            sSql.AppendLine("			h.JUDF2 AS [Job User Definable Field 2], ")
            sSql.AppendLine("			h.JUDF3 AS [Job User Definable Field 3], ")
            sSql.AppendLine("			h.JUDF4 AS [Job User Definable Field 4], ")
            sSql.AppendLine("			h.JUDF5 AS [Job User Definable Field 5], ")
            sSql.AppendLine("			h.JUDF6 AS [Job User Definable Field 6], ")
            sSql.AppendLine("			h.JUDF7 AS [Job User Definable Field 7], ")
            sSql.AppendLine("			h.JUDF8 AS [Job User Definable Field 8], ")
            sSql.AppendLine("			h.JUDF9 AS [Job User Definable Field 9], ")
            sSql.AppendLine("			h.JUDF10 AS [Job User Definable Field 10], ")
            sSql.AppendLine("			h.JUDF11 AS [Job User Definable Field 11], ")
            sSql.AppendLine("			h.JUDF12 AS [Job User Definable Field 12], ")
            sSql.AppendLine("			i.JItemUDF1 AS [Job Item User Definable Field 1], ")
            sSql.AppendLine("			i.JItemUDF2 AS [Job Item User Definable Field 2], ")
            sSql.AppendLine("			i.JItemUDF3 AS [Job Item User Definable Field 3], ")
            sSql.AppendLine("			i.JItemUDF4 AS [Job Item User Definable Field 4], ")
            sSql.AppendLine("			i.JItemUDF5 AS [Job Item User Definable Field 5], ")
            sSql.AppendLine("			i.JItemUDF6 AS [Job Item User Definable Field 6], ")
            sSql.AppendLine("			i.JItemUDF7 AS [Job Item User Definable Field 7], ")
            sSql.AppendLine("			i.JItemUDF8 AS [Job Item User Definable Field 8], ")
            sSql.AppendLine("			i.JItemUDF9 AS [Job Item User Definable Field 9], ")
            sSql.AppendLine("			i.JItemUDF10 AS [Job Item User Definable Field 10], ")
            sSql.AppendLine("			i.JItemUDF11 AS [Job Item User Definable Field 11], ")
            sSql.AppendLine("			i.JItemUDF12 AS [Job Item User Definable Field 12], ")
            ' Uses the same style-120 round trip as the scheduled times, so the creation timestamp
            ' loses its milliseconds.
            sSql.AppendLine("			Cast(Convert(varchar(50), h.HistoryTimestamp, 120) AS datetime) AS [Create Date/Time], ")
            ' This line has no trailing comma because each of the following subquery lines begins
            ' with its own comma. A column added after Posted By needs a leading comma to match.
            sSql.AppendLine("			h.PostedBy AS [Posted By]")
            ' Each subquery is evaluated per history row and returns NULL when vwTimestampTotal
            ' has no row for that HistoryId and event id. It must yield at most one row, or SQL
            ' Server raises an error when the view is read.
            sSql.AppendLine("			, (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 4) [Production Time]")
            sSql.AppendLine("         , (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 5) [Travel Time]")
            sSql.AppendLine("			, (select TotalString from vwTimestampTotal where HistoryId = h.HistoryId And TimeStampEventId = 6) [Other Time]")
            ' Because of the two INNER JOINs, items whose HistoryId has no tblHistory row are
            ' dropped, and so are items whose history ParentId has no tblCustomer row. The two
            ' LEFT OUTER JOINs below never remove rows.
            sSql.AppendLine("FROM     tblHistoryItem As i INNER JOIN")
            sSql.AppendLine("         tblHistory As h On i.HistoryId = h.HistoryId INNER JOIN")
            sSql.AppendLine("         tblCustomer As c On h.ParentId = c.CustomerId LEFT OUTER JOIN")
            sSql.AppendLine("         tblItemList As l On i.JItemRef = l.FullName LEFT OUTER JOIN")
            sSql.AppendLine("         tblSalesTax As t On h.CItemSalesTaxRef = t.CItemSalesTaxRef")
            ' The explicit IS NULL test is needed because NULL <> N'Group' is unknown, and WHERE
            ' would discard those rows. With the test, ungrouped items stay and only items typed
            ' 'Group' are excluded, along with every item of a deleted customer.
            sSql.AppendLine("WHERE    (c.Deleted = 0) And ((i.JItemGroupType Is NULL) Or")
            sSql.AppendLine("         (i.JItemGroupType <> N'Group'))")
        End If

        ' When the version check failed, this returns the empty builder's text, and no drop has
        ' been attempted.
        Return sSql.ToString

    End Function

End Class
