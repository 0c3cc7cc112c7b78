''' <summary>
''' Defines, for versions 1.0.69 and later, a customer search view; lower versions get an empty
''' string and no drop. It keeps rows that are not deleted, have RecordType 0, 1, 10 or 11, and have
''' a nonempty CName. Those four codes map to the RecordTypeStr labels. ActiveStr is 'Inactive' only
''' when CIsActive is 0, so null also reads 'Active'. CSAddress joins city, state and postal code
''' with spaces and trims the ends. SearchField wraps every field in '|' on both sides, with nulls
''' as empty text, so each value sits between two pipes. Phone numbers lose '(', ')', '-' and
''' spaces, so '(555) 123-4567' is stored as '5551234567'.
''' </summary>
Public Class vwSearchLeadMatch
    Inherits TableBase

#Region "Constructors"
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSearchLeadMatch", pSource, pTarget)
        IsView = True
    End Sub
#End Region

#Region "Functions"

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.69") Then
            Drop_Object()
            sb.AppendLine("CREATE VIEW [dbo].[vwSearchLeadMatch] AS ")
            sb.AppendLine("SELECT CustomerId, ParentId, CName, CIsActive, CCompanyName, CFirstName, CMiddleName, CLastName, ")
            sb.AppendLine("   CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry, ")
            sb.AppendLine("   CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, ")
            sb.AppendLine("   CPhone, CAltPhone, CFax, CEMail, CContact, CAltContact, RecordType, CFullName, Deleted, ")
            sb.AppendLine("")
            sb.AppendLine("   case RecordType when 0 then 'Customer' ")
            sb.AppendLine("      when 1 then 'Customer Location' ")
            sb.AppendLine("      when 10 then 'Prospect' ")
            sb.AppendLine("      when 11 then 'Prospect Location' ")
            sb.AppendLine("   end as RecordTypeStr, ")
            sb.AppendLine("")
            sb.AppendLine("case CIsActive when 0 then 'Inactive' else 'Active' end as ActiveStr, ")
            sb.AppendLine("")
            sb.AppendLine("   RTRIM(LTRIM(ISNULL(CSCity, '') + ' ' + ISNULL(CSState, '') + ' ' + ISNULL(CSPostalCode, ''))) AS CSAddress, ")
            sb.AppendLine("   CAST('|' + COALESCE (CName, '') + '|' + COALESCE (CCompanyName, '') + '|' + COALESCE (CLastName, '') + '|' + COALESCE (CBAddr1, '') ")
            sb.AppendLine("   + '|' + COALESCE (CBAddr2, '') + '|' + COALESCE (CBAddr3, '') + '|' + COALESCE (CBAddr4, '') + '|' + COALESCE (CBCity, '') ")
            sb.AppendLine("   + '|' + COALESCE (CBState, '') + '|' + COALESCE (CBPostalCode, '') + '|' + COALESCE (CSAddr1, '') + '|' + COALESCE (CSAddr2, '') ")
            sb.AppendLine("   + '|' + COALESCE (CSAddr3, '') + '|' + COALESCE (CSAddr4, '') + '|' + COALESCE (CSCity, '') + '|' + COALESCE (CSState, '') ")
            sb.AppendLine("   + '|' + COALESCE (CSPostalCode, '')  + '|' + COALESCE (CContact, '') ")
            sb.AppendLine("   + '|' + REPLACE(REPLACE(REPLACE(REPLACE(COALESCE (CPhone, ''), '(', ''), ')', ''), '-', ''), ' ', '') ")
            sb.AppendLine("   + '|' + REPLACE(REPLACE(REPLACE(REPLACE(COALESCE (CAltPhone, ''), '(', ''), ')', ''), '-', ''), ' ', '') ")
            sb.AppendLine("   + '|' + COALESCE (CAltContact, '') + '|' + COALESCE (CAccountNumber, '') + '|' + COALESCE (CJobPO, '') ")
            sb.AppendLine("   + '|' + COALESCE (CJobInvoice, '') + '|' AS NVARCHAR(MAX)) ")
            sb.AppendLine("   AS SearchField ")
            sb.AppendLine("")
            sb.AppendLine("FROM dbo.tblCustomer ")
            sb.AppendLine("WHERE (Deleted = 0) And (RecordType In (0,1,10,11)) And (LEN(CName) > 0);")

        End If

        Return sb.ToString
    End Function

#End Region

End Class
