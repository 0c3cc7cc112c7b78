' Generates the T-SQL for uspProspectLocationFromLocation. That procedure copies a location row of
' tblCustomer into a new prospect location and places it under the prospect that the location's
' parent customer was converted into. Create_Table_Sql emits the text only for version 1.0.183 or
' later and otherwise returns an empty string. The procedure finds the prospect parent through the
' ConvertedToId value that uspProspectFromCustomer writes, so that procedure must already have run
' for the parent customer.
Imports System.Text
Public Class uspProspectLocationFromLocation
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspProspectLocationFromLocation", pSource, pTarget)
		Me.IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		' This uses the same numeric version gate as the customer procedure: 1.0.183 and above
		' build the script, while lower versions skip Drop_Object and return an empty string.
		If New Version(pCheckVerision) >= New Version("1.0.183") Then
			Drop_Object()
			strSql.AppendLine("CREATE PROCEDURE [dbo].[uspProspectLocationFromLocation] (@locationid uniqueidentifier, @login nvarchar(255))")
			strSql.AppendLine("AS")
			strSql.AppendLine("BEGIN")
			strSql.AppendLine("    set nocount on;")
			strSql.AppendLine("")
			strSql.AppendLine("    -- guid for customer record")
			strSql.AppendLine("    declare @prospectid uniqueidentifier")
			strSql.AppendLine("    set @prospectid = newid()")
			strSql.AppendLine("")
			strSql.AppendLine("    -- guid of parent record")
			strSql.AppendLine("    declare @parentId uniqueidentifier")
			' The lookup takes two hops. The location's ParentId gives the customer p, and the
			' prospect is the row whose ConvertedToId equals p's CustomerId. If several prospects
			' were converted from the same customer, assigning a variable from the SELECT keeps
			' one of them in no defined order.
			strSql.AppendLine("    select @parentId = prospect.CustomerId")
			strSql.AppendLine("        from tblCustomer as c inner join tblCustomer as p on c.ParentId = p.CustomerId")
			strSql.AppendLine("            inner join tblCustomer as prospect on p.CustomerId = prospect.ConvertedToId")
			strSql.AppendLine("        where c.CustomerId = @locationid;")
			strSql.AppendLine("")
			strSql.AppendLine("    -- make sure @parentId is not null")
			' Severity 16 reaches the client as an error. The return then stops the procedure
			' before the insert, so no row is created and no id is selected when the parent
			' customer has no converted prospect.
			strSql.AppendLine("    if (@parentId is null) begin")
			strSql.AppendLine("        raiserror ('Parent record not found for location.', 16, 1);")
			strSql.AppendLine("        return;")
			strSql.AppendLine("    end")
			strSql.AppendLine("")
			strSql.AppendLine("    declare @clistid nvarchar(50)")
			' The 36-character GUID text plus 'P' is 37 characters, within nvarchar(50).
			strSql.AppendLine("    set @clistid = 'P' + cast(@prospectid as nvarchar(49))")
			strSql.AppendLine("")
			strSql.AppendLine("    -- convert udf also")
			strSql.AppendLine("    declare @udf int")
			' An empty tblSetupUDF leaves @udf null, and every UDF CASE below then yields null,
			' the same result as a 0 setting.
			strSql.AppendLine("    select @udf = PUDFtoCUDF from tblSetupUDF")
			strSql.AppendLine("")
			strSql.AppendLine("    -- insert the new customer record")
			strSql.AppendLine("    insert into tblCustomer (CustomerId, ParentId, CListID, CName, CIsActive, CClass, CCompanyName,")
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
			' ParentId takes the prospect found above, RecordType becomes 11 and CStatus becomes
			' 'Location'. CConvertedCListID and ConvertedToId keep the source location's CListID
			' and CustomerId.
			strSql.AppendLine("    select @prospectid, @parentId, @clistid, CName, -1, CClass, CCompanyName,")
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
			strSql.AppendLine("        @login, 11, CARAccount, CLocation, CMapCode,")
			strSql.AppendLine("        CListID, CustomerId, -1, 'Location', CPriceLevel, CMemo, CLatitude, CLongitude, CPreferredSendMethod,")
			strSql.AppendLine("        CBAddrCertified, CSAddrCertified, CSBingGood, GlobalTaxCalc")
			strSql.AppendLine("    from tblCustomer ")
			' Only a RecordType 1 row is copied. An id of another type whose parent has a
			' converted prospect passes the parent check but inserts nothing, while @prospectid is
			' still returned.
			strSql.AppendLine("    where CustomerId = @locationid and RecordType = 1;")
			strSql.AppendLine("")
			strSql.AppendLine("    -- return the new id")
			strSql.AppendLine("    select @prospectid;")
			strSql.AppendLine("")
			strSql.AppendLine("END")
		End If

		Return strSql.ToString()
	End Function

End Class
