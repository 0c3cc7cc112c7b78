' Builds the CREATE VIEW script for vwSearchAll, a wide customer search source. It adds readable
' job status and record type text, a combined service city line, the campaign name, the last
' service date, and one pipe-delimited SearchField spanning names, addresses, phones, contacts,
' reference numbers and e-mails. Create_Table_Sql produces the script only when pCheckVerision is
' 1.0.180 or later, calling Drop_Object first. Below that version it returns an empty string and
' calls nothing. The script is returned, not executed.
Imports System.Text
Imports BriveNia.Utils
Imports BriveNia.MiroRia

Public Class vwSearchAll
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSearchAll", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lSql As New StringBuilder

        ' System.Version compares each part numerically, so '1.0.99' is below 1.0.180 and '1.1.0'
        ' is above it.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.180") Then
            Drop_Object()

            lSql.AppendLine("CREATE VIEW [dbo].[vwSearchAll] AS")
            ' ParentId and MarketingId are qualified with tblCustomer because, as the joins show,
            ' vwLastServiceDate and tblMarketing also have those columns, so an unqualified
            ' reference would be ambiguous.
            lSql.AppendLine("SELECT CustomerId, tblCustomer.ParentId, CListID, CEditSequence, Converted, CConvertedCListID, ConvertedToId, CStatus, CName, CIsActive, CClass, CCompanyName, CSalutation,")
            lSql.AppendLine("    CFirstName, CMiddleName, CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry, CSAddr1, CSAddr2, CSAddr3, CSAddr4,")
            lSql.AppendLine("    CSCity, CSState, CSPostalCode, CSCountry, CPhone, CAltPhone, CFax, CEMail, CSEMail, CContact, CAltContact, CTypeRef, CTermsRef, CSalesRepRef, COpenBalance,")
            lSql.AppendLine("    CSalesTaxCodeRef, CItemSalesTaxRef, CResaleNumber, CAccountNumber, CCreditLimit, CPreferredSendMethod, CPriceLevel,")
            ' The numeric CJobStatus is replaced by text under the same column name: 0 Pending, 1
            ' Active, 2 Cancelled, 3 Financial Hold, 4 Completed, 5 Not Awarded, 7 Pending
            ' Renewal, 8 Awarded. The value 6, NULL and any other value show 'Undefined'.
            lSql.AppendLine("       case when CJobStatus = 0 then 'Pending'")
            lSql.AppendLine("    		when CJobStatus = 1 then 'Active'")
            lSql.AppendLine("    		when CJobStatus =2 then 'Cancelled'")
            lSql.AppendLine("    		when CJobStatus =3 then 'Financial Hold'")
            lSql.AppendLine("    		when CJobStatus = 4 then 'Completed'")
            lSql.AppendLine("    		when CJobStatus = 5 then 'Not Awarded'")
            lSql.AppendLine("    		when CJobStatus = 7 then 'Pending Renewal'")
            lSql.AppendLine("    		when CJobStatus = 8 then 'Awarded'")
            lSql.AppendLine("    		else")
            lSql.AppendLine("    		'Undefined'")
            lSql.AppendLine("    		 end as ")
            lSql.AppendLine("     CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobCustPO, CJobDesc, CJobTypeRef, ")
            lSql.AppendLine("    CJobInvoice, CTargetPest, CMktgAllow, tblCustomer.MarketingId, SchedUserId, SchedDate, SchedStart, SchedEnd, SchedRecur, SchedRecurOpt1, SchedRecurOpt2,")
            lSql.AppendLine("    SchedRecurDesc, SchedCallAhead, SchedConfirmed, SchedWaitingList, SchedWaitingListInst, SchedColor, CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7,")
            lSql.AppendLine("    CUDF8, CUDF9, CUDF10, CUDF11, CUDF12, JUDF1, JUDF2, JUDF3, JUDF4, JUDF5, JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12, CCreateDateTime,")
            lSql.AppendLine("    CCreateUser, CJobBillType, CWebLogin, CWebPwd, RecordType, ")
            ' RecordType stays numeric and RecordTypeText is added beside it. Values outside 0, 1,
            ' 2, 10, 11 and 12, including NULL, show 'Undefined'.
            lSql.AppendLine("       case when RecordType = 0 then 'Customer'")
            lSql.AppendLine("    		when RecordType = 1 then 'Location'")
            lSql.AppendLine("    		when RecordType = 2 then 'Job'")
            lSql.AppendLine("    		when RecordType = 10 then 'Prospect'")
            lSql.AppendLine("    		when RecordType = 11 then 'Prospect Location'")
            lSql.AppendLine("    		when RecordType = 12 then 'Prospect Job'")
            lSql.AppendLine("    		else")
            lSql.AppendLine("    		'Undefined'")
            lSql.AppendLine("    		end as ")
            lSql.AppendLine("    RecordTypeText, CFullName, TmTravelStart, TmTravelEnd, TmTravelMins, TmJobStart, TmJobEnd, TmJobMins, ")
            lSql.AppendLine("    TmOtherStart, TmOtherEnd, TmOtherMins, TmOtherDesc, CARAccount, CAlertColor, CAlertMessage, CLocation, CMapCode, m.MCampaign as CMktgCampaign, ")
            lSql.AppendLine("    JobException, vwLastServiceDate.MaxOfCompleteDate, tblCustomer.Deleted,")
            ' Each part goes through ISNULL before trimming. For example, a NULL city with state
            ' 'TX' and zip '75001' becomes ' TX 75001' and then 'TX 75001'. All three NULL give an
            ' empty string.
            lSql.AppendLine("    RTRIM(LTRIM(ISNULL(CSCity, '') + ' ' + ISNULL(CSState, '') + ' ' + ISNULL(CSPostalCode, ''))) AS CSAddress,")
            ' Every field is COALESCEd to '' and has a pipe on each side, so a NULL field leaves
            ' '||'. A pattern such as '%|Smith|%' therefore matches a whole field rather than part
            ' of one. The result is typed NVARCHAR(MAX).
            lSql.AppendLine("    CAST('|' + COALESCE (CName, '') + '|' + COALESCE (CCompanyName, '') + '|' + COALESCE (CLastName, '') + '|' + COALESCE (CBAddr1, '')")
            lSql.AppendLine("    + '|' + COALESCE (CBAddr2, '') + '|' + COALESCE (CBAddr3, '') + '|' + COALESCE (CBAddr4, '') + '|' + COALESCE (CBCity, '')")
            lSql.AppendLine("    + '|' + COALESCE (CBState, '') + '|' + COALESCE (CBPostalCode, '') + '|' + COALESCE (CSAddr1, '') + '|' + COALESCE (CSAddr2, '')")
            lSql.AppendLine("    + '|' + COALESCE (CSAddr3, '') + '|' + COALESCE (CSAddr4, '') + '|' + COALESCE (CSCity, '') + '|' + COALESCE (CSState, '')")
            lSql.AppendLine("    + '|' + COALESCE (CSPostalCode, '')  + '|' + COALESCE (CPhone, '') + '|' + COALESCE (CAltPhone, '') + '|' + COALESCE (CContact, '')")
            lSql.AppendLine("    + '|' + COALESCE (CAltContact, '') + '|' + COALESCE (CAccountNumber, '') + '|' + COALESCE (CJobPO, '') + '|' + COALESCE (CJobCustPO, '') + '|' + COALESCE (CJobInvoice, '')")
            lSql.AppendLine("    + '|' + COALESCE (CEMail, '') + '|' + COALESCE (CSEMail, '') + '|' AS NVARCHAR(MAX)) AS SearchField")
            ' Left joins keep customers that have no last-service row, no campaign or no job
            ' exception.
            lSql.AppendLine("FROM dbo.tblCustomer left join")
            lSql.AppendLine("     dbo.vwLastServiceDate on vwLastServiceDate.ParentId = dbo.tblCustomer.ParentId left join")
            lSql.AppendLine("     tblMarketing m on m.MarketingId = dbo.tblCustomer.MarketingId left join")
            lSql.AppendLine("     tblSetupJobException e on e.Id = tblCustomer.JobExceptionId")
            ' Only undeleted customers are searchable.
            lSql.AppendLine("WHERE (Deleted = 0);")

        End If

        Return lSql.ToString

    End Function

End Class
