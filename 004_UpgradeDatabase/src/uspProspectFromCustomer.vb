' Builds the T-SQL that creates the uspProspectFromCustomer stored procedure. That procedure
' copies one customer row of tblCustomer into a new prospect row and returns the new row's id. The
' constructor hands the procedure name and both databases to TableBase. Create_Table_Sql is the
' only generator, and it emits SQL only when the checked version is 1.0.183 or later.
' uspProspectLocationFromLocation finds a location's prospect parent through the ConvertedToId
' link that this procedure writes, so customers must be converted before their locations.
Imports System.Text
Public Class uspProspectFromCustomer
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspProspectFromCustomer", pSource, pTarget)
		Me.IsProc = True
	End Sub

	''' <summary>
	''' System.Version compares each part as a number, so "1.0.190" passes and "1.0.99" fails
	''' because 99 &lt; 183. A failing check skips Drop_Object and returns an empty string. A string
	''' that is not a version makes the Version constructor throw.
	''' </summary>
	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.183") Then
			Drop_Object()
			strSql.AppendLine("CREATE PROCEDURE [dbo].[uspProspectFromCustomer] (@customerid uniqueidentifier, @login nvarchar(255))")
			strSql.AppendLine("AS")
			strSql.AppendLine("BEGIN")
			strSql.AppendLine("    set nocount on;")
			strSql.AppendLine("")
			strSql.AppendLine("    -- guid for customer record")
			strSql.AppendLine("    declare @prospectid uniqueidentifier")
			strSql.AppendLine("    set @prospectid = newid()")
			strSql.AppendLine("")
			strSql.AppendLine("    declare @clistid nvarchar(50)")
			' A GUID cast to text is 36 characters, so adding the 'P' prefix gives 37, which fits
			' in the nvarchar(50) CListID.
			strSql.AppendLine("    set @clistid = 'P' + cast(@prospectid as nvarchar(49))")
			strSql.AppendLine("")
			strSql.AppendLine("    -- convert udf also")
			strSql.AppendLine("    declare @udf int")
			' If tblSetupUDF has no rows, @udf stays null. Since null <> 0 is not true, every CASE
			' below then nulls all twelve UDF columns, exactly as a 0 setting does.
			strSql.AppendLine("    select @udf = PUDFtoCUDF from tblSetupUDF")
			strSql.AppendLine("")
			strSql.AppendLine("    -- insert the new customer record")
			strSql.AppendLine("    insert into tblCustomer (CustomerId, CListID, CName, CIsActive, CClass, CCompanyName,")
			strSql.AppendLine("        CSalutation, CFirstName, CMiddleName, CLastName,")
			strSql.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry,")
			strSql.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry,")
			strSql.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact,")
			strSql.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, CAccountNumber, CResaleNumber, CCreditLimit,")
			strSql.AppendLine("        CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobDesc, CJobTypeRef, CJobInvoice,")
			strSql.AppendLine("        CTargetPest, CMktgAllow, MarketingId,")
			strSql.AppendLine("        CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12,")
			strSql.AppendLine("        CCreateUser, RecordType, CARAccount, CLocation, CMapCode,")
			strSql.AppendLine("        CConvertedCListID, ConvertedToId, Converted, CStatus, CPriceLevel, CMemo, CLatitude, CLongitude, CPreferredSendMethod,")
			strSql.AppendLine("        CBAddrCertified, CSAddrCertified, CSBingGood, GlobalTaxCalc)")
			' The insert and select lists must stay aligned one to one. The prospect gets
			' CIsActive -1, CJobStatus 0, CMktgAllow -1, RecordType 10 and Converted -1.
			' CConvertedCListID and ConvertedToId keep the source row's CListID and CustomerId,
			' which is the link the location procedure later follows.
			strSql.AppendLine("    select @prospectid, @clistid, CName, -1, CClass, CCompanyName,")
			strSql.AppendLine("        CSalutation, CFirstName, CMiddleName, CLastName,")
			strSql.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry,")
			strSql.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry,")
			strSql.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact,")
			strSql.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, CAccountNumber, CResaleNumber, CCreditLimit,")
			strSql.AppendLine("        CNote, 0, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobDesc, CJobTypeRef, CJobInvoice,")
			strSql.AppendLine("        CTargetPest, -1, MarketingId,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF1 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF2 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF3 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF4 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF5 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF6 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF7 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF8 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF9 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF10 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF11 else null end,")
			strSql.AppendLine("        case when @udf <> 0 then CUDF12 else null end,")
			strSql.AppendLine("        @login, 10, CARAccount, CLocation, CMapCode,")
			strSql.AppendLine("        CListID, CustomerId, -1, 'Customer', CPriceLevel, CMemo, CLatitude, CLongitude, CPreferredSendMethod,")
			strSql.AppendLine("        CBAddrCertified, CSAddrCertified, CSBingGood, GlobalTaxCalc")
			strSql.AppendLine("    from tblCustomer")
			' Only a RecordType 0 row is copied. When @customerid matches no such row, nothing is
			' inserted, yet the newly generated @prospectid is still selected and returned.
			strSql.AppendLine("    where CustomerId = @customerid and RecordType = 0;")
			strSql.AppendLine("")
			strSql.AppendLine("    -- return the new id")
			strSql.AppendLine("    select @prospectid;")
			strSql.AppendLine("")
			strSql.AppendLine("END")
		End If

		Return strSql.ToString()
	End Function

End Class
