' Builds the CREATE VIEW script for vwOutlookContacts, which shapes each tblCustomer row into
' contact fields: two multi-line addresses, a labelled text body and the raw identity columns.
' Create_Table_Sql calls Drop_Object on every call, with no version check, and returns the script
' without running it.
Imports System.Text
Imports BriveNia.Utils
Imports BriveNia.MiroRia

Public Class vwOutlookContacts
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwOutlookContacts", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lSql As New StringBuilder

        Drop_Object()

        lSql.AppendLine("CREATE VIEW [dbo].[vwOutlookContacts] AS")
        lSql.AppendLine("SELECT c.CName, c.CCompanyName, c.CFirstName, c.CMiddleName, c.CLastName,")
        ' Address lines are joined with CR LF. A NULL Addr2 gives Addr1 followed by CR LF. Addr2
        ' 'Suite 4' with a NULL Addr3 gives Addr1, CR LF, 'Suite 4'. A NULL Addr1 makes the whole
        ' address NULL under the default null-concatenation setting.
        lSql.AppendLine("    c.CBAddr1 + CHAR(13) + CHAR(10) + (CASE WHEN c.CBAddr2 IS NULL THEN isnull(c.CBAddr2, '') ELSE c.CBAddr2 + isnull(Char(13) + char(10) + c.CBAddr3, '') END) AS ContBusAddress,")
        lSql.AppendLine("    c.CBCity, c.CBState, c.CBPostalCode,")
        lSql.AppendLine("    c.CSAddr1 + CHAR(13) + CHAR(10) + (CASE WHEN c.CSAddr2 IS NULL THEN isnull(c.CSAddr2, '') ELSE c.CSAddr2 + isnull(Char(13) + char(10) + c.CSAddr3, '') END) AS ContHomeAddress,")
        lSql.AppendLine("    c.CSCity, c.CSState, c.CSPostalCode, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CContact, c.CAltContact,")
        ' Each field is wrapped in ISNULL, so an empty field leaves a blank label instead of
        ' nulling the whole body. The Balance line carries GETDATE(), so the text differs on every
        ' query, and notes are cast to nvarchar(4000).
        lSql.AppendLine("    'Contact: ' + ISNULL(c.CContact, '') + CHAR(13) + CHAR(10) + 'Alt Contact: ' + ISNULL(c.CAltContact, '') + CHAR(13) + CHAR(10) + CHAR(13) + CHAR(10)")
        lSql.AppendLine("        + 'Class: ' + ISNULL(c.CClass, '') + CHAR(13) + CHAR(10) + 'Customer Type: ' + ISNULL(c.CTypeRef, '') + CHAR(13) + CHAR(10)")
        lSql.AppendLine("        + 'Terms: ' + ISNULL(c.CTermsRef, '') + CHAR(13) + CHAR(10) + 'Sales Rep: ' + ISNULL(c.CSalesRepRef, '') + CHAR(13) + CHAR(10)")
        lSql.AppendLine("        + 'Balance: ' + ISNULL(CAST(c.COpenBalance AS nvarchar(50)), '') + ' as of ' + CAST(GETDATE() AS nvarchar(30)) + CHAR(13) + CHAR(10)")
        lSql.AppendLine("        + 'Marketing Campaign: ' + ISNULL(m.MCampaign, '') + CHAR(13) + CHAR(10) + 'Sales Tax Code: ' + ISNULL(c.CSalesTaxCodeRef, '') + CHAR(13)")
        lSql.AppendLine("        + CHAR(10) + CHAR(13) + CHAR(10) + 'Customer Notes: ' + CAST(ISNULL(c.CNote, '') AS nvarchar(4000)) AS ContBody,")
        lSql.AppendLine("    c.RecordType, c.CIsActive, c.CustomerId, c.ParentId")
        ' There is no WHERE clause, so deleted and inactive rows are included too.
        lSql.AppendLine("FROM dbo.tblCustomer AS c LEFT OUTER JOIN dbo.tblMarketing AS m ON c.MarketingId = m.MarketingId")

        Return lSql.ToString

    End Function

End Class
