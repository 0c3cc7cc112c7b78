''' <summary>
''' Generates a customer search view over non-deleted tblCustomer rows, with the marketing campaign
''' name and job exception table left-joined in. It follows the same constructor, version gate
''' (1.0.180) and Drop_Object order as the other view builders. Coded job status and record type
''' values are turned into text, service city/state/zip is combined, and many text fields are packed
''' into one pipe-delimited SearchField.
''' </summary>
Public Class vwSearchAllWithoutLastServiceDate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSearchAllWithoutLastServiceDate", pSource, pTarget)
        IsView = True

    End Sub

    Public Overloads Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sSql As New System.Text.StringBuilder

        ' Comparison is numeric per part: "1.0.200" builds the view, while "1.0.99" and "1.0"
        ' return no statement.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.180") Then
            Drop_Object()

            sSql.AppendLine("CREATE VIEW [dbo].[vwSearchAllWithoutLastServiceDate] AS")
            sSql.AppendLine("SELECT CustomerId, tblCustomer.ParentId, CListID, CEditSequence, Converted, CConvertedCListID, ConvertedToId, CStatus, CName, CIsActive, CClass, CCompanyName, CSalutation,")
            sSql.AppendLine("    CFirstName, CMiddleName, CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry, CSAddr1, CSAddr2, CSAddr3, CSAddr4,")
            sSql.AppendLine("    CSCity, CSState, CSPostalCode, CSCountry, CPhone, CAltPhone, CFax, CEMail, CSEMail, CContact, CAltContact, CTypeRef, CTermsRef, CSalesRepRef, COpenBalance,")
            sSql.AppendLine("    CSalesTaxCodeRef, CItemSalesTaxRef, CResaleNumber, CAccountNumber, CCreditLimit, CPreferredSendMethod, CPriceLevel,")
            ' Status 6 is not listed, so it falls to 'Undefined', as do NULL and any other
            ' unlisted code. The result keeps the name CJobStatus, so consumers receive text where
            ' the table holds a number.
            sSql.AppendLine("       case when CJobStatus = 0 then 'Pending'")
            sSql.AppendLine("    		when CJobStatus = 1 then 'Active'")
            sSql.AppendLine("    		when CJobStatus =2 then 'Cancelled'")
            sSql.AppendLine("    		when CJobStatus =3 then 'Financial Hold'")
            sSql.AppendLine("    		when CJobStatus = 4 then 'Completed'")
            sSql.AppendLine("    		when CJobStatus = 5 then 'Not Awarded'")
            sSql.AppendLine("    		when CJobStatus = 7 then 'Pending Renewal'")
            sSql.AppendLine("    		when CJobStatus = 8 then 'Awarded'")
            sSql.AppendLine("    		else")
            sSql.AppendLine("    		'Undefined'")
            sSql.AppendLine("    		 end as ")
            sSql.AppendLine("     CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobCustPO, CJobDesc, CJobTypeRef, ")
            sSql.AppendLine("    CJobInvoice, CTargetPest, CMktgAllow, tblCustomer.MarketingId, SchedUserId, SchedDate, SchedStart, SchedEnd, SchedRecur, SchedRecurOpt1, SchedRecurOpt2,")
            sSql.AppendLine("    SchedRecurDesc, SchedCallAhead, SchedConfirmed, SchedWaitingList, SchedWaitingListInst, SchedColor, CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7,")
            sSql.AppendLine("    CUDF8, CUDF9, CUDF10, CUDF11, CUDF12, JUDF1, JUDF2, JUDF3, JUDF4, JUDF5, JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12, CCreateDateTime,")
            sSql.AppendLine("    CCreateUser, CJobBillType, CWebLogin, CWebPwd, RecordType, ")
            ' RecordType is selected both raw (just above) and as RecordTypeText. Callers can
            ' filter on the code and display the label; unlisted codes read 'Undefined'.
            sSql.AppendLine("       case when RecordType = 0 then 'Customer'")
            sSql.AppendLine("    		when RecordType = 1 then 'Location'")
            sSql.AppendLine("    		when RecordType = 2 then 'Job'")
            sSql.AppendLine("    		when RecordType = 10 then 'Prospect'")
            sSql.AppendLine("    		when RecordType = 11 then 'Prospect Location'")
            sSql.AppendLine("    		when RecordType = 12 then 'Prospect Job'")
            sSql.AppendLine("    		else")
            sSql.AppendLine("    		'Undefined'")
            sSql.AppendLine("    		end as ")
            sSql.AppendLine("    RecordTypeText, CFullName, TmTravelStart, TmTravelEnd, TmTravelMins, TmJobStart, TmJobEnd, TmJobMins, ")
            sSql.AppendLine("    TmOtherStart, TmOtherEnd, TmOtherMins, TmOtherDesc, CARAccount, CAlertColor, CAlertMessage, CLocation, CMapCode,m.MCampaign as CMktgCampaign, ")
            sSql.AppendLine("    JobException, tblCustomer.Deleted,")

            ' Each NULL part becomes empty before joining, and only the outer spaces are trimmed.
            ' With NULL city, state 'ST' and zip '12345' the result is 'ST 12345'; with a NULL
            ' state it is 'City  12345' with a double space.
            sSql.AppendLine("    RTRIM(LTRIM(ISNULL(CSCity, '') + ' ' + ISNULL(CSState, '') + ' ' + ISNULL(CSPostalCode, ''))) AS CSAddress,")

            ' COALESCE keeps one NULL field from turning the whole concatenation NULL. Every
            ' value, empty or not, sits between '|' marks, so field boundaries are kept and the
            ' string starts and ends with '|'. The CAST fixes the column type as NVARCHAR(MAX).
            sSql.AppendLine("    CAST('|' + COALESCE (CName, '') + '|' + COALESCE (CCompanyName, '') + '|' + COALESCE (CLastName, '') + '|' + COALESCE (CBAddr1, '')")
            sSql.AppendLine("    + '|' + COALESCE (CBAddr2, '') + '|' + COALESCE (CBAddr3, '') + '|' + COALESCE (CBAddr4, '') + '|' + COALESCE (CBCity, '')")
            sSql.AppendLine("    + '|' + COALESCE (CBState, '') + '|' + COALESCE (CBPostalCode, '') + '|' + COALESCE (CSAddr1, '') + '|' + COALESCE (CSAddr2, '')")
            sSql.AppendLine("    + '|' + COALESCE (CSAddr3, '') + '|' + COALESCE (CSAddr4, '') + '|' + COALESCE (CSCity, '') + '|' + COALESCE (CSState, '')")
            sSql.AppendLine("    + '|' + COALESCE (CSPostalCode, '')  + '|' + COALESCE (CPhone, '') + '|' + COALESCE (CAltPhone, '') + '|' + COALESCE (CContact, '')")
            sSql.AppendLine("    + '|' + COALESCE (CAltContact, '') + '|' + COALESCE (CAccountNumber, '') + '|' + COALESCE (CJobPO, '') + '|' + COALESCE (CJobCustPO, '') + '|' + COALESCE (CJobInvoice, '')")
            sSql.AppendLine("    + '|' + COALESCE (CEMail, '') + '|' + COALESCE (CSEMail, '') + '|' AS NVARCHAR(MAX)) AS SearchField")
            ' Both joins are LEFT, so customers with no matching tblMarketing or
            ' tblSetupJobException row still appear, with CMktgCampaign NULL.
            sSql.AppendLine("FROM dbo.tblCustomer left join ")
            sSql.AppendLine("     tblMarketing m on m.MarketingId = dbo.tblCustomer.MarketingId left join ")
            sSql.AppendLine("     tblSetupJobException e on e.Id = tblCustomer.JobExceptionId ")
            sSql.AppendLine("WHERE (Deleted = 0);")
        End If

        ' An empty result means the version was below 1.0.180 and Drop_Object was not called.
        Return sSql.ToString

    End Function

End Class
