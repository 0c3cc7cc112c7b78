' Builds the script for a view over non-deleted customers, locations, jobs and their prospect
' forms that adds readable status and record-type text, the parent's full name, the marketing
' campaign and one pipe-delimited SearchKey. The constructor registers the name and both databases
' with TableBase and sets IsView. Create_Table_Sql calls Drop_Object and returns the script only
' from version 1.0.195 on, otherwise an empty string.
Imports SSSettings.Common

Public Class vwSchedulerSearch
    Inherits TableBase


    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSchedulerSearch", pSource, pTarget)
        Me.IsView = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim strSql As New Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.195") Then
            Drop_Object()
            ' CREATE VIEW fails if a referenced table is missing, so tblCustomer, tblMarketing and
            ' tblSetupJobException must already exist when this runs.
            strSql.AppendLine("Create view [vwSchedulerSearch] as ")
            ' Columns are named one by one, so a tblCustomer column absent from this list is not
            ' in the view.
            strSql.AppendLine("SELECT c.CustomerId, c.CName, c.CFullName, p.CFullName as ParentFullName, c.PendingForQB, c.CIsActive, c.RecordType, ")
            strSql.AppendLine("	c.ParentId, c.CListID, c.CEditSequence, c.Converted, c.CConvertedCListID, c.ConvertedToId, c.CStatus, c.CClass, c.CCompanyName, c.CSalutation,")
            strSql.AppendLine("	c.CFirstName, c.CMiddleName, c.CLastName, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4,")
            strSql.AppendLine("	c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CSEMail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.COpenBalance,")
            strSql.AppendLine("	c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CResaleNumber, c.CAccountNumber, c.CCreditLimit, c.CPreferredSendMethod, c.CPriceLevel,")
            ' The numeric CJobStatus is replaced by text under the same column name; 6, any
            ' unlisted value and NULL all read 'Undefined'.
            strSql.AppendLine("		case when c.CJobStatus = 0 then 'Pending'")
            strSql.AppendLine("			when c.CJobStatus = 1 then 'Active'")
            strSql.AppendLine("			when c.CJobStatus = 2 then 'Cancelled'")
            strSql.AppendLine("			when c.CJobStatus = 3 then 'Financial Hold'")
            strSql.AppendLine("			when c.CJobStatus = 4 then 'Completed'")
            strSql.AppendLine("			when c.CJobStatus = 5 then 'Not Awarded'")
            strSql.AppendLine("			when c.CJobStatus = 7 then 'Pending Renewal'")
            strSql.AppendLine("			when c.CJobStatus = 8 then 'Awarded'")
            strSql.AppendLine("			else")
            strSql.AppendLine("			'Undefined'")
            strSql.AppendLine("			end as ")
            strSql.AppendLine("	CJobStatus, c.CJobStartDate, c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, c.CJobCustPO, c.CJobDesc, c.CJobTypeRef, ")
            strSql.AppendLine("	c.CJobInvoice, c.CTargetPest, c.CMktgAllow, c.MarketingId, c.SchedUserId, c.SchedDate, c.SchedStart, c.SchedEnd, c.SchedRecur, c.SchedRecurOpt1, c.SchedRecurOpt2,")
            strSql.AppendLine("	c.SchedRecurDesc, c.SchedCallAhead, c.SchedConfirmed, c.SchedWaitingList, c.SchedWaitingListInst, c.SchedColor, c.CUDF1, c.CUDF2, c.CUDF3, c.CUDF4, c.CUDF5, c.CUDF6, c.CUDF7,")
            strSql.AppendLine("	c.CUDF8, c.CUDF9, c.CUDF10, c.CUDF11, c.CUDF12, c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12, c.CCreateDateTime,")
            strSql.AppendLine("	c.CCreateUser, c.CJobBillType, c.CWebLogin, c.CWebPwd, ")
            strSql.AppendLine("	c.TmTravelStart, c.TmTravelEnd, c.TmTravelMins, c.TmJobStart, c.TmJobEnd, c.TmJobMins, ")
            strSql.AppendLine("	c.TmOtherStart, c.TmOtherEnd, c.TmOtherMins, c.TmOtherDesc, c.CARAccount, c.CAlertColor, c.CAlertMessage, c.CLocation, c.CMapCode, m.MCampaign as CMktgCampaign, ")
            strSql.AppendLine("	JobException, c.Deleted,")
            ' Codes 0, 1, 2, 10, 11 and 12 get names; since the WHERE clause admits only these
            ' codes, 'Unknown' never appears in the view.
            strSql.AppendLine("	CASE c.RecordType WHEN 0 THEN 'Customer' WHEN 1 THEN 'Location' WHEN 2 THEN 'Job' WHEN 10 THEN 'Prospect' WHEN 11 THEN 'Prospect Location' WHEN 12 THEN 'Prospect Job' ELSE 'Unknown' END AS RecordTypeText, ")
            'Construct Hasi_ input string
            strSql.AppendLine("	case When c.CFullName is null then '' else c.CFullName end + '|' + ")
            strSql.AppendLine("	case When c.CName is null then '' else c.CName end + '|' + ")
            strSql.AppendLine("	case when c.CAltContact is null then '' else c.CAltContact end + '|' + ")
            strSql.AppendLine("	case when c.CContact is null then '' else c.CContact end + '|' + ")
            strSql.AppendLine("	case when c.CAltPhone is null then '' else c.CAltPhone end +  '|' + ")
            strSql.AppendLine("	case when c.CPhone is null then '' else c.CPhone end + '|' + ")
            strSql.AppendLine("	case when c.CName is null then '' else c.CName end + '|' + ")
            'Construct Billing Address
            'Street Address
            strSql.AppendLine("	case when c.CBAddr1 is null then '' else c.CBAddr1 end + '|' + ")
            'Street Address 2
            strSql.AppendLine("	case when c.CBAddr2 is null then '' else c.CBAddr2 end + '|' + ")
            'Street Address 3
            strSql.AppendLine("	case when c.CBAddr3 is null then '' else c.CBAddr3 end + '|' + ")
            'Street Address 4
            strSql.AppendLine("	case when c.CBAddr4 is null then '' else c.CBAddr4 end + '|' + ")
            'City
            strSql.AppendLine("	case when c.CBCity is null then '' else c.CBCity end + '|' + ")
            'State
            strSql.AppendLine("	case when c.CBState is null then '' else c.CBState end + '|' + ")
            'ZipCode 
            strSql.AppendLine("	case when c.CbPostalCode is null then '' else c.CbPostalCode end + '|' + ")
            'Service Address
            'Street Address 1
            strSql.AppendLine("	case when c.CSAddr1 is null then '' else c.CSAddr1 end + '|' + ")
            'Street Address 2
            strSql.AppendLine("	case when c.CSAddr2 is null then '' else c.CSAddr2 end + '|' + ")
            'Street Address 3
            strSql.AppendLine("	case when c.CSAddr3 is null then '' else c.CSAddr3 end + '|' + ")
            'Street Address 4
            strSql.AppendLine("	case when c.CSAddr4 is null then '' else c.CSAddr4 end + '|' + ")
            'City
            strSql.AppendLine("	case when c.CSCity is null then '' else c.CSCity end + '|' + ")
            'State
            strSql.AppendLine("	case when c.CSState is null then '' else c.CSState end + '|' + ")
            'Account Number
            strSql.AppendLine("	case when c.CAccountNumber is null then '' else c.CAccountNumber end + '|' + ")
            'Zipcode 
            strSql.AppendLine("	case when c.CSPostalCode is null then '' else c.CSPostalCode end ")
            ' The pipes keep adjoining fields apart, so a pattern spanning two fields only matches
            ' when it includes the pipe between them.
            strSql.AppendLine("	as SearchKey ")
            'Create Join Left Join to tblMarketing for Campaigns
            strSql.AppendLine("FROM tblCustomer c left join ")
            ' The parent self-join is a LEFT JOIN so top-level rows stay in the view with
            ' ParentFullName NULL; customers without a campaign likewise get a NULL CMktgCampaign.
            strSql.AppendLine("	 tblCustomer p on c.ParentId = p.CustomerId left join ")
            strSql.AppendLine("	 tblMarketing m on m.MarketingId = c.MarketingId left join ")
            strSql.AppendLine("	 tblSetupJobException e on e.Id = c.JobExceptionId ")
            ' Deleted rows and any record type outside the six listed are left out, and a NULL
            ' RecordType fails the IN test too.
            strSql.AppendLine("WHERE (c.Deleted = 0) AND (c.RecordType IN (0, 1, 2, 10, 11, 12))")
        End If
        Return (strSql.ToString)
    End Function


End Class
