''' <summary>
''' Builds the SQL text that recreates the vwReportLocations reporting view when the upgrade target
''' is version 1.0.198 or later. The constructor names the object and sets IsView to True.
''' Create_Table_Sql checks the version, calls Drop_Object, and returns a CREATE VIEW that reads
''' tblCustomer rows with RecordType 1. Each row is joined to its parent tblCustomer row, its sales
''' tax rate, its marketing campaign and its last service date.
''' </summary>
Public Class vwReportLocations
	Inherits TableBase

#Region "Sub New"

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("vwReportLocations", pSource, pTarget)

		' Set Flags
		Me.IsView = True

	End Sub

#End Region

#Region "Public Functions"

	''' <summary>
	''' System.Version compares component-wise, so "1.0.197" yields an empty string and no drop,
	''' while "1.0.198" or later builds the view. A malformed version string throws before anything
	''' runs.
	''' </summary>
	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		' Declare Variables
		Dim sb As New System.Text.StringBuilder

		' Check against the database we are going to upgrade to
		If New Version(pCheckVerision) >= New Version("1.0.198") Then
			' Called during text assembly, so the existing view is dropped before the caller
			' executes the returned CREATE VIEW.
			Me.Drop_Object()
			' CREATE VIEW must start its batch in SQL Server, so it stays the first appended line.
			sb.AppendLine("CREATE VIEW [dbo].[vwReportLocations] AS")
			' Customer Name is read from the parent row, tblCustomer_1. Location Name is read from
			' the RecordType 1 row itself.
			sb.AppendLine("SELECT     tblCustomer_1.CName AS [Customer Name], tblCustomer.CName AS [Location Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, ")
			sb.AppendLine("                      tblCustomer.CClass AS Class, tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
			sb.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
			sb.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
			sb.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
			sb.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
			sb.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
			sb.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
			sb.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], ")
			sb.AppendLine("                      tblCustomer.CLatitude AS [Latitude], tblCustomer.CLongitude AS [Longitude], ")
			sb.AppendLine("                      tblCustomer.CPhone AS Phone, tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
			sb.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
			sb.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, tblCustomer.CSalesRepRef AS [Sales Rep], ")
			sb.AppendLine("                      tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], ")
			' The rate comes from a LEFT join, so it is NULL when CItemSalesTaxRef has no
			' tblSalesTax match.
			sb.AppendLine("                      tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], tblCustomer.CLocation AS Location, ")
			sb.AppendLine("                      tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], tblCustomer.CAccountNumber AS [Account Number], ")
			' Both note columns come from the customer table. Customer Notes reads the parent's
			' CNote and Location Notes reads the location's own CNote.
			sb.AppendLine("                      tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer_1.CNote AS [Customer Notes], tblCustomer.CNote AS [Location Notes], ")
			sb.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], tblCustomer.CAlertMessage AS [Alert Message], ")
			sb.AppendLine("                      tblCustomer_1.CUDF1 AS [Customer User Definable Field 1], tblCustomer_1.CUDF2 AS [Customer User Definable Field 2], ")
			sb.AppendLine("                      tblCustomer_1.CUDF3 AS [Customer User Definable Field 3], tblCustomer_1.CUDF4 AS [Customer User Definable Field 4], ")
			sb.AppendLine("                      tblCustomer_1.CUDF5 AS [Customer User Definable Field 5], tblCustomer_1.CUDF6 AS [Customer User Definable Field 6], ")
			sb.AppendLine("                      tblCustomer_1.CUDF7 AS [Customer User Definable Field 7], tblCustomer_1.CUDF8 AS [Customer User Definable Field 8], ")
			sb.AppendLine("                      tblCustomer_1.CUDF9 AS [Customer User Definable Field 9], tblCustomer_1.CUDF10 AS [Customer User Definable Field 10], ")
			sb.AppendLine("                      tblCustomer_1.CUDF11 AS [Customer User Definable Field 11], tblCustomer_1.CUDF12 AS [Customer User Definable Field 12], ")
			' The same CUDF columns appear twice. The CUDF columns from tblCustomer_1 become
			' Customer fields, and the CUDF columns from tblCustomer become Location fields.
			sb.AppendLine("                      tblCustomer.CUDF1 AS [Location User Definable Field 1], tblCustomer.CUDF2 AS [Location User Definable Field 2], ")
			sb.AppendLine("                      tblCustomer.CUDF3 AS [Location User Definable Field 3], tblCustomer.CUDF4 AS [Location User Definable Field 4], ")
			sb.AppendLine("                      tblCustomer.CUDF5 AS [Location User Definable Field 5], tblCustomer.CUDF6 AS [Location User Definable Field 6], ")
			sb.AppendLine("                      tblCustomer.CUDF7 AS [Location User Definable Field 7], tblCustomer.CUDF8 AS [Location User Definable Field 8], ")
			sb.AppendLine("                      tblCustomer.CUDF9 AS [Location User Definable Field 9], tblCustomer.CUDF10 AS [Location User Definable Field 10], ")
			sb.AppendLine("                      tblCustomer.CUDF11 AS [Location User Definable Field 11], tblCustomer.CUDF12 AS [Location User Definable Field 12], ")
			' Style 120 drops fractional seconds, so 08:05:12.340 becomes 08:05:12 once the text
			' is cast back to datetime.
			sb.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon], ")
			' vwLastServiceDate is joined on its ParentId matching the location's CustomerId. The
			' column is NULL when no row matches.
			sb.AppendLine("                      vwLastServiceDate.MaxOfCompleteDate AS [Last Service Date]")
			sb.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
			sb.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
			' This join is INNER, so a location whose ParentId matches no tblCustomer row is
			' excluded.
			sb.AppendLine("                      tblCustomer AS tblCustomer_1 ON tblCustomer.ParentId = tblCustomer_1.CustomerId LEFT OUTER JOIN")
			sb.AppendLine("                      vwLastServiceDate ON tblCustomer.CustomerId = vwLastServiceDate.ParentId LEFT OUTER JOIN")
			sb.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId")
			' Both the location and its parent must have Deleted = 0, so locations under a deleted
			' customer are hidden.
			sb.AppendLine("WHERE     (tblCustomer.RecordType = 1) AND (tblCustomer.Deleted = 0) AND (tblCustomer_1.Deleted = 0)")

		End If

		' Return
		Return sb.ToString

	End Function
#End Region

End Class
