''' <summary>
''' Generates the create script for a stored procedure that copies one job record and its related
''' rows into the history tables under a newly generated history id. The constructor passes the
''' object name and both databases to TableBase and sets IsProc. Create_Table_Sql produces the
''' script text, but only for versions 1.0.180 and later. Inside the procedure, the header row is
''' written to tblHistory first. Items, commissions, assigns and asset usage are then copied under
''' the same id. The id is returned as the final result set.
''' </summary>
Public Class uspAppendHistory
    Inherits TableBase
    ''' <summary>
    ''' Both databases go straight to the base constructor with the object name; this class keeps no
    ''' state of its own beyond the IsProc flag.
    ''' </summary>
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspAppendHistory", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim createSQL As New System.Text.StringBuilder
        ' System.Version compares each part as a number, so "1.0.200" qualifies while "1.0.99"
        ' does not (99 < 180). Below the threshold nothing is dropped and an empty string is
        ' returned. A string that is not a valid version makes the Version constructor throw
        ' before anything else runs.
        If New Version(pCheckVerision) >= New Version("1.0.180") Then
            ' Drop_Object is called only on the qualifying path and before any script text is
            ' built.
            Drop_Object()
            ' Because Date.Now is written into the header comment, the generated text differs from
            ' run to run even for the same version.
            createSQL.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            createSQL.AppendLine("create procedure [dbo].[uspAppendHistory]")
            createSQL.AppendLine("(")
            createSQL.AppendLine("    @custid uniqueidentifier,")
            createSQL.AppendLine("    @jobstatus smallint,")
            createSQL.AppendLine("    @notes nvarchar(MAX),")
            createSQL.AppendLine("	   @postedby nvarchar(50),")
            createSQL.AppendLine("	   @jobbilltypeposted smallint,")
            createSQL.AppendLine("	   @txnid nvarchar(50),")
            createSQL.AppendLine("	   @txntype nvarchar(50),")
            createSQL.AppendLine("    @txnnumber nvarchar(50),")
            createSQL.AppendLine("	   @txndate datetime,")
            createSQL.AppendLine("	   @txnduedate datetime,")
            createSQL.AppendLine("	   @txnsubtotal decimal(18, 4),")
            createSQL.AppendLine("	   @txnsalestaxtotal decimal(18, 4),")
            createSQL.AppendLine("    @salestaxref nvarchar(255)")
            createSQL.AppendLine(")")
            createSQL.AppendLine("as")
            createSQL.AppendLine("begin")
            createSQL.AppendLine("")
            createSQL.AppendLine("    set nocount on;")
            createSQL.AppendLine("")
            createSQL.AppendLine("    -- history header id")
            createSQL.AppendLine("    declare @histid uniqueidentifier")
            ' newid() runs once, and every insert below reuses @histid. That shared value is the
            ' only link between the header row and its child rows.
            createSQL.AppendLine("    set @histid = newid()")
            createSQL.AppendLine("")
            ' The column list and the select list are matched by position, so a new column must go
            ' in the same place in both. For example, CJobInvoice receives @txnnumber, CJobStatus
            ' receives @jobstatus, and CompleteRecur receives j.SchedRecur.
            createSQL.AppendLine("    insert into tblHistory (HistoryId, CListID, CustomerId, ParentId, CName, CTargetPest, CJobInvoice, CClass, CCompanyName,")
            createSQL.AppendLine("        CSalutation, CFirstName, CMiddleName, CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry,")
            createSQL.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, CPhone, CAltPhone, CFax, CEMail, CSEMail,")
            createSQL.AppendLine("        CContact, CAltContact, CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, GlobalTaxCalc, CLocation, CMapCode,")
            createSQL.AppendLine("        CResaleNumber, CCreditLimit, CPriceLevel, CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobCustPO, CJobDesc, CJobTypeRef,")
            createSQL.AppendLine("        CJobInstructions, raldaViaNote, CMktgAllow, CMktgCampaign, CompleteRecur, CompleteRecurOpt1, CompleteRecurOpt2, CompleteRecurDesc,")
            createSQL.AppendLine("        CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12,")
            createSQL.AppendLine("        JUDF1, JUDF2, JUDF3, JUDF4, JUDF5, JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12,")
            createSQL.AppendLine("        CompleteUser, CompleteDate, ScheduledStart, ScheduledEnd, CJobBillType, CJobBillTypePosted , CSignature,")
            createSQL.AppendLine("        CMemo, CAccountNumber, CPreferredSendMethod, PostedBy,")
            createSQL.AppendLine("        TxnId, TxnType, TxnDate, TxnDueDate, TxnSubtotal, TxnSalesTaxTotal,")
            createSQL.AppendLine("        JobException)")
            createSQL.AppendLine("    select @histid, j.CListID, j.CustomerId, j.ParentId, j.CName, j.CTargetPest, @txnnumber, j.CClass,")
            createSQL.AppendLine("        j.CCompanyName, j.CSalutation, j.CFirstName, j.CMiddleName, j.CLastName,")
            createSQL.AppendLine("        j.CBAddr1, j.CBAddr2, j.CBAddr3, j.CBAddr4, j.CBCity, j.CBState, j.CBPostalCode, j.CBCountry,")
            createSQL.AppendLine("        j.CSAddr1, j.CSAddr2, j.CSAddr3, j.CSAddr4, j.CSCity, j.CSState, j.CSPostalCode, j.CSCountry,")
            createSQL.AppendLine("        j.CPhone, j.CAltPhone, j.CFax, j.CEMail, j.CSEMail, j.CContact, j.CAltContact,")
            ' A null, empty or all-space @salestaxref falls back to the job's own
            ' CItemSalesTaxRef, because len ignores trailing spaces. For example, '' keeps
            ' j.CItemSalesTaxRef, while 'TAX1' replaces it.
            createSQL.AppendLine("        j.CTypeRef, j.CTermsRef, j.CSalesRepRef, j.CSalesTaxCodeRef, case when len(IsNull(@salestaxref, '')) = 0 then j.CItemSalesTaxRef else @salestaxref end, j.GlobalTaxCalc,")
            ' CNote is the only value taken from c, the parent row matched through j.ParentId; the
            ' other customer fields come from the job row j.
            createSQL.AppendLine("        j.CLocation, j.CMapCode, j.CResaleNumber, j.CCreditLimit, j.CPriceLevel, c.CNote , @jobstatus,")
            createSQL.AppendLine("        j.CJobStartDate, j.CJobProjEndDate, j.CJobEndDate, j.CJobPO, j.CJobCustPO, j.CJobDesc, j.CJobTypeRef,")
            ' The caller's notes are placed in front of the job instructions. For example, 'Paid.
            ' ' plus 'Spray' gives 'Paid. Spray'. Under default null concatenation, a null @notes
            ' makes the whole value null.
            createSQL.AppendLine("        @notes + cast(isnull(j.CJobInstructions,'') as nvarchar(max)), j.raldaViaNote, j.CMktgAllow, m.MCampaign,")
            createSQL.AppendLine("        j.SchedRecur, j.SchedRecurOpt1, j.SchedRecurOpt2, j.SchedRecurDesc,")
            createSQL.AppendLine("        j.CUDF1, j.CUDF2, j.CUDF3, j.CUDF4, j.CUDF5, j.CUDF6, j.CUDF7, j.CUDF8, j.CUDF9, j.CUDF10, j.CUDF11, j.CUDF12,")
            createSQL.AppendLine("        j.JUDF1, j.JUDF2, j.JUDF3, j.JUDF4, j.JUDF5, j.JUDF6, j.JUDF7, j.JUDF8, j.JUDF9, j.JUDF10, j.JUDF11, j.JUDF12,")
            ' The completing user is stored as initials when a matching tblUser row exists;
            ' otherwise the raw SchedUserId is stored. SchedStart and SchedEnd are minute offsets
            ' added to SchedDate, so 480 and 540 on a midnight date give 08:00 and 09:00.
            createSQL.AppendLine("        isnull(u.UInitial,j.SchedUserId), j.CompletedDate, Dateadd(minute, j.SchedStart, j.SchedDate), Dateadd(minute, j.SchedEnd, j.SchedDate), j.CJobBillType, @jobbilltypeposted, j.CSignature,")
            createSQL.AppendLine("        j.CMemo, j.CAccountNumber, j.CPreferredSendMethod, @postedby,")
            createSQL.AppendLine("        @txnid, @txntype, @txndate, @txnduedate, @txnsubtotal, @txnsalestaxtotal,")
            createSQL.AppendLine("        e.JobException")
            ' The job row is the tblCustomer row whose CustomerId equals @custid. If no row
            ' matches, no header is inserted, but the child inserts below still run under @histid.
            createSQL.AppendLine("    from tblCustomer as c left join tblCustomer as j on c.CustomerId = j.ParentId")
            ' These lookups are outer joins, so a missing user, campaign or exception leaves that
            ' column null instead of dropping the header row.
            createSQL.AppendLine("        left join tblUser as u on j.SchedUserId = u.UserId")
            createSQL.AppendLine("        left join tblMarketing as m on j.MarketingId = m.MarketingId")
            createSQL.AppendLine("        left join tblSetupJobException as e on j.JobExceptionId = e.Id")
            createSQL.AppendLine("    where j.CustomerId = @custid;")
            createSQL.AppendLine("")
            createSQL.AppendLine("    -- append history items")
            createSQL.AppendLine("    insert into tblHistoryItem (HistoryId, JItemRef, JItemDesc,")
            createSQL.AppendLine("        JItemQuantity, JItemCost, JItemTotalCost, JItemRate, JItemAmount, JItemSalesTaxCode, JItemClass, JItemSite, JItemBin,")
            createSQL.AppendLine("        JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, JItemUDF5, JItemUDF6,")
            createSQL.AppendLine("        JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, JItemSortOrder,")
            createSQL.AppendLine("        JItemGroupType, JItemGroup, JItemGroupPrint)")
            createSQL.AppendLine("    select @histid, ji.JItemRef, ji.JItemDesc,")
            createSQL.AppendLine("        ji.JItemQuantity, ji.JItemCost, ji.JItemTotalCost, ji.JItemRate, ji.JItemAmount, ji.JItemSalesTaxCode, ji.JItemClass, ji.JItemSite, ji.JItemBin,")
            createSQL.AppendLine("        ji.JItemUDF1, ji.JItemUDF2, ji.JItemUDF3, ji.JItemUDF4, ji.JItemUDF5, ji.JItemUDF6,")
            createSQL.AppendLine("        ji.JItemUDF7, ji.JItemUDF8, ji.JItemUDF9, ji.JItemUDF10, ji.JItemUDF11, ji.JItemUDF12, ji.JItemSortOrder,")
            createSQL.AppendLine("        ji.JItemGroupType, ji.JItemGroup, ji.JItemGroupPrint")
            createSQL.AppendLine("    from tblJobItem as ji")
            ' Only items whose JItemPrintOnWO is nonzero are copied to history.
            createSQL.AppendLine("    where ji.CustomerId = @custid and ji.JItemPrintOnWO <> 0;")
            createSQL.AppendLine("")
            ' This update must run before the Group update. It pairs each GroupSub row with its
            ' Group row through their original shared JItemGroup value and stores the Group row's
            ' new Id. If the Group rows were rewritten first, their JItemGroup would no longer
            ' equal the subs' value and nothing would match.
            createSQL.AppendLine("    -- update JItemGroup for GroupSub")
            createSQL.AppendLine("    update tblHistoryItem ")
            createSQL.AppendLine("	   set tblHistoryItem.JItemGroup = tblHistoryItem_1.Id")
            createSQL.AppendLine("	   from tblHistoryItem inner join tblHistoryItem as tblHistoryItem_1 on tblHistoryItem.JItemGroup = tblHistoryItem_1.JItemGroup ")
            ' Both sides are limited to @histid, so rows in earlier history snapshots that carry
            ' the same group value are left alone.
            createSQL.AppendLine("	   where tblHistoryItem.JItemGroupType='GroupSub' and tblHistoryItem.HistoryId=@histid and tblHistoryItem_1.JItemGroupType='Group' and tblHistoryItem_1.HistoryId=@histid;")
            createSQL.AppendLine("")
            createSQL.AppendLine("    -- update JItemGroup for Group")
            ' After this, each Group row points at its own Id, so a group and its subs share one
            ' JItemGroup value within this history.
            createSQL.AppendLine("	   update tblHistoryItem SET tblHistoryItem.JItemGroup = tblHistoryItem.Id")
            createSQL.AppendLine("	   where tblHistoryItem.JItemGroupType='Group' and tblHistoryItem.HistoryId=@histid;")
            createSQL.AppendLine("")
            createSQL.AppendLine("    -- append history commission")
            createSQL.AppendLine("    insert into tblHistoryCommission (HistoryId, CUser, CType, CComm, CTotal)")
            ' A CType of 0 is stored as 'Sales', and any other value as 'Production'. Only rows
            ' with CActive nonzero are copied. The inner join to tblUser stores initials and skips
            ' commissions whose UserId has no user row.
            createSQL.AppendLine("    select @histid, u.UInitial, case jc.CType when 0 then 'Sales' else 'Production' end, jc.CComm, jc.CTotal")
            createSQL.AppendLine("    from tblJobCommission as jc inner join tblUser as u on jc.UserId = u.UserId")
            createSQL.AppendLine("    where jc.CustomerId = @custid AND jc.CActive <> 0;")
            createSQL.AppendLine("")
            createSQL.AppendLine("    -- append history assigns")
            createSQL.AppendLine("    insert into tblHistoryAssigns (HistoryId, SchedUser)")
            createSQL.AppendLine("    select @histid, u.UInitial")
            ' Assigned users are also stored as initials; an assignment whose user row is missing
            ' is not copied.
            createSQL.AppendLine("    from tblJobAssigns as ja inner join tblUser as u on ja.UserId = u.UserId")
            createSQL.AppendLine("    where ja.CustomerId = @custid;")
            createSQL.AppendLine("")
            createSQL.AppendLine("    -- append history asset usage")
            createSQL.AppendLine("    insert into tblHistoryAssetUsage (HistoryId, AssetName, ULocation, UNotes, UServiced,")
            createSQL.AppendLine("        AUUDF1, AUUDF2, AUUDF3, AUUDF4, AUUDF5, AUUDF6, AUUDF7, AUUDF8, AUUDF9, AUUDF10, AUUDF11, AUUDF12)")
            createSQL.AppendLine("    select @histid, aa.AName, au.ULocation, au.UNotes, au.UServiced,")
            createSQL.AppendLine("        au.AUUDF1, au.AUUDF2, au.AUUDF3, au.AUUDF4, au.AUUDF5, au.AUUDF6,")
            createSQL.AppendLine("        au.AUUDF7, au.AUUDF8, au.AUUDF9, au.AUUDF10, au.AUUDF11, au.AUUDF12")
            ' Assets are stored by name, and usage rows without a matching tblAssets row are not
            ' copied.
            createSQL.AppendLine("    from tblAssetUsage as au inner join tblAssets as aa on au.AssetId = aa.AssetId")
            createSQL.AppendLine("    where au.CustomerId = @custid;")
            createSQL.AppendLine("")
            ' The new id is returned as a one-row, one-column result named histId, after all
            ' inserts have finished.
            createSQL.AppendLine("    select @histid as histId;")
            createSQL.AppendLine("end")
        End If
        ' The returned text is empty when the version check failed.
        Return createSQL.ToString()
    End Function
End Class
