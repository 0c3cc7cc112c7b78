''' <summary>
''' Builds the SQL text for three reporting views, each flattening one child customer row into a
''' single wide row with spaced display column names: child rows of RecordType 11, child rows of
''' RecordType 12, and the printable items of RecordType 12 rows. Each class passes its view name
''' and both databases to TableBase, marks itself as a view, and overrides Create_Table_Sql to
''' compare the supplied version string with a fixed threshold. At or above the threshold it calls
''' Drop_Object and returns a CREATE VIEW statement. Below the threshold it returns an empty string
''' and does not call Drop_Object. In all three views the child joins its parent through ParentId =
''' CustomerId with an inner join, and lookup tables are left-joined, so a missing lookup yields
''' NULL columns instead of dropping the row.
''' </summary>
Public Class vwReportProspectLocations
    Inherits TableBase
    ''' <summary>
    ''' The base constructor receives the view name and both databases; this constructor only
    ''' forwards the parameters.
    ''' </summary>
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportProspectLocations", pSource, pTarget)
        ' Set after MyBase.New returns, so any code in the TableBase constructor still sees IsView
        ' at its earlier value; the instance counts as a view only from here on.
        IsView = True
    End Sub
    ''' <summary>
    ''' Returns the full CREATE VIEW text when pCheckVerision is at least 1.0.198, and an empty
    ''' string otherwise. pCheckVerision must parse as System.Version; text such as "abc", or a
    ''' null, makes the Version constructor throw before anything is dropped.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        If (New Version(pCheckVerision) >= New Version("1.0.198")) Then
            ' Called only on the passing branch and before the statement is built, so merely
            ' asking for the SQL causes the drop; a caller that only wants the text still triggers
            ' it.
            Drop_Object()
            ' CREATE VIEW starts the text because SQL Server requires it to be the only statement
            ' in its batch, so nothing may be prepended to this builder.
            b.AppendLine("CREATE VIEW [dbo].[vwReportProspectLocations] AS")
            ' tblCustomer is the child row and tblCustomer_1 is the same table aliased as its
            ' parent. Name, notes and user fields taken from tblCustomer_1 describe the parent;
            ' everything else describes the child. fnFormatYesNo and fnFormatCityStateZip must
            ' already exist in dbo when this statement runs, or CREATE VIEW fails.
            b.AppendLine("SELECT     tblCustomer_1.CName AS [Prospect Name], tblCustomer.CName AS [Location Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, ")
            b.AppendLine("                      tblCustomer.CClass AS Class, tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
            b.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
            b.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
            b.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
            b.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            b.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
            b.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
            b.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
            b.AppendLine("                      tblCustomer.CLatitude AS [Latitude], tblCustomer.CLongitude AS [Longitude], ")
            b.AppendLine("                      tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            b.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
            b.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
            b.AppendLine("                      tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            ' Comes from the left-joined tblSalesTax, so it is NULL when the child's
            ' CItemSalesTaxRef has no match there.
            b.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
            b.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
            ' Notes are read from both aliases, so a report can show the parent's text and the
            ' child's text side by side.
            b.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Prospect Notes], tblCustomer.CNote AS [Location Notes], tblCustomer.CStatus AS [Prospect Status], ")
            b.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.Converted) AS [Converted to Location], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], ")
            ' NULL when MarketingId matches no tblMarketing row, because that join is a left outer
            ' join.
            b.AppendLine("                      tblMarketing.MCampaign AS [Marketing Campaign], tblCustomer.CAlertMessage AS [Alert Message], tblCustomer_1.CUDF1 AS [Prospect User Definable Field 1], ")
            b.AppendLine("                      tblCustomer_1.CUDF2 AS [Prospect User Definable Field 2], tblCustomer_1.CUDF3 AS [Prospect User Definable Field 3], ")
            b.AppendLine("                      tblCustomer_1.CUDF4 AS [Prospect User Definable Field 4], tblCustomer_1.CUDF5 AS [Prospect User Definable Field 5], ")
            b.AppendLine("                      tblCustomer_1.CUDF6 AS [Prospect User Definable Field 6], tblCustomer_1.CUDF7 AS [Prospect User Definable Field 7], ")
            b.AppendLine("                      tblCustomer_1.CUDF8 AS [Prospect User Definable Field 8], tblCustomer_1.CUDF9 AS [Prospect User Definable Field 9], ")
            b.AppendLine("                      tblCustomer_1.CUDF10 AS [Prospect User Definable Field 10], tblCustomer_1.CUDF11 AS [Prospect User Definable Field 11], ")
            b.AppendLine("                      tblCustomer_1.CUDF12 AS [Prospect User Definable Field 12], ")
            b.AppendLine("                      tblCustomer.CUDF1 AS [Location User Definable Field 1], tblCustomer.CUDF2 AS [Location User Definable Field 2], ")
            b.AppendLine("                      tblCustomer.CUDF3 AS [Location User Definable Field 3], tblCustomer.CUDF4 AS [Location User Definable Field 4], ")
            b.AppendLine("                      tblCustomer.CUDF5 AS [Location User Definable Field 5], tblCustomer.CUDF6 AS [Location User Definable Field 6], ")
            b.AppendLine("                      tblCustomer.CUDF7 AS [Location User Definable Field 7], tblCustomer.CUDF8 AS [Location User Definable Field 8], ")
            b.AppendLine("                      tblCustomer.CUDF9 AS [Location User Definable Field 9], tblCustomer.CUDF10 AS [Location User Definable Field 10], ")
            b.AppendLine("                      tblCustomer.CUDF11 AS [Location User Definable Field 11], tblCustomer.CUDF12 AS [Location User Definable Field 12], ")
            ' Style 120 renders the datetime as yyyy-mm-dd hh:mi:ss, and casting that text back to
            ' datetime drops fractional seconds. A value stored with milliseconds is therefore
            ' reported to the whole second.
            b.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
            b.AppendLine("FROM         tblCustomer INNER JOIN")
            ' This inner join on the self-alias drops any child whose ParentId matches no
            ' CustomerId, and that includes a NULL ParentId.
            b.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId LEFT OUTER JOIN")
            ' A child row appears once per matching tblSalesTax row, so the output keeps one row
            ' per child only while CItemSalesTaxRef is unique in that table. The same holds for
            ' MarketingId in the next join.
            b.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef LEFT OUTER JOIN")
            b.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId")
            ' The child and its parent must both have Deleted = 0, so a live child under a deleted
            ' parent is hidden. Only RecordType 11 rows are listed.
            b.AppendLine("WHERE     (tblCustomer.RecordType = 11) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0)")
        End If
        ' Empty when the version check failed, since nothing was appended.
        Return b.ToString
    End Function
End Class 'vwReportProspectLocations

''' <summary>
''' Follows the same construction and version-gating pattern as vwReportProspectLocations, but lists
''' RecordType 12 rows and adds job, schedule, time and totals columns.
''' </summary>
Public Class vwReportProspectJobs
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportProspectJobs", pSource, pTarget)
        IsView = True
    End Sub
    ''' <summary>
    ''' The threshold here is 1.0.200. A check version of 1.0.199 therefore builds the other two
    ''' views in this file but returns an empty string for this one.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        If (New Version(pCheckVerision) >= New Version("1.0.200")) Then
            ' As in the location view, the drop happens here before the text is returned, whether
            ' or not the caller goes on to run that text.
            Drop_Object()
            b.AppendLine("CREATE VIEW [dbo].[vwReportProspectJobs] AS")
            ' Uses the same parent/child aliasing as the location view. Besides the dbo functions
            ' used there, this statement also needs fnJobStatusToString, fnFormatTimeToDateTime
            ' and fnRecurToString, plus the views vwJobTotals, vwProspectJobConvertedDate and
            ' vwTimestampTotal, to exist when it runs.
            b.AppendLine("SELECT     tblCustomer_1.CName AS [Prospect Name], tblCustomer.CName AS [Job Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
            b.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
            b.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
            b.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
            b.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
            b.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            b.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
            b.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
            b.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
            b.AppendLine("                      tblCustomer.CLatitude AS [Latitude], tblCustomer.CLongitude AS [Longitude], ")
            b.AppendLine("                      tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            b.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
            b.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
            b.AppendLine("                      tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            b.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
            b.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
            b.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Prospect Notes], dbo.fnJobStatusToString(tblCustomer.CJobStatus) AS [Job Status], ")
            b.AppendLine("                      tblCustomer.CJobStartDate AS [Job Start Date], tblCustomer.CJobProjEndDate AS [Job Projected End Date], tblCustomer.CJobEndDate AS [Job End Date], ")
            b.AppendLine("                      tblCustomer.CJobPO AS [Internal PO], tblCustomer.CJobCustPO AS [Customer PO], tblCustomer.CJobDesc AS [Job Description], tblCustomer.CJobTypeRef AS [Job Type], ")
            ' Job Amount is vwJobTotals.Total. When the job has no vwJobTotals row for its
            ' CustomerId, the left join leaves it NULL.
            b.AppendLine("                      tblCustomer.CJobInvoice AS [Invoice Number], tblCustomer.CJobInstructions AS [Job Instructions], tblCustomer.raldaViaNote AS [raldaVia Notes], vwJobTotals.Total AS [Job Amount], ")
            ' COALESCE turns a missing tax rate into 0, so a job with no tblSalesTax match shows a
            ' tax of 0 rather than NULL. The product is not rescaled: a taxable amount of 200 with
            ' a stored rate of 0.05 gives 10.
            b.AppendLine("                      vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) AS [Job Tax], ")
            ' Adds the same tax to Total; continuing the example, a Total of 300 gives 310. When
            ' the job has no vwJobTotals row, TaxableAmount is NULL, so both tax and total come
            ' out NULL despite the COALESCE.
            b.AppendLine("                      vwJobTotals.TaxableAmount * COALESCE(tblSalesTax.CItemSalesTaxPercent, 0) + vwJobTotals.Total AS [Job Total], ")
            b.AppendLine("                      vwJobTotals.TaxableAmount AS [Job Taxable Amount], vwJobTotals.NonTaxableAmount AS [Job Non Taxable Amount], ")
            b.AppendLine("                      tblCustomer.CStatus AS [Prospect Status], dbo.fnFormatYesNo(tblCustomer.Converted) AS [Converted to Job], ")
            ' Both columns come from a left-joined view, so they are NULL for any job that view
            ' does not list.
            b.AppendLine("                      vwProspectJobConvertedDate.ConvertedDateTime AS [Converted Date/Time], vwProspectJobConvertedDate.DaysUntilConverted AS [Days Until Converted], ")
            b.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], ")
            b.AppendLine("                      tblUser.UInitial AS [Scheduled Employee], tblCustomer.SchedDate AS [Scheduled Date], ")
            b.AppendLine("                      dbo.fnFormatTimeToDateTime(tblCustomer.SchedStart) AS [Scheduled Start Time], dbo.fnFormatTimeToDateTime(tblCustomer.SchedEnd) AS [Scheduled End Time], ")
            ' The difference is cast to DECIMAL before dividing, which avoids integer division.
            ' SchedStart 480 and SchedEnd 570 give 90 / 60 = 1.5 instead of 1. A NULL start or end
            ' makes the hours NULL.
            b.AppendLine("                      CAST(tblCustomer.SchedEnd - tblCustomer.SchedStart AS DECIMAL(18, 2)) / 60 AS [Scheduled Hours], tblSetupSchedulerColor.ColorKey AS Category, dbo.fnRecurToString(tblCustomer.SchedRecur) AS Recurring, ")
            b.AppendLine("                      tblCustomer.SchedRecurDesc AS [Recurring Description], dbo.fnFormatYesNo(tblCustomer.SchedCallAhead) AS [Call Ahead], ")
            b.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.SchedConfirmed) AS Confirmed, dbo.fnFormatYesNo(tblCustomer.SchedWaitingList) AS [Waiting List], tblCustomer.SchedWaitingListDateAdded AS [Added to Waiting List], ")
            b.AppendLine("                      tblCustomer.SchedWaitingListInst AS [Waiting List Instruction], tblCustomer.TmTravelStart AS [Travel Start], tblCustomer.TmTravelEnd AS [Travel End], ")
            b.AppendLine("                      tblCustomer.TmTravelDesc AS [Travel Desc], tblCustomer.TmJobStart AS [Job Start], tblCustomer.TmJobEnd AS [Job End], tblCustomer.TmJobDesc AS [Job Desc], ")
            b.AppendLine("                      tblCustomer.TmOtherStart AS [Other Start], tblCustomer.TmOtherEnd AS [Other End], tblCustomer.TmOtherDesc AS [Other Desc], ")
            ' Job Exception is NULL when JobExceptionId matches no tblSetupJobException.Id.
            b.AppendLine("                      tblCustomer.CTargetPest AS [Target Pest], tblCustomer.CAlertMessage AS [Alert Message], tblSetupJobException.JobException AS [Job Exception], tblCustomer_1.CUDF1 AS [Prospect User Definable Field 1], tblCustomer_1.CUDF2 AS [Prospect User Definable Field 2], ")
            b.AppendLine("                      tblCustomer_1.CUDF3 AS [Prospect User Definable Field 3], tblCustomer_1.CUDF4 AS [Prospect User Definable Field 4], ")
            b.AppendLine("                      tblCustomer_1.CUDF5 AS [Prospect User Definable Field 5], tblCustomer_1.CUDF6 AS [Prospect User Definable Field 6], ")
            b.AppendLine("                      tblCustomer_1.CUDF7 AS [Prospect User Definable Field 7], tblCustomer_1.CUDF8 AS [Prospect User Definable Field 8], ")
            b.AppendLine("                      tblCustomer_1.CUDF9 AS [Prospect User Definable Field 9], tblCustomer_1.CUDF10 AS [Prospect User Definable Field 10], ")
            b.AppendLine("                      tblCustomer_1.CUDF11 AS [Prospect User Definable Field 11], tblCustomer_1.CUDF12 AS [Prospect User Definable Field 12], ")
            b.AppendLine("                      tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], tblCustomer.JUDF3 AS [Job User Definable Field 3], ")
            b.AppendLine("                      tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], tblCustomer.JUDF6 AS [Job User Definable Field 6], ")
            b.AppendLine("                      tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], tblCustomer.JUDF9 AS [Job User Definable Field 9], ")
            b.AppendLine("                      tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], tblCustomer.JUDF12 AS [Job User Definable Field 12], ")
            b.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
            ' Each scalar subquery must return at most one row for the CustomerId and event id, or
            ' SQL Server raises an error when the view is queried. When no row matches, the column
            ' is NULL. Event ids 4, 5 and 6 select the three separate totals.
            b.AppendLine("                      , (select TotalString from vwTimestampTotal where CustomerId = tblCustomer.CustomerId And TimeStampEventId = 4) [Production Time]")
            b.AppendLine("                      , (select TotalString from vwTimestampTotal where CustomerId = tblCustomer.CustomerId And TimeStampEventId = 5) [Travel Time]")
            b.AppendLine("                      , (select TotalString from vwTimestampTotal where CustomerId = tblCustomer.CustomerId And TimeStampEventId = 6) [Other Time]")
            b.AppendLine("FROM         tblCustomer INNER JOIN")
            b.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId LEFT OUTER JOIN")
            ' Every join after the parent is a left outer join, so a job keeps its row when any of
            ' these lookups is missing, subject to the color test in the WHERE clause.
            b.AppendLine("                      tblSetupJobException ON tblCustomer.JobExceptionId = tblSetupJobException.Id LEFT OUTER JOIN")
            b.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef LEFT OUTER JOIN")
            b.AppendLine("                      vwJobTotals ON tblCustomer.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN")
            b.AppendLine("                      vwProspectJobConvertedDate ON tblCustomer.CustomerId = vwProspectJobConvertedDate.CustomerId LEFT OUTER JOIN")
            b.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
            ' This join can match several tblSetupSchedulerColor rows for one SchedColor; the
            ' WHERE clause then keeps only those with ColorType 0.
            b.AppendLine("                      tblSetupSchedulerColor ON tblCustomer.SchedColor = tblSetupSchedulerColor.ColorValue LEFT OUTER JOIN")
            b.AppendLine("                      tblUser ON tblCustomer.SchedUserId = tblUser.UserId")
            ' The ColorType test sits in WHERE rather than in the join. As a result, a job whose
            ' SchedColor matches only rows of another ColorType is dropped entirely, while a job
            ' with no color match passes through the IS NULL branch. A color matched by two
            ' ColorType 0 rows would list the job twice.
            b.AppendLine("WHERE     (tblCustomer.RecordType = 12) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0) AND ((tblSetupSchedulerColor.ColorType = 0) OR (tblSetupSchedulerColor.ColorType is null))")
        End If
        ' This method only returns the statement and does not execute it.
        Return b.ToString
    End Function
End Class 'vwReportProspectJobs

''' <summary>
''' Builds a view with one row per printable item of each RecordType 12 child, repeating the job and
''' parent columns on every item row.
''' </summary>
Public Class vwReportProspectJobItems
    Inherits TableBase
    ''' <summary>
    ''' Registers vwReportProspectJobItems with the base class and marks it as a view after the base
    ''' constructor finishes, as the other two classes do.
    ''' </summary>
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportProspectJobItems", pSource, pTarget)
        IsView = True
    End Sub
    ''' <summary>
    ''' Returns the item view text, or an empty string below the threshold; an unparsable version
    ''' string throws before either happens.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' Gated at 1.0.198 like the location view. This view also reads
        ' vwProspectJobConvertedDate, so its text can only run once that view exists.
        If (New Version(pCheckVerision) >= New Version("1.0.198")) Then
            ' The drop precedes building the text here too, so the old view is handled even if the
            ' returned statement is never run.
            Drop_Object()
            b.AppendLine("CREATE VIEW [dbo].[vwReportProspectJobItems] AS")
            ' p is the child job row, c its parent and i the item; these short aliases are used
            ' throughout the FROM clause.
            b.AppendLine("SELECT     c.CName AS [Prospect Name], p.CName AS [Job Name], dbo.fnFormatYesNo(p.CIsActive) AS Active, p.CClass AS Class, p.CCompanyName AS Company, ")
            b.AppendLine("                      p.CSalutation AS Salutation, p.CFirstName AS [First Name], p.CMiddleName AS [Middle Name], p.CLastName AS [Last Name], p.CBAddr1 AS [Bill Address 1], ")
            b.AppendLine("                      p.CBAddr2 AS [Bill Address 2], p.CBAddr3 AS [Bill Address 3], p.CBAddr4 AS [Bill Address 4], dbo.fnFormatCityStateZip(p.CBCity, p.CBState, p.CBPostalCode) AS [Bill Address City State Zip], p.CBCity AS [Bill City], ")
            b.AppendLine("                      p.CBState AS [Bill State], p.CBPostalCode AS [Bill Zip Code], p.CBCountry AS [Bill Country], p.CSAddr1 AS [Service Address 1], p.CSAddr2 AS [Service Address 2], ")
            b.AppendLine("                      p.CSAddr3 AS [Service Address 3], p.CSAddr4 AS [Service Address 4], dbo.fnFormatCityStateZip(p.CSCity, p.CSState, p.CSPostalCode) AS [Service Address City State Zip], p.CSCity AS [Service City], ")
            b.AppendLine("                      p.CSState AS [Service State], p.CSPostalCode AS [Service Zip Code], p.CSCountry AS [Service Country], p.CPhone AS Phone, p.CAltPhone AS [Alternate Phone], ")
            b.AppendLine("                      p.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(p.SMSOptedIn) AS [SMS Opted In], ")
            b.AppendLine("                      p.CFax AS Fax, p.CEMail AS [Billing E-Mail], p.CSEMail AS [Service E-Mail], p.CContact AS Contact, p.CAltContact AS [Alternate Contact], p.CTypeRef AS Type, p.CTermsRef AS Terms, ")
            ' Item class, site and bin come from the item row, not from the job.
            b.AppendLine("                      p.CSalesRepRef AS [Sales Rep], p.CSalesTaxCodeRef AS [Sales Tax Code], p.CItemSalesTaxRef AS [Item Sales Tax Code], i.JItemClass AS [Item Class], i.JItemSite AS [Item Site], i.JItemBin AS [Item Bin], ")
            b.AppendLine("                      t.CItemSalesTaxPercent AS [Sales Tax Percent], p.CPriceLevel AS [Price Level], p.CLocation AS Location, p.CMapCode AS [Map Code], ")
            b.AppendLine("                      p.CResaleNumber AS [Resale Number], p.CAccountNumber AS [Account Number], p.CCreditLimit AS [Credit Limit], c.CNote AS [Prospect Notes], ")
            b.AppendLine("                      dbo.fnJobStatusToString(p.CJobStatus) AS [Job Status], p.CJobStartDate AS [Job Start Date], p.CJobProjEndDate AS [Job Projected End Date], ")
            b.AppendLine("                      p.CJobEndDate AS [Job End Date], p.CJobPO AS [Internal PO], p.CJobCustPO AS [Customer PO], p.CJobDesc AS [Job Description], p.CJobTypeRef AS [Job Type], p.CJobInvoice AS [Invoice Number], ")
            b.AppendLine("                      p.CJobInstructions AS [Job Instructions], p.raldaViaNote AS [raldaVia Notes], i.JItemRef AS Item, i.JItemDesc AS [Item Description], i.JItemQuantity AS [Item Quantity], ")
            b.AppendLine("                      i.JItemCost AS [Unit Cost], i.JItemTotalCost AS [Total Cost], i.JItemRate AS [Item Rate], ")
            ' Item Type is NULL when JItemRef matches no tblItemList.FullName, because that lookup
            ' is a left outer join.
            b.AppendLine("                      i.JItemAmount AS [Item Amount], i.JItemSalesTaxCode AS [Item Tax Code], dbo.fnItemTypeToString(l.ListType) AS [Item Type], p.CStatus AS [Prospect Status], ")
            b.AppendLine("                      dbo.fnFormatYesNo(p.Converted) AS [Converted to Job], cd.ConvertedDateTime AS [Converted Date/Time], cd.DaysUntilConverted AS [Days Until Converted], ")
            b.AppendLine("                      dbo.fnFormatYesNo(p.CMktgAllow) AS [Allow Marketing], m.MCampaign AS [Marketing Campaign], ")
            b.AppendLine("                      u.UInitial AS [Scheduled Employee], p.SchedDate AS [Scheduled Date], dbo.fnFormatTimeToDateTime(p.SchedStart) AS [Scheduled Start Time], ")
            b.AppendLine("                      dbo.fnFormatTimeToDateTime(p.SchedEnd) AS [Scheduled End Time], s.ColorKey AS Category, dbo.fnRecurToString(p.SchedRecur) AS Recurring, p.SchedRecurDesc AS [Recurring Description], ")
            b.AppendLine("                      dbo.fnFormatYesNo(p.SchedCallAhead) AS [Call Ahead], dbo.fnFormatYesNo(p.SchedConfirmed) AS Confirmed, p.CTargetPest AS [Target Pest], ")
            b.AppendLine("                      c.CUDF1 AS [Prospect User Definable Field 1], c.CUDF2 AS [Prospect User Definable Field 2], c.CUDF3 AS [Prospect User Definable Field 3], ")
            b.AppendLine("                      c.CUDF4 AS [Prospect User Definable Field 4], c.CUDF5 AS [Prospect User Definable Field 5], c.CUDF6 AS [Prospect User Definable Field 6], ")
            b.AppendLine("                      c.CUDF7 AS [Prospect User Definable Field 7], c.CUDF8 AS [Prospect User Definable Field 8], c.CUDF9 AS [Prospect User Definable Field 9], ")
            b.AppendLine("                      c.CUDF10 AS [Prospect User Definable Field 10], c.CUDF11 AS [Prospect User Definable Field 11], c.CUDF12 AS [Prospect User Definable Field 12], ")
            b.AppendLine("                      p.JUDF1 AS [Job User Definable Field 1], p.JUDF2 AS [Job User Definable Field 2], p.JUDF3 AS [Job User Definable Field 3], p.JUDF4 AS [Job User Definable Field 4], ")
            b.AppendLine("                      p.JUDF5 AS [Job User Definable Field 5], p.JUDF6 AS [Job User Definable Field 6], p.JUDF7 AS [Job User Definable Field 7], p.JUDF8 AS [Job User Definable Field 8], ")
            b.AppendLine("                      p.JUDF9 AS [Job User Definable Field 9], p.JUDF10 AS [Job User Definable Field 10], p.JUDF11 AS [Job User Definable Field 11], ")
            b.AppendLine("                      p.JUDF12 AS [Job User Definable Field 12], i.JItemUDF1 AS [Job Item User Definable Field 1], i.JItemUDF2 AS [Job Item User Definable Field 2], ")
            b.AppendLine("                      i.JItemUDF3 AS [Job Item User Definable Field 3], i.JItemUDF4 AS [Job Item User Definable Field 4], i.JItemUDF5 AS [Job Item User Definable Field 5], ")
            b.AppendLine("                      i.JItemUDF6 AS [Job Item User Definable Field 6], i.JItemUDF7 AS [Job Item User Definable Field 7], i.JItemUDF8 AS [Job Item User Definable Field 8], ")
            b.AppendLine("                      i.JItemUDF9 AS [Job Item User Definable Field 9], i.JItemUDF10 AS [Job Item User Definable Field 10], i.JItemUDF11 AS [Job Item User Definable Field 11], ")
            ' Create date and user describe the job row p, not the item. The style 120 round trip
            ' again truncates fractional seconds.
            b.AppendLine("                      i.JItemUDF12 AS [Job Item User Definable Field 12], Cast(Convert(varchar(50), p.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], p.CCreateUser AS [Create Logon]")
            b.AppendLine("FROM         tblCustomer AS p INNER JOIN")
            ' This is an inner join, so a job with no tblJobItem rows does not appear in this view
            ' at all.
            b.AppendLine("                      tblJobItem AS i ON p.CustomerId = i.CustomerId INNER JOIN")
            ' The parent is inner-joined as well, so items of a job with no existing parent are
            ' dropped.
            b.AppendLine("                      tblCustomer AS c ON p.ParentId = c.CustomerId LEFT OUTER JOIN")
            b.AppendLine("                      tblSalesTax AS t ON p.CItemSalesTaxRef = t.CItemSalesTaxRef LEFT OUTER JOIN")
            b.AppendLine("                      tblMarketing AS m ON p.MarketingId = m.MarketingId LEFT OUTER JOIN")
            b.AppendLine("                      tblSetupSchedulerColor AS s ON p.SchedColor = s.ColorValue LEFT OUTER JOIN")
            b.AppendLine("                      vwProspectJobConvertedDate AS cd ON p.CustomerId = cd.CustomerId LEFT OUTER JOIN")
            b.AppendLine("                      tblUser AS u ON p.SchedUserId = u.UserId LEFT OUTER JOIN")
            ' Matches the item reference text against FullName. More than one tblItemList row with
            ' that FullName would duplicate the item row.
            b.AppendLine("                      tblItemList AS l ON i.JItemRef = l.FullName")
            ' Only items with JItemPrintOnWO = -1 are included; the "- 1" spacing is read by SQL
            ' Server as the same negative value.
            b.AppendLine("WHERE     (i.JItemPrintOnWO = - 1) AND (p.RecordType = 12) AND (p.Deleted = 0) AND (c.Deleted = 0) AND ")
            ' AND binds tighter than OR, so these lines mean: the scheduler color passes
            ' (ColorType 0 or no color match) and the group type is NULL or not 'Group'. The
            ' explicit IS NULL branch is needed because JItemGroupType <> 'Group' is unknown, not
            ' true, for a NULL, and would otherwise exclude those items.
            b.AppendLine("                      ((i.JItemGroupType IS NULL) AND (s.ColorType = 0 OR s.ColorType IS NULL) OR ")
            b.AppendLine("                      (i.JItemGroupType <> 'Group') AND (s.ColorType = 0 OR s.ColorType IS NULL))")
        End If
        ' Empty when pCheckVerision is below 1.0.198, since nothing was appended.
        Return b.ToString
    End Function
End Class 'vwReportProspectJobItems
