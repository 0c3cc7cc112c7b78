' Defines four reporting views, each as a TableBase subclass that passes its view name to the
' base, marks itself as a view, and overrides Create_Table_Sql to produce a CREATE VIEW statement.
' Create_Table_Sql compares the supplied version string with a fixed threshold using
' System.Version. At or above the threshold it calls Drop_Object and returns the full statement;
' below it the builder stays untouched and no SQL text comes back. Three views share one threshold
' and one block of customer columns, and differ in the detail table they join and how they filter
' rows. The asset view stands apart, with its own columns and a lower threshold.
Imports System.Data.SqlClient
''' <summary>
''' Flat customer report with one row per customer record that passes the WHERE filter, plus tax,
''' marketing and last-service columns joined in.
''' </summary>
Public Class vwReportCustomers
    Inherits TableBase
    ''' <summary>
    ''' The view name given to the base constructor must match the name in the CREATE VIEW text
    ''' below, because both refer to the same database object.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportCustomers", pSource, pTarget)
        ' IsView is set only after MyBase.New has returned, so any logic inside the base
        ' constructor still sees its default value.
        Me.IsView = True
    End Sub
    ''' <summary>
    ''' Builds the view definition for the given version string, and may call Drop_Object as a side
    ''' effect before returning. Callers must run the returned text themselves. No SQL comes back
    ''' when the version is below 1.0.198.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder
        ' System.Version compares each component as a number, not as text. For example, "1.0.200"
        ' passes, because 200 is at least 198, even though "1.0.200" sorts before "1.0.198" as a
        ' string. "1.0" fails, because its missing build part ranks below 198. A null or malformed
        ' string makes the Version constructor throw before anything is dropped.
        If New Version(pCheckVerision) >= New Version("1.0.198") Then
            ' Drop_Object runs before any text is built, at generation time rather than when the
            ' returned SQL executes. SQL Server rejects CREATE VIEW when the name is already
            ' taken, so the statement relies on the earlier object being gone by then.
            Drop_Object()
            sql.AppendLine("CREATE VIEW [dbo].[vwReportCustomers] AS")
            ' The bracketed aliases become the column names that report consumers see, so renaming
            ' one changes the view's output schema. Flag columns go through dbo.fnFormatYesNo, and
            ' that function must already exist when the statement runs.
            sql.AppendLine("SELECT     tblCustomer.CName AS [Customer Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
            sql.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
            sql.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
            sql.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
            ' Billing city, state and postal code appear twice: once combined through
            ' dbo.fnFormatCityStateZip, and again as separate raw columns.
            sql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
            sql.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            sql.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
            sql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
            sql.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
            sql.AppendLine("                      tblCustomer.CLatitude AS [Latitude], tblCustomer.CLongitude AS [Longitude], ")
            sql.AppendLine("                      tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            sql.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
            sql.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
            sql.AppendLine("                      tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            ' tblSalesTax is reached through a LEFT join, so customers whose CItemSalesTaxRef has
            ' no match get NULL here instead of being dropped.
            sql.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
            sql.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
            sql.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer.CNote AS [Customer Notes], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], ")
            sql.AppendLine("                      tblMarketing.MCampaign AS [Marketing Campaign], tblCustomer.CAlertMessage AS [Alert Message], tblCustomer.CUDF1 AS [Customer User Definable Field 1], ")
            sql.AppendLine("                      tblCustomer.CUDF2 AS [Customer User Definable Field 2], tblCustomer.CUDF3 AS [Customer User Definable Field 3], ")
            sql.AppendLine("                      tblCustomer.CUDF4 AS [Customer User Definable Field 4], tblCustomer.CUDF5 AS [Customer User Definable Field 5], ")
            sql.AppendLine("                      tblCustomer.CUDF6 AS [Customer User Definable Field 6], tblCustomer.CUDF7 AS [Customer User Definable Field 7], ")
            sql.AppendLine("                      tblCustomer.CUDF8 AS [Customer User Definable Field 8], tblCustomer.CUDF9 AS [Customer User Definable Field 9], ")
            sql.AppendLine("                      tblCustomer.CUDF10 AS [Customer User Definable Field 10], tblCustomer.CUDF11 AS [Customer User Definable Field 11], ")
            ' Style 120 converts the timestamp to yyyy-mm-dd hh:mi:ss text without fractional
            ' seconds, and the cast back yields a whole-second datetime. For example, 10:15:30.457
            ' becomes 10:15:30.000.
            sql.AppendLine("                      tblCustomer.CUDF12 AS [Customer User Definable Field 12], Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon], ")
            ' Comes from vwLastServiceDate, which must exist before this view is created. It is
            ' NULL for customers with no row there.
            sql.AppendLine("                      vwLastServiceDate.MaxOfCompleteDate AS [Last Service Date]")
            sql.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
            sql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef LEFT OUTER JOIN")
            ' The match is on vwLastServiceDate.ParentId, not on a CustomerId column. Every
            ' customer is kept whether or not a service date exists.
            sql.AppendLine("                      vwLastServiceDate ON tblCustomer.CustomerId = vwLastServiceDate.ParentId LEFT OUTER JOIN")
            sql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId")
            ' All three conditions must hold: rows with a ParentId, rows flagged Deleted, and rows
            ' whose RecordType is anything but 0 are all excluded from this report.
            sql.AppendLine("WHERE     (tblCustomer.ParentId IS NULL) AND (tblCustomer.Deleted = 0) AND (tblCustomer.RecordType = 0)")
        End If
        ' Returns the assembled text, or the untouched builder's output when the version check
        ' failed.
        Return sql.ToString
    End Function
End Class
''' <summary>
''' Correspondence report with one row per tblCorrespondence record, carrying the owning customer's
''' details and both customer and job user-definable fields.
''' </summary>
Public Class vwReportCorrespondence
    Inherits TableBase
    ''' <summary>
    ''' Same construction pattern as the customer view: the base name must match the CREATE VIEW
    ''' target, and IsView is set after the base constructor runs.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportCorrespondence", pSource, pTarget)
        Me.IsView = True
    End Sub
    ''' <summary>
    ''' Uses the same threshold, drop-then-build order and empty result below 1.0.198 as
    ''' vwReportCustomers.Create_Table_Sql.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder
        ' Compared component by component: "1.0.198" itself qualifies, while "1.0.197" or "1.0"
        ' returns no SQL and leaves the existing object untouched.
        If New Version(pCheckVerision) >= New Version("1.0.198") Then
            Drop_Object()
            sql.AppendLine("CREATE VIEW [dbo].[vwReportCorrespondence] AS")
            sql.AppendLine("SELECT     tblCustomer.CName AS [Customer Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
            sql.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
            sql.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
            sql.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
            sql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
            sql.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            sql.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
            sql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
            sql.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CPhone AS Phone, ")
            sql.AppendLine("                      tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            sql.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
            ' The correspondence type code is turned into text by
            ' dbo.fnCorrespondenceTypeToString, which must exist in the target database.
            sql.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], dbo.fnCorrespondenceTypeToString(tblCorrespondence.XType) AS [Correspondence Type], ")
            ' The assigned user's initials come through a LEFT join on XAssignedTo, so
            ' correspondence with no matching user still appears, with NULL here.
            sql.AppendLine("                      tblUser.UInitial AS [Correspondence Assigned To], tblCorrespondence.XDescription AS [Correspondence Description], ")
            ' The due date column is the raw value, while the due time is passed through
            ' dbo.fnFormatTimeToDateTime as a separate column.
            sql.AppendLine("                      tblCorrespondence.XDueDate AS [Correspondence Due Date], dbo.fnFormatTimeToDateTime(tblCorrespondence.XDueTime) AS [Correspondence Due Time], ")
            sql.AppendLine("                      dbo.fnFormatYesNo(tblCorrespondence.XComplete) AS [Correspondence Complete], tblCorrespondence.XNotes AS [Correspondence Notes], ")
            sql.AppendLine("                      tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, ")
            sql.AppendLine("                      tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
            sql.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
            sql.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
            sql.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer.CNote AS [Customer Notes], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], ")
            sql.AppendLine("                      tblMarketing.MCampaign AS [Marketing Campaign], tblCustomer.CUDF1 AS [Customer User Definable Field 1], ")
            sql.AppendLine("                      tblCustomer.CUDF2 AS [Customer User Definable Field 2], tblCustomer.CUDF3 AS [Customer User Definable Field 3], ")
            sql.AppendLine("                      tblCustomer.CUDF4 AS [Customer User Definable Field 4], tblCustomer.CUDF5 AS [Customer User Definable Field 5], ")
            sql.AppendLine("                      tblCustomer.CUDF6 AS [Customer User Definable Field 6], tblCustomer.CUDF7 AS [Customer User Definable Field 7], ")
            sql.AppendLine("                      tblCustomer.CUDF8 AS [Customer User Definable Field 8], tblCustomer.CUDF9 AS [Customer User Definable Field 9], ")
            sql.AppendLine("                      tblCustomer.CUDF10 AS [Customer User Definable Field 10], tblCustomer.CUDF11 AS [Customer User Definable Field 11], ")
            ' Unlike the customer and contract views, this one also exposes the twelve JUDF
            ' columns from tblCustomer.
            sql.AppendLine("                      tblCustomer.CUDF12 AS [Customer User Definable Field 12], tblCustomer.JUDF1 AS [Job User Definable Field 1], tblCustomer.JUDF2 AS [Job User Definable Field 2], ")
            sql.AppendLine("                      tblCustomer.JUDF3 AS [Job User Definable Field 3], tblCustomer.JUDF4 AS [Job User Definable Field 4], tblCustomer.JUDF5 AS [Job User Definable Field 5], ")
            sql.AppendLine("                      tblCustomer.JUDF6 AS [Job User Definable Field 6], tblCustomer.JUDF7 AS [Job User Definable Field 7], tblCustomer.JUDF8 AS [Job User Definable Field 8], ")
            sql.AppendLine("                      tblCustomer.JUDF9 AS [Job User Definable Field 9], tblCustomer.JUDF10 AS [Job User Definable Field 10], tblCustomer.JUDF11 AS [Job User Definable Field 11], ")
            sql.AppendLine("                      tblCustomer.JUDF12 AS [Job User Definable Field 12]")
            ' tblCorrespondence is the preserved side of the RIGHT join. Every correspondence row
            ' survives even without a matching customer, and the customer columns are then NULL.
            sql.AppendLine("FROM         tblCustomer RIGHT OUTER JOIN")
            sql.AppendLine("                      tblCorrespondence ON tblCustomer.CustomerId = tblCorrespondence.CustomerId LEFT OUTER JOIN")
            ' These later LEFT joins key on tblCustomer columns. For correspondence with no
            ' customer they find nothing, and their columns stay NULL too.
            sql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef LEFT OUTER JOIN")
            sql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN")
            sql.AppendLine("                      tblUser ON tblCorrespondence.XAssignedTo = tblUser.UserId")
            ' The IS NULL branch keeps correspondence rows whose customer side is missing, where
            ' Deleted comes back NULL from the outer join. Testing only Deleted = 0 would discard
            ' them and behave like an inner join.
            sql.AppendLine("WHERE     (tblCustomer.Deleted = 0) OR")
            sql.AppendLine("                      (tblCustomer.Deleted IS NULL)")
        End If
        Return sql.ToString
    End Function
End Class
''' <summary>
''' Service agreement report with one row per contract belonging to a non-deleted customer, combined
''' with customer details and any saved payment profile.
''' </summary>
Public Class vwReportContract
    Inherits TableBase
    ''' <summary>
    ''' Same construction pattern as the other views: the name passed to the base and the CREATE
    ''' VIEW target must agree.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportContract", pSource, pTarget)
        Me.IsView = True
    End Sub
    ''' <summary>
    ''' Uses the same threshold and drop-then-build order as the customer view. The statement is
    ''' longer because contract and payment columns sit in the middle of the customer block.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder
        ' Because the comparison is numeric per component, a version such as "1.0.1000" also
        ' passes, since 1000 is at least 198.
        If New Version(pCheckVerision) >= New Version("1.0.198") Then
            Drop_Object()
            sql.AppendLine("CREATE VIEW [dbo].[vwReportContract] AS")
            sql.AppendLine("SELECT     tblCustomer.CName AS [Customer Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
            sql.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
            sql.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
            sql.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
            sql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
            sql.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            sql.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
            sql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
            sql.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CPhone AS Phone, ")
            sql.AppendLine("                      tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            sql.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
            ' From here through the auto-bill columns, values come from tblContract, which is
            ' inner-joined, so each is tied to a real contract row.
            sql.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblContract.ContractName AS [Service Agreement Name], tblContract.ContractType AS [Service Agreement Type], ")
            sql.AppendLine("                      tblContract.Salesperson AS [Service Agreement Sales Person], tblContract.QBLineItem AS [Service Agreement QB Line Item], ")
            ' Status, contract length and billing interval are stored as codes and turned into
            ' text by dbo.fnContractStatusToString, dbo.fnContractLengthToString and
            ' dbo.fnContractFreqToString. All three must exist before the view is created.
            sql.AppendLine("                      tblContract.EarlyDiscount AS [Service Agreement Renewal Discount], dbo.fnContractStatusToString(tblContract.Status) AS [Service Agreement Status], ")
            sql.AppendLine("                      tblContract.InceptionDate AS [Service Agreement Contract Date], tblContract.LastRenewed AS [Service Agreement Last Renew Date], ")
            sql.AppendLine("                      tblContract.ContractExpiry AS [Service Agreement Expiration Date], tblContract.WarrantyExpiry AS [Service Agreement Warranty Expires], ")
            sql.AppendLine("                      dbo.fnContractLengthToString(tblContract.ContractLengthMonths) AS [Service Agreement Contract Period], dbo.fnContractFreqToString(tblContract.MonthsBetweenBills) ")
            sql.AppendLine("                      AS [Service Agreement Bill Frequency], tblContract.ContractAmount AS [Service Agreement Contract Amount], tblContract.BillAmount AS [Service Agreement Bill Amount], ")
            sql.AppendLine("                      tblContract.RenewalAmount AS [Service Agreement Renewal Amount], tblContract.Notes AS [Service Agreement Notes], ")
            sql.AppendLine("                      dbo.fnFormatYesNo(tblContract.AutoBill) AS [Service Agreement Auto Bill], ")
            ' Builds a masked label from the payment profile. For example, Accttype 'Card' with a
            ' token ending in 9876 and a blank Expiry gives 'Card ****9876', and a non-blank
            ' Expiry adds ' Exp: ' followed by that value. When no profile matches the LEFT join,
            ' the concatenation with NULL makes the whole column NULL under SQL Server's default
            ' null handling. RIGHT returns the entire token when it is shorter than four
            ' characters.
            sql.AppendLine("                      tblPaymentProfile.Accttype + ' ****' + RIGHT(tblPaymentProfile.Token, 4) + CASE WHEN tblPaymentProfile.Expiry = '' THEN '' ELSE ' Exp: ' + tblPaymentProfile.Expiry END AS [Service Agreement Auto Bill Saved Payment], ")
            sql.AppendLine("                      tblContract.NextBillDate AS [Service Agreement Auto Bill Next Billing Date], ")
            sql.AppendLine("                      tblContract.SchedRecurDesc AS [Service Agreement Auto Bill Recurring Description], ")
            sql.AppendLine("                      tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, ")
            sql.AppendLine("                      tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], tblCustomer.CPriceLevel AS [Price Level], ")
            sql.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CLocation AS Location, tblCustomer.CMapCode AS [Map Code], ")
            sql.AppendLine("                      tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], tblCustomer.CCreditLimit AS [Credit Limit], ")
            sql.AppendLine("                      tblCustomer.CNote AS [Customer Notes], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], ")
            sql.AppendLine("                      tblCustomer.CUDF1 AS [Customer User Definable Field 1], tblCustomer.CUDF2 AS [Customer User Definable Field 2], ")
            sql.AppendLine("                      tblCustomer.CUDF3 AS [Customer User Definable Field 3], tblCustomer.CUDF4 AS [Customer User Definable Field 4], ")
            sql.AppendLine("                      tblCustomer.CUDF5 AS [Customer User Definable Field 5], tblCustomer.CUDF6 AS [Customer User Definable Field 6], ")
            sql.AppendLine("                      tblCustomer.CUDF7 AS [Customer User Definable Field 7], tblCustomer.CUDF8 AS [Customer User Definable Field 8], ")
            sql.AppendLine("                      tblCustomer.CUDF9 AS [Customer User Definable Field 9], tblCustomer.CUDF10 AS [Customer User Definable Field 10], ")
            sql.AppendLine("                      tblCustomer.CUDF11 AS [Customer User Definable Field 11], tblCustomer.CUDF12 AS [Customer User Definable Field 12], ")
            sql.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
            ' tblCustomer is the base table. Sales tax and marketing are optional LEFT joins, so
            ' missing lookups produce NULLs rather than lost rows.
            sql.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
            sql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef LEFT OUTER JOIN")
            ' The INNER JOIN to tblContract comes after the LEFT joins but keys on
            ' tblCustomer.CustomerId. Customers with no contract are therefore excluded, and a
            ' customer with several contracts appears once per contract.
            sql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId INNER JOIN")
            sql.AppendLine("                      tblContract ON tblCustomer.CustomerId = tblContract.CustomerId LEFT OUTER JOIN")
            ' A profile matches only when both CustomerId and ProfileId agree, so a ProfileId that
            ' belongs to a different customer does not attach.
            sql.AppendLine("                      tblPaymentProfile ON tblContract.CustomerId = tblPaymentProfile.CustomerId AND tblContract.ProfileId = tblPaymentProfile.ProfileId")
            ' Only the Deleted flag is tested. Unlike vwReportCustomers, there is no ParentId or
            ' RecordType condition here.
            sql.AppendLine("WHERE     (tblCustomer.Deleted = 0)")
        End If
        Return sql.ToString
    End Function
End Class
''' <summary>
''' Asset report listing every tblAssets row, with the assigned user's initials joined in.
''' </summary>
Public Class vwReportAssets
    Inherits TableBase
    ''' <summary>
    ''' Same construction pattern as the customer-based views, registering the name vwReportAssets
    ''' and marking the object as a view.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportAssets", pSource, pTarget)
        Me.IsView = True
    End Sub
    ''' <summary>
    ''' Follows the same drop-then-build sequence, but gates on a lower threshold than the three
    ''' customer-based views.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder
        ' A version such as "1.0.160" creates this view while returning no SQL for the other
        ' three, because 160 is at least 155 but below 198.
        If New Version(pCheckVerision) >= New Version("1.0.155") Then
            Drop_Object()
            sql.AppendLine("CREATE VIEW [dbo].[vwReportAssets] AS")
            sql.AppendLine("SELECT     tblAssets.AName AS [Asset ID], tblAssets.ADescription AS Description, tblAssets.ACategory AS Category, tblAssets.AManufacturer AS Manufacturer, ")
            ' AUseable is shown as the Active column through dbo.fnFormatYesNo, so that function
            ' has to exist before this statement runs.
            sql.AppendLine("                      tblAssets.AModelNum AS [Model Number], tblAssets.ASerialNum AS [Serial Number], dbo.fnFormatYesNo(tblAssets.AUseable) AS Active, ")
            ' Assigned To is NULL for assets whose AAssignedUserId has no match in tblUser, since
            ' the join is a LEFT join.
            sql.AppendLine("                      tblAssets.APurchaseDate AS [Purchase Date], tblAssets.APurchaseAmt AS [Purchase Amt], tblAssets.ACurrentValue AS [Current Value], tblUser.UInitial AS [Assigned To],")
            sql.AppendLine("                      tblAssets.AType AS [Asset Type], tblAssets.ADepartment AS Department, tblAssets.ALocation AS Location, tblAssets.VState AS [State Licensed], ")
            sql.AppendLine("                      tblAssets.VLicense AS [License Num], tblAssets.VLicenseRenewal AS [License Renewal], tblAssets.VFuelType AS [Fuel Type], tblAssets.VTires AS Tires, ")
            sql.AppendLine("                      tblAssets.VGVW AS GVW, tblAssets.VVIN AS VIN, tblAssets.VBody AS Body, tblAssets.VChasis AS Chassis, tblAssets.VTrans AS Trans, tblAssets.VEngine AS Engine, ")
            sql.AppendLine("                      tblAssets.VEngineNum AS [Engine Num], tblAssets.VEngineModel AS [Engine Model], tblAssets.VOwnedLeased AS [Owned/Leased], ")
            sql.AppendLine("                      tblAssets.VLeaseCompany AS [Lease Company], tblAssets.VLeaseStart AS [Lease Start], tblAssets.VLeaseEnd AS [Lease End], ")
            sql.AppendLine("                      tblAssets.VLeasePeriod AS [Lease Period], tblAssets.VLeaseInterval AS [Lease Interval], tblAssets.VWarrantyStart AS [Warranty Start], ")
            sql.AppendLine("                      tblAssets.VWarrantyEnd AS [Warranty End], tblAssets.VWarrantyPeriod AS [Warranty Period], tblAssets.VWarrantyInterval AS [Warranty Interval], ")
            sql.AppendLine("                      tblAssets.ANotes AS Notes, dbo.fnFormatYesNo(tblAssets.AMaintReq) AS [Maintenance Required]")
            ' There is no WHERE clause, so every asset row is returned, inactive ones included,
            ' and the Active column is the only indication of their state.
            sql.AppendLine("FROM         tblAssets LEFT OUTER JOIN")
            sql.AppendLine("                      tblUser ON tblAssets.AAssignedUserId = tblUser.UserId")
        End If
        ' Returns the CREATE VIEW text, or no SQL when the version is below 1.0.155.
        Return sql.ToString
    End Function
End Class
