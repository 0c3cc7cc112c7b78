''' <summary>
''' Supplies the SQL that defines the vwReportProspects reporting view, which flattens undeleted
''' tblCustomer rows with RecordType 10, their sales tax percent and their marketing campaign into
''' columns with report-friendly names. The constructor registers the object name with TableBase and
''' flags it as a view. Create_Table_Sql is then called with the version being checked. From version
''' 1.0.198 onward it calls Drop_Object and returns the CREATE VIEW text; for earlier versions it
''' returns the empty builder's text.
''' </summary>
Public Class vwReportProspects
  Inherits TableBase

  Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwReportProspects", pSource, pTarget)
    IsView = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim lSql As New System.Text.StringBuilder
    ' System.Version compares each dotted part as a number, not as text. So 1.0.200 passes because
    ' 200 > 198, while 1.0.99 fails even though the string "1.0.99" sorts after "1.0.198". A null
    ' or malformed pCheckVerision throws here, before anything is dropped.
    If New System.Version(pCheckVerision) >= New System.Version("1.0.198") Then
      ' Drop_Object runs only inside this branch, so below the threshold nothing is dropped and
      ' the caller receives no statement.
      Drop_Object()

      lSql.AppendLine("CREATE VIEW [dbo].[vwReportProspects] AS")
      ' fnFormatYesNo and fnFormatCityStateZip are dbo functions. Like the joined tables, they
      ' must already exist in the target when the CREATE VIEW runs.
      lSql.AppendLine("SELECT     tblCustomer.CName AS [Prospect Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
      lSql.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
      lSql.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
      lSql.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
      lSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
      lSql.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
      lSql.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
      lSql.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
      lSql.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
      lSql.AppendLine("                      tblCustomer.CLatitude AS [Latitude], tblCustomer.CLongitude AS [Longitude], ")
      lSql.AppendLine("                      tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
      lSql.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
      lSql.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
      lSql.AppendLine("                      tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
      ' tblSalesTax supplies only the percent. When no CItemSalesTaxRef matches, the LEFT OUTER
      ' JOIN keeps the prospect and this column is NULL, as Marketing Campaign is when MarketingId
      ' has no match.
      lSql.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
      lSql.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
      lSql.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer.CNote AS [Prospect Notes], tblCustomer.CStatus AS [Prospect Status], ")
      lSql.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.Converted) AS [Converted to Customer], dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], ")
      lSql.AppendLine("                      tblMarketing.MCampaign AS [Marketing Campaign], tblCustomer.CAlertMessage AS [Alert Message], tblCustomer.CUDF1 AS [Prospect User Definable Field 1], tblCustomer.CUDF2 AS [Prospect User Definable Field 2], ")
      lSql.AppendLine("                      tblCustomer.CUDF3 AS [Prospect User Definable Field 3], tblCustomer.CUDF4 AS [Prospect User Definable Field 4], ")
      lSql.AppendLine("                      tblCustomer.CUDF5 AS [Prospect User Definable Field 5], tblCustomer.CUDF6 AS [Prospect User Definable Field 6], ")
      lSql.AppendLine("                      tblCustomer.CUDF7 AS [Prospect User Definable Field 7], tblCustomer.CUDF8 AS [Prospect User Definable Field 8], ")
      lSql.AppendLine("                      tblCustomer.CUDF9 AS [Prospect User Definable Field 9], tblCustomer.CUDF10 AS [Prospect User Definable Field 10], ")
      lSql.AppendLine("                      tblCustomer.CUDF11 AS [Prospect User Definable Field 11], tblCustomer.CUDF12 AS [Prospect User Definable Field 12], ")
      ' Converting to style 120 text (yyyy-mm-dd hh:mi:ss) and back to datetime discards
      ' fractional seconds, so a stored time of 14:05:07.123 reports as 14:05:07.
      lSql.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
      lSql.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
      lSql.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef LEFT OUTER JOIN")
      lSql.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId")
      ' Both joins are outer, so each qualifying row appears once when its lookups match one row
      ' or none, and once per combination if either lookup matches several rows.
      lSql.AppendLine("WHERE     (tblCustomer.RecordType = 10) AND (tblCustomer.Deleted = 0)")
    End If
    Return lSql.ToString
  End Function

End Class
