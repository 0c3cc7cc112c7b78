' From version 1.0.200 on, builds a view of active, undeleted tblCustomer rows flagged for the
' waiting list. It adds display text for job status and record type, the parent's full name, a
' combined service-address line, and values from totals, count, marketing, user and
' scheduler-color lookups. Drop_Object is called only when the version gate passes; older versions
' get an empty string.
Imports System.Text

Public Class vwWaitingList
	Inherits TableBase
	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("vwWaitingList", pSource, pTarget)
		IsView = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim strSql As New StringBuilder

		If New Version(pCheckVerision) >= New Version("1.0.200") Then

			Me.Drop_Object()

			strSql.AppendLine("CREATE VIEW [dbo].[vwWaitingList] AS")
			strSql.AppendLine("SELECT c.CustomerId, c.ParentId, c.CListID, c.CEditSequence, c.Converted, c.CConvertedCListID, c.ConvertedToId, c.CStatus, c.CName, c.CIsActive, c.CClass, c.CCompanyName, c.CSalutation,")
			strSql.AppendLine("    c.CFirstName, c.CMiddleName, c.CLastName, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4,")
			strSql.AppendLine("    c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CSEMail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.COpenBalance,")
			strSql.AppendLine("    c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CResaleNumber, c.CAccountNumber, c.CCreditLimit, c.CPreferredSendMethod, c.CPriceLevel,")
			' The status number is replaced by text under the same CJobStatus column name, so
			' readers of the view receive a string. The value 6, any other unlisted value and NULL
			' all map to 'Undefined'.
			strSql.AppendLine("       case when c.CJobStatus = 0 then 'Pending'")
			strSql.AppendLine("    		when c.CJobStatus = 1 then 'Active'")
			strSql.AppendLine("    		when c.CJobStatus = 2 then 'Cancelled'")
			strSql.AppendLine("    		when c.CJobStatus = 3 then 'Financial Hold'")
			strSql.AppendLine("    		when c.CJobStatus = 4 then 'Completed'")
			strSql.AppendLine("    		when c.CJobStatus = 5 then 'Not Awarded'")
			strSql.AppendLine("    		when c.CJobStatus = 7 then 'Pending Renewal'")
			strSql.AppendLine("    		when c.CJobStatus = 8 then 'Awarded'")
			strSql.AppendLine("    		else")
			strSql.AppendLine("    		'Undefined'")
			strSql.AppendLine("    		end as ")
			strSql.AppendLine("    CJobStatus, c.CJobStartDate, c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, c.CJobCustPO, c.CJobDesc, c.CJobTypeRef, ")
			strSql.AppendLine("    c.CJobInvoice, c.CTargetPest, c.CMktgAllow, c.MarketingId, c.SchedUserId, u.UInitial, c.SchedDate, c.SchedStart, c.SchedEnd, c.SchedRecur, c.SchedRecurOpt1, c.SchedRecurOpt2,")
			strSql.AppendLine("    c.SchedRecurDesc, c.SchedCallAhead, c.SchedConfirmed, c.SchedWaitingList, c.SchedWaitingListInst, c.SchedWaitingListDateAdded, c.SchedColor, ")
			strSql.AppendLine("    c.CUDF1, c.CUDF2, c.CUDF3, c.CUDF4, c.CUDF5, c.CUDF6, c.CUDF7, c.CUDF8, c.CUDF9, c.CUDF10, c.CUDF11, c.CUDF12, ")
			strSql.AppendLine("    c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12, ")
			strSql.AppendLine("    c.CCreateDateTime, c.CCreateUser, c.CJobBillType, c.CWebLogin, c.CWebPwd, c.RecordType, ")
			' RecordTypeText maps 0, 1, 2, 10, 11 and 12, and any other value gives 'Undefined'.
			' The numeric RecordType is still returned alongside it.
			strSql.AppendLine("       case when c.RecordType = 0 then 'Customer'")
			strSql.AppendLine("    		when c.RecordType = 1 then 'Location'")
			strSql.AppendLine("    		when c.RecordType = 2 then 'Job'")
			strSql.AppendLine("    		when c.RecordType = 10 then 'Prospect'")
			strSql.AppendLine("    		when c.RecordType = 11 then 'Prospect Location'")
			strSql.AppendLine("    		when c.RecordType = 12 then 'Prospect Job'")
			strSql.AppendLine("    		else")
			strSql.AppendLine("    		'Undefined'")
			strSql.AppendLine("    		end as ")
			strSql.AppendLine("    RecordTypeText, c.CFullName, ")
			' A parent name longer than 255 characters is cut to 252 characters plus '...',
			' exactly 255, so it fits the varchar(255) conversion. A 300-character name becomes
			' its first 252 characters and the ellipsis. With no parent row the value is NULL.
			strSql.AppendLine("       Convert(varchar(255), case when LEN(p.CFullName) > 255 then LEFT(p.CFullName, 252) + '...'")
			strSql.AppendLine("    		else")
			strSql.AppendLine("    		p.CFullName")
			strSql.AppendLine("    		end) as ")
			strSql.AppendLine("    ParentFullName, c.TmTravelStart, c.TmTravelEnd, c.TmTravelMins, c.TmJobStart, c.TmJobEnd, c.TmJobMins, ")
			strSql.AppendLine("    c.TmOtherStart, c.TmOtherEnd, c.TmOtherMins, c.TmOtherDesc, c.CARAccount, c.CAlertColor, c.CAlertMessage, c.CLocation, c.CMapCode, ")
			strSql.AppendLine("    m.MCampaign as CMktgCampaign,vwLastServiceDate.MaxOfCompleteDate, c.Deleted,")
			' CSAddress joins city, state and postal code with single spaces after turning NULLs
			' into '', then trims the ends. City 'Austin', state NULL and zip '78701' give 'Austin
			' 78701' with two inner spaces, because only the outer spaces are trimmed.
			strSql.AppendLine("    RTRIM(LTRIM(ISNULL(c.CSCity, '') + ' ' + ISNULL(c.CSState, '') + ' ' + ISNULL(c.CSPostalCode, ''))) AS CSAddress, tblSetupJobException.JobException, vwJobTotals.Total AS JobAmount, ")
			' COALESCE reports 0 when a count view has no row for the customer.
			strSql.AppendLine("    COALESCE(vwPOsToBeReceivedCount.POsToBeReceived, 0) AS POsToBeReceived, COALESCE(vwBillableItemsCount.BillableItems, 0) AS BillableItems, ")
			strSql.AppendLine("    schedColor.ColorKey as SchedCategory")
			strSql.AppendLine("FROM tblCustomer AS c LEFT OUTER JOIN ")
			strSql.AppendLine("    tblCustomer AS p ON p.CustomerId = c.ParentId LEFT OUTER JOIN ")
			strSql.AppendLine("    tblSetupJobException ON c.JobExceptionId = tblSetupJobException.Id LEFT OUTER JOIN ")
			' vwLastServiceDate is matched on ParentId, so all rows sharing a parent get the same
			' MaxOfCompleteDate.
			strSql.AppendLine("    vwLastServiceDate ON vwLastServiceDate.ParentId = c.ParentId LEFT OUTER JOIN ")
			strSql.AppendLine("    vwJobTotals ON c.CustomerId = vwJobTotals.CustomerId LEFT OUTER JOIN ")
			strSql.AppendLine("    vwPOsToBeReceivedCount ON c.CustomerId = vwPOsToBeReceivedCount.CustomerId LEFT OUTER JOIN ")
			strSql.AppendLine("    vwBillableItemsCount ON c.CustomerId = vwBillableItemsCount.CustomerId LEFT OUTER JOIN ")
			strSql.AppendLine("    tblMarketing AS m ON m.MarketingId = c.MarketingId LEFT OUTER JOIN ")
			strSql.AppendLine("    tblUser AS u ON c.SchedUserId = u.UserId LEFT OUTER JOIN ")
			' Here ColorType = 0 is part of the join condition, so a color of another type leaves
			' SchedCategory NULL instead of removing the row.
			strSql.AppendLine("    tblSetupSchedulerColor as schedColor ON c.SchedColor = schedColor.ColorValue AND schedColor.ColorType = 0")
			' Flags are compared with -1, so a row is kept only when Deleted is 0 and both
			' SchedWaitingList and CIsActive equal -1. A stored 1 does not qualify.
			strSql.AppendLine("WHERE (c.Deleted = 0) AND (c.SchedWaitingList = -1) AND (c.CIsActive = -1);")

		End If

		Return strSql.ToString

	End Function

End Class
