' Produces the T-SQL that recreates a reporting view with one row per printable, non-group item on
' an active job. It adds item details, item type, and scheduling, completion and waiting-list
' fields to the job and parent-customer columns. As with vwReportJobCommission, the constructor
' names the object and marks it as a view. Create_Table_Sql checks the version, calls the
' inherited Drop_Object, and returns the CREATE VIEW text, or an empty string below the threshold.
Imports System.Text

Public Class vwReportJobItems
    Inherits TableBase

    ''' <summary>
    ''' Gives TableBase the view name and both databases, then sets IsView after the base
    ''' constructor has run.
    ''' </summary>
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportJobItems", pSource, pTarget)
        IsView = True
    End Sub

    ''' <summary>
    ''' The threshold here is 1.0.202, later than the commission view's 1.0.198. A caller passing
    ''' '1.0.200' therefore gets SQL from vwReportJobCommission but an empty string from this
    ''' method. A version string that Version cannot parse throws an exception.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.202") Then
            ' Dropping happens only on the branch that returns SQL, and before the caller runs it,
            ' because CREATE VIEW cannot replace an existing object of the same name.
            Drop_Object()
            strSql.AppendLine("CREATE VIEW [dbo].[vwReportJobItems] AS")
            ' As in the commission view, tblCustomer is the job and tblCustomer_1 is its parent
            ' via ParentId. Customer Name, Customer Notes and the CUDF columns are read from the
            ' parent; the rest of the customer columns come from the job.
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
            ' Item columns come straight from tblJobItem, so each output row describes one job
            ' item. Unlike the commission view, no tax or totals are computed here.
            strSql.AppendLine("                      tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], tblJobItem.JItemRef AS Item, ")
            strSql.AppendLine("                      tblJobItem.JItemDesc AS [Item Description], tblJobItem.JItemQuantity AS [Item Quantity], tblJobItem.JItemCost AS [Unit Cost], tblJobItem.JItemTotalCost AS [Total Cost], tblJobItem.JItemRate AS [Item Rate], tblJobItem.JItemAmount AS [Item Amount], ")
            ' Item Type depends on the LEFT JOIN to tblItemList by full name. An item reference
            ' with no list entry passes a NULL ListType into fnItemTypeToString.
            strSql.AppendLine("                      tblJobItem.JItemSalesTaxCode AS [Item Tax Code], tblJobItem.JItemClass AS [Item Class], tblJobItem.JItemSite AS [Item Site], tblJobItem.JItemBin AS [Item Bin], dbo.fnItemTypeToString(tblItemList.ListType) AS [Item Type], ")
            ' tblUser here is the scheduled employee via SchedUserId, while tblUser_1 in Completed
            ' By is the user from CompletedBy. Both are LEFT JOINs, so unassigned jobs keep their
            ' rows with NULL initials.
            strSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], tblUser.UInitial AS [Scheduled Employee], ")
            strSql.AppendLine("                      tblCustomer.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(tblCustomer.SchedStart) AS [Scheduled Start Time], ")
            strSql.AppendLine("                      dbo.fnFormatTimeToDateTime(tblCustomer.SchedEnd) AS [Scheduled End Time], ")
            strSql.AppendLine("                      tblUser_1.UInitial AS [Completed By], tblCustomer.CompletedDate AS [Completed Date], ")
            strSql.AppendLine("                      tblSetupSchedulerColor.ColorKey AS Category, dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, ")
            strSql.AppendLine("                      tblCustomer.SchedRecurDesc AS [Recurring Description], dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], ")
            strSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, tblCustomer.CTargetPest AS [Target Pest], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], ")
            strSql.AppendLine("                      tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
            strSql.AppendLine("                      tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], ")
            strSql.AppendLine("                      tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], ")
            strSql.AppendLine("                      tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], ")
            strSql.AppendLine("                      tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], ")
            strSql.AppendLine("                      tblJobItem.JItemUDF1 AS [Job Item User Definable Field 1], tblJobItem.JItemUDF2 AS [Job Item User Definable Field 2], ")
            strSql.AppendLine("                      tblJobItem.JItemUDF3 AS [Job Item User Definable Field 3], tblJobItem.JItemUDF4 AS [Job Item User Definable Field 4], ")
            strSql.AppendLine("                      tblJobItem.JItemUDF5 AS [Job Item User Definable Field 5], tblJobItem.JItemUDF6 AS [Job Item User Definable Field 6], ")
            strSql.AppendLine("                      tblJobItem.JItemUDF7 AS [Job Item User Definable Field 7], tblJobItem.JItemUDF8 AS [Job Item User Definable Field 8], ")
            strSql.AppendLine("                      tblJobItem.JItemUDF9 AS [Job Item User Definable Field 9], tblJobItem.JItemUDF10 AS [Job Item User Definable Field 10], ")
            strSql.AppendLine("                      tblJobItem.JItemUDF11 AS [Job Item User Definable Field 11], tblJobItem.JItemUDF12 AS [Job Item User Definable Field 12], ")
            ' The waiting-list flag goes through fnFormatYesNo like the other flags; the date
            ' added is passed through unformatted.
            strSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListDateAdded AS [Added to Waiting List],")
            ' Convert style 120 drops fractional seconds, so the cast back yields a datetime
            ' truncated to whole seconds; for example, 10:15:30.997 becomes 10:15:30.
            strSql.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
            ' The FROM starts at the job row. The INNER JOIN to tblJobItem drops jobs with no
            ' items and produces one row per item. The INNER JOIN to the parent drops jobs whose
            ' ParentId matches no customer. Every other join is LEFT OUTER, so missing tax,
            ' marketing, color, user or item-list entries leave NULL columns.
            strSql.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
            strSql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
            strSql.AppendLine("                      tblJobItem ON tblCustomer.CustomerId = tblJobItem.CustomerId INNER JOIN")
            strSql.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId LEFT OUTER JOIN")
            strSql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
            strSql.AppendLine("                      tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue LEFT OUTER JOIN")
            strSql.AppendLine("                      tblUser ON tblCustomer.SchedUserId = tblUser.UserId LEFT OUTER JOIN")
            strSql.AppendLine("                      tblUser AS tblUser_1 ON tblCustomer.CompletedBy = tblUser_1.UserId LEFT OUTER JOIN")
            ' If several tblItemList rows share the same FullName, the matching job item is
            ' repeated once per match.
            strSql.AppendLine("                      tblItemList ON tblJobItem.JItemRef = tblItemList.FullName")
            ' Only items whose JItemPrintOnWO equals -1 pass, and only on non-deleted jobs with
            ' RecordType 2 and a non-deleted parent.
            strSql.AppendLine("WHERE     (tblJobItem.JItemPrintOnWO = - 1) And (tblCustomer.RecordType = 2) And (tblCustomer.Deleted = 0) And (tblCustomer_1.Deleted = 0) And (")
            ' AND binds tighter than OR, so the bracket reads (GroupType NULL and color ok) or
            ' (GroupType not 'Group' and color ok). The NULL branch is needed because NULL <>
            ' 'Group' is unknown, not true. A NULL group type passes through the first branch,
            ' 'Group' fails both, and any other text passes the second. The color test repeated in
            ' each branch removes jobs matched to a color of another type.
            strSql.AppendLine("                      (tblJobItem.JItemGroupType Is NULL) And (tblSetupSchedulerColor.ColorType = 0 Or tblSetupSchedulerColor.ColorType Is NULL) Or ")
            strSql.AppendLine("                      (tblJobItem.JItemGroupType <> 'Group') AND (tblSetupSchedulerColor.ColorType = 0 OR tblSetupSchedulerColor.ColorType IS NULL))")


        End If

        ' Returns an empty string when the version is below 1.0.202, and in that case no drop was
        ' attempted.
        Return strSql.ToString
    End Function


End Class
