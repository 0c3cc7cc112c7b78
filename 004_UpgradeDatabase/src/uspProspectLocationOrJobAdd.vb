' Produces the T-SQL for uspProspectLocationOrJobAdd. That procedure adds a child record under the
' tblCustomer row named by @parentclistid and copies the parent's contacts to it. Create_Table_Sql
' builds the text only for version 1.0.183 or later. Most of the child's fields come from the
' parent. Its id, CListID, names and creating login come from the parameters, and its job status,
' type, bill type and schedule come from tblSetup defaults.
Imports System.Text
Public Class uspProspectLocationOrJobAdd
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspProspectLocationOrJobAdd", pSource, pTarget)
		Me.IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.183") Then
			Drop_Object()
			strSql.AppendLine("CREATE PROCEDURE [dbo].[uspProspectLocationOrJobAdd] (@clistid nvarchar(50), @cname nvarchar(4000), @cfullname nvarchar(4000), @login nvarchar(50), @parentclistid nvarchar(50), @isjob int, @newCustId uniqueidentifier = null)")
			strSql.AppendLine("AS")
			strSql.AppendLine("BEGIN")
			strSql.AppendLine("    set nocount on;")
			strSql.AppendLine("    declare @CustomerId uniqueidentifier")
			' The parent's id is read once here and reused for the contact copy. If no row has
			' @parentclistid, the id stays null, the insert selects nothing and the contact copy
			' matches no rows.
			strSql.AppendLine("    Select @CustomerId = CustomerID from tblCustomer WHERE CListID = @parentclistid;")
			' Callers may supply their own id. The procedure returns no result set, so passing
			' @newCustId is the only way for a caller to know the new id.
			strSql.AppendLine("    if @newCustId is null set @newCustId = newid();")
			strSql.AppendLine("    declare @orgtype tinyint;")
			' Only @isjob = 0 gives 11. Any other value, including null (which matches no WHEN),
			' gives 12.
			strSql.AppendLine("    set @orgtype = case @isjob when 0 then 11 else 12 end;")
			strSql.AppendLine("    INSERT INTO tblCustomer (CustomerID, CListID, ParentId, CName, CIsActive, CMktgAllow, CFullName, CClass, CARAccount,")
			strSql.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, RecordType,")
			strSql.AppendLine("        CCompanyName, CSalutation, CFirstName, CMiddleName, CLastName,")
			strSql.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry,")
			strSql.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry,")
			strSql.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact, MarketingId,")
			strSql.AppendLine("        CLocation, CMapCode, CAccountNumber, CResaleNumber, CCreditLimit, CCreateUser,")
			strSql.AppendLine("        CJobStatus, CJobTypeRef, SchedStart, SchedEnd, CJobBillType,")
			strSql.AppendLine("        CPriceLevel, CMemo, CLatitude, CLongitude, CPreferredSendMethod,")
			strSql.AppendLine("        CBAddrCertified, CSAddrCertified, CSBingGood, GlobalTaxCalc)")
			' TOP 1 limits the insert to a single row whatever tblSetup holds. SchedEnd is derived
			' as the setup's default start plus its default duration.
			strSql.AppendLine("    SELECT TOP 1  @newCustId, @clistid, c.CustomerId, @cname, -1, -1, @cfullname, c.CClass, c.CARAccount,")
			strSql.AppendLine("        c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.CSalesTaxCodeRef, c.CItemSalesTaxRef, @orgtype,")
			strSql.AppendLine("        c.CCompanyName, c.CSalutation, c.CFirstName, c.CMiddleName, c.CLastName,")
			strSql.AppendLine("        c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry,")
			strSql.AppendLine("        c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry,")
			strSql.AppendLine("        c.CPhone, c.CAltPhone, c.SMSNumber, c.SMSOptedIn, c.CFax, c.CEMail, c.CSEMail, c.CContact, c.CAltContact, c.MarketingId,")
			strSql.AppendLine("        c.CLocation, c.CMapCode, c.CAccountNumber, c.CResaleNumber, c.CCreditLimit, @login,")
			strSql.AppendLine("        s.DCJobStatus, s.DCJobTypeRef, s.DSchedStart, (s.DSchedStart + s.DSchedDuration), s.DCJobBillType,")
			strSql.AppendLine("        c.CPriceLevel, c.CMemo, c.CLatitude, c.CLongitude, c.CPreferredSendMethod,")
			strSql.AppendLine("        c.CBAddrCertified, c.CSAddrCertified, c.CSBingGood, c.GlobalTaxCalc")
			strSql.AppendLine("    FROM tblCustomer AS c, tblSetup AS s")
			strSql.AppendLine("    WHERE CListID = @parentclistid;")
			strSql.AppendLine("    insert into dbo.tblContact  ([CustomerId],[ACName],[ACType],[ACPhone])")
			' This runs after the insert. Every contact of the parent is duplicated with its name,
			' type and phone, owned by the new record's id.
			strSql.AppendLine("        Select @newCustId,[ACName],[ACType],[ACPhone] from dbo.tblContact where CustomerId = @CustomerID")
			strSql.AppendLine("END;")

		End If

		Return strSql.ToString()
	End Function

End Class
