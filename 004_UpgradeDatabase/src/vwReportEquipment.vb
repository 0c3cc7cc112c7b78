' Builds the SQL Server script that recreates a flat reporting view listing one row per equipment
' item together with its owning customer's details. The class is constructed with a source and
' target database and hands the view name to TableBase. Create_Table_Sql compares the schema
' version it is given against a threshold. Only when that threshold is reached does it call the
' inherited Drop_Object and assemble the CREATE VIEW text. Below the threshold it returns an empty
' string and drops nothing, so an empty result means there is nothing to run.
Imports MiroRia.Database

''' <summary>
''' Holds no fields of its own; all state lives in TableBase, and the only behaviour added is the
''' view name, the view flag and the version-gated script.
''' </summary>
Public Class vwReportEquipment
    Inherits TableBase

#Region "Constructors"
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwReportEquipment", pSource, pTarget)
        ' IsView is assigned after MyBase.New has finished, so anything the base constructor does
        ' runs before this flag is true.
        IsView = True
    End Sub
#End Region

#Region "Override"
    ''' <summary>
    ''' pCheckVerision must parse as a System.Version; a null or malformed value makes the
    ''' constructor throw before any drop happens. Comparison is numeric per component, so 1.0.199
    ''' passes while 1.0.99 does not, because 99 is less than 198.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSQL As New System.Text.StringBuilder

        'get correct version structure
        If New System.Version(pCheckVerision) >= New System.Version("1.0.198") Then

            ' The drop runs only inside the version branch and before the text is built, because
            ' CREATE VIEW fails when a view with that name already exists.
            Drop_Object()
            ' AppendLine puts each fragment on its own line; the trailing commas and spaces inside
            ' the fragments are what keep the column list valid once the lines are joined.
            vSQL.AppendLine("CREATE VIEW [dbo].[vwReportEquipment] AS")
            ' Column aliases with spaces are bracketed so they can serve as report headings;
            ' yes/no and city-state-zip formatting are delegated to dbo functions, which must
            ' already exist in the target database when the view is created.
            vSQL.AppendLine("SELECT     tblCustomer.CName AS [Customer Name], dbo.fnFormatYesNo(tblCustomer.CIsActive) AS Active, tblCustomer.CClass AS Class, ")
            vSQL.AppendLine("                      tblCustomer.CCompanyName AS Company, tblCustomer.CSalutation AS Salutation, tblCustomer.CFirstName AS [First Name], ")
            vSQL.AppendLine("                      tblCustomer.CMiddleName AS [Middle Name], tblCustomer.CLastName AS [Last Name], tblCustomer.CBAddr1 AS [Bill Address 1], ")
            vSQL.AppendLine("                      tblCustomer.CBAddr2 AS [Bill Address 2], tblCustomer.CBAddr3 AS [Bill Address 3], tblCustomer.CBAddr4 AS [Bill Address 4], ")
            vSQL.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CBCity, tblCustomer.CBState, tblCustomer.CBPostalCode) AS [Bill Address City State Zip], tblCustomer.CBCity AS [Bill City], ")
            vSQL.AppendLine("                      tblCustomer.CBState AS [Bill State], tblCustomer.CBPostalCode AS [Bill Zip Code], tblCustomer.CBCountry AS [Bill Country], ")
            vSQL.AppendLine("                      tblCustomer.CSAddr1 AS [Service Address 1], tblCustomer.CSAddr2 AS [Service Address 2], tblCustomer.CSAddr3 AS [Service Address 3], tblCustomer.CSAddr4 AS [Service Address 4], ")
            vSQL.AppendLine("                      dbo.fnFormatCityStateZip(tblCustomer.CSCity, tblCustomer.CSState, tblCustomer.CSPostalCode) AS [Service Address City State Zip], tblCustomer.CSCity AS [Service City], ")
            vSQL.AppendLine("                      tblCustomer.CSState AS [Service State], tblCustomer.CSPostalCode AS [Service Zip Code], tblCustomer.CSCountry AS [Service Country], tblCustomer.CPhone AS Phone, ")
            vSQL.AppendLine("                      tblCustomer.CAltPhone AS [Alternate Phone], tblCustomer.SMSNumber AS [SMS Number], dbo.fnFormatYesNo(tblCustomer.SMSOptedIn) AS [SMS Opted In], ")
            vSQL.AppendLine("                      tblCustomer.CFax AS Fax, tblCustomer.CEMail AS [Billing E-Mail], tblCustomer.CSEMail AS [Service E-Mail], tblCustomer.CContact AS Contact, ")
            vSQL.AppendLine("                      tblCustomer.CAltContact AS [Alternate Contact], tblEquipment.EItem AS [Equipment Item], tblSetupEquipmentType.Type AS [Equipment Type], ")
            vSQL.AppendLine("                      tblEquipment.EDescription AS [Equipment Description], tblEquipment.EQuantity AS [Equipment Quantity], tblEquipment.ERate AS [Equipment Rate], ")
            vSQL.AppendLine("                      tblEquipmentGroup.GroupName AS [Equipment Group], tblEquipment.ELocation AS [Equipment Location], tblEquipment.EModel AS [Equipment Model], tblEquipment.ESerial AS [Equipment Serial], ")
            vSQL.AppendLine("                      tblEquipment.EInstallDate AS [Equipment Install Date], tblEquipment.EWarrantyExpires AS [Equipment Warranty Expires], ")
            vSQL.AppendLine("                      tblEquipment.ELastServiceDate AS [Equipment Last Service Date], tblEquipment.ENextServiceDate AS [Equipment Next Service Date], ")
            vSQL.AppendLine("                      tblEquipment.EStatus AS [Equipment Status], tblEquipment.ENotes AS [Equipment Notes], tblCustomer.CTypeRef AS Type, tblCustomer.CTermsRef AS Terms, ")
            vSQL.AppendLine("                      tblCustomer.CSalesRepRef AS [Sales Rep], tblCustomer.COpenBalance AS Balance, tblCustomer.CSalesTaxCodeRef AS [Sales Tax Code], ")
            vSQL.AppendLine("                      tblCustomer.CItemSalesTaxRef AS [Item Sales Tax Code], tblSalesTax.CItemSalesTaxPercent AS [Sales Tax Percent], tblCustomer.CPriceLevel AS [Price Level], ")
            vSQL.AppendLine("                      tblCustomer.CLocation AS Location, tblCustomer.CMapCode AS [Map Code], tblCustomer.CResaleNumber AS [Resale Number], ")
            vSQL.AppendLine("                      tblCustomer.CAccountNumber AS [Account Number], tblCustomer.CCreditLimit AS [Credit Limit], tblCustomer.CNote AS [Customer Notes], ")
            vSQL.AppendLine("                      dbo.fnFormatYesNo(tblCustomer.CMktgAllow) AS [Allow Marketing], tblMarketing.MCampaign AS [Marketing Campaign], ")
            vSQL.AppendLine("                      tblCustomer.CUDF1 AS [Customer User Definable Field 1], tblCustomer.CUDF2 AS [Customer User Definable Field 2], ")
            vSQL.AppendLine("                      tblCustomer.CUDF3 AS [Customer User Definable Field 3], tblCustomer.CUDF4 AS [Customer User Definable Field 4], ")
            vSQL.AppendLine("                      tblCustomer.CUDF5 AS [Customer User Definable Field 5], tblCustomer.CUDF6 AS [Customer User Definable Field 6], ")
            vSQL.AppendLine("                      tblCustomer.CUDF7 AS [Customer User Definable Field 7], tblCustomer.CUDF8 AS [Customer User Definable Field 8], ")
            vSQL.AppendLine("                      tblCustomer.CUDF9 AS [Customer User Definable Field 9], tblCustomer.CUDF10 AS [Customer User Definable Field 10], ")
            vSQL.AppendLine("                      tblCustomer.CUDF11 AS [Customer User Definable Field 11], tblCustomer.CUDF12 AS [Customer User Definable Field 12], ")
            vSQL.AppendLine("                      tblEquipment.EUDF1 AS [Equipment User Definable Field 1], tblEquipment.EUDF2 AS [Equipment User Definable Field 2], ")
            vSQL.AppendLine("                      tblEquipment.EUDF3 AS [Equipment User Definable Field 3], tblEquipment.EUDF4 AS [Equipment User Definable Field 4], ")
            vSQL.AppendLine("                      tblEquipment.EUDF5 AS [Equipment User Definable Field 5], tblEquipment.EUDF6 AS [Equipment User Definable Field 6], ")
            vSQL.AppendLine("                      tblEquipment.EUDF7 AS [Equipment User Definable Field 7], tblEquipment.EUDF8 AS [Equipment User Definable Field 8], ")
            vSQL.AppendLine("                      tblEquipment.EUDF9 AS [Equipment User Definable Field 9], tblEquipment.EUDF10 AS [Equipment User Definable Field 10], ")
            vSQL.AppendLine("                      tblEquipment.EUDF11 AS [Equipment User Definable Field 11], tblEquipment.EUDF12 AS [Equipment User Definable Field 12], ")
            ' The simple CASE compares Inactive to 0 only, so any other value, including NULL,
            ' reports as 'Inactive'.
            vSQL.AppendLine("                      case tblEquipment.Inactive when 0 then 'Active' else 'Inactive' end AS [Equipment Active], ")
            ' Converting with style 120 gives a yyyy-mm-dd hh:mi:ss string without fractional
            ' seconds, so casting it back yields the creation time truncated to whole seconds.
            vSQL.AppendLine("                      Cast(Convert(varchar(50), tblCustomer.CCreateDateTime, 120) AS datetime) AS [Create Date/Time], tblCustomer.CCreateUser AS [Create Logon]")
            vSQL.AppendLine("FROM         tblCustomer LEFT OUTER JOIN")
            ' The sales-tax join is outer, so a customer whose tax reference has no match still
            ' appears, with a NULL Sales Tax Percent.
            vSQL.AppendLine("                      tblSalesTax ON tblCustomer.CItemSalesTaxRef = tblSalesTax.CItemSalesTaxRef INNER JOIN")
            ' This inner join makes the view equipment-driven: a customer with three equipment
            ' rows yields three rows with the customer columns repeated, and a customer with none
            ' is left out.
            vSQL.AppendLine("                      tblEquipment ON tblCustomer.CustomerId = tblEquipment.CustomerId LEFT OUTER JOIN")
            ' Group, type and marketing lookups are outer joins, so a missing or unmatched id
            ' yields NULL in those columns rather than dropping the equipment row.
            vSQL.AppendLine("                      tblEquipmentGroup ON tblEquipment.EGroupId = tblEquipmentGroup.Id LEFT OUTER JOIN")
            vSQL.AppendLine("                      tblSetupEquipmentType ON tblEquipment.ETypeId = tblSetupEquipmentType.Id LEFT OUTER JOIN")
            vSQL.AppendLine("                      tblMarketing ON tblCustomer.MarketingId = tblMarketing.MarketingId")
            ' Only customers whose Deleted flag is 0 are kept; equipment rows have no filter of
            ' their own, so their Inactive state is reported rather than excluded.
            vSQL.AppendLine("WHERE     (tblCustomer.Deleted = 0)")
        End If

        ' Returns the empty string when the version check failed, since nothing was appended.
        Return vSQL.ToString
    End Function

#End Region
End Class
