''' <summary>
''' Builds the CREATE scripts for six stored procedures, one class per procedure, each derived from
''' TableBase. Each constructor passes the procedure name and the source and target databases to the
''' base class, then sets the inherited IsProc flag. Create_Table_Sql returns the script text. Every
''' class except uspiFleetLogSetupChange compares pCheckVerision with a minimum version. Below that
''' version it calls nothing and returns an empty string; at or above it, it calls Drop_Object and
''' then builds the script. The conversion procedures depend on each other:
''' uspLocationFromProspectLocation writes ConvertedToId on the prospect, and uspJobFromProspectJob
''' reads ConvertedToId through a prospect job's ParentId.
''' </summary>
Public Class uspiFleetJobsToRemove
    Inherits TableBase
    ''' <summary>
    ''' The procedure name given to the base constructor is the same name used in the CREATE
    ''' statement below, so the two must change together.
    ''' </summary>
    Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("uspiFleetJobsToRemove", pSource, pTarget)
        IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        ' System.Version compares each component as a number, not as text. "1.0.200" passes
        ' because 200 >= 158, although it would sort below "1.0.158" as a string. "1.0" fails
        ' because its missing build component counts as lower than 158. A string that cannot be
        ' parsed throws before anything is dropped.
        If New Version(pCheckVerision) >= New Version("1.0.158") Then
            ' Drop_Object is called only inside the version gate. If the check fails, the existing
            ' object is left alone and an empty script comes back.
            Drop_Object()

            sql.AppendLine("CREATE procedure [dbo].[uspiFleetJobsToRemove] as")
            sql.AppendLine("begin")
            sql.AppendLine("    set nocount on;")
            ' uspContractExpirationCheck runs first, so any rows it changes are already in place
            ' when the delete and the four flagging updates below read the tables.
            sql.AppendLine("    exec uspContractExpirationCheck")
            ' Only rows that are flagged, already reported as removed (SentRemovedTimestamp set)
            ' and scheduled more than 180 day boundaries before now are purged. A job scheduled
            ' 181 days ago is deleted; one scheduled exactly 180 days ago stays.
            sql.AppendLine("    Delete raldaVia_Jobs where ToBeRemoved = 1 and DateDiff(day, SchedDate, GETDATE()) > 180 and SentRemovedTimestamp is not null")
            sql.AppendLine("")
            sql.AppendLine("    --Ensure all jobs where ToBeRemoved = 0 still meet active job criteria.")
            ' Rows created from tblCustomer use CreateID as the CustomerId. A job stays active
            ' only if its customer is active, not deleted, has job status 1, record type 2 or 12
            ' and upload ready. The customer's scheduled user must also map to a device whose
            ' HandsetNumber equals the job's, and the customer's parent row must exist. If the
            ' user moves to a device with another handset, NOT EXISTS turns true and the job is
            ' flagged.
            sql.AppendLine("    Update jobs set ToBeRemoved = 1 from dbo.raldaVia_Jobs jobs where jobs.ToBeRemoved = 0 AND jobs.CreateTable = 'tblCustomer' AND NOT EXISTS(")
            sql.AppendLine("        select * from dbo.tblCustomer c JOIN dbo.tblUser u on c.SchedUserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId ")
            sql.AppendLine("            where c.CustomerId = jobs.CreateID AND d.HandsetNumber = jobs.HandsetNumber AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 ")
            sql.AppendLine("        )")
            sql.AppendLine("")
            ' Same rule for assignment rows, except CreateID is a tblJobAssigns Id and the user
            ' comes from the assignment rather than from the customer's SchedUserId.
            sql.AppendLine("    Update jobs set ToBeRemoved = 1 from dbo.raldaVia_Jobs jobs where jobs.ToBeRemoved = 0 AND jobs.CreateTable = 'tblJobAssigns' AND NOT EXISTS(")
            sql.AppendLine("        select * from dbo.tblCustomer c JOIN dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId JOIN dbo.tblUser u on ja.UserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId")
            sql.AppendLine("            where ja.Id = jobs.CreateID AND d.HandsetNumber = jobs.HandsetNumber AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0")
            sql.AppendLine("        )")
            sql.AppendLine("")
            ' AssignCustomDates rows also key on the tblJobAssigns Id. They additionally need at
            ' least one tblJobCustomDates row for the customer, and they test the parent with
            ' EXISTS instead of a join.
            sql.AppendLine("    Update jobs set ToBeRemoved = 1 from dbo.raldaVia_Jobs jobs where jobs.ToBeRemoved = 0 AND jobs.CreateTable = 'AssignCustomDates' AND NOT EXISTS(")
            sql.AppendLine("        select * from dbo.tblCustomer c JOIN dbo.tblJobAssigns ja on c.CustomerId = ja.CustomerId JOIN dbo.tblUser u on ja.UserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId")
            sql.AppendLine("            where ja.Id = jobs.CreateID AND d.HandsetNumber = jobs.HandsetNumber AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0 AND EXISTS(select * from dbo.tblCustomer where CustomerId = c.ParentId)")
            sql.AppendLine("        )")
            sql.AppendLine("")
            ' Custom-date rows key on the tblJobCustomDates Id, and the device is found through
            ' that row's CustomUserId.
            sql.AppendLine("    Update jobs set ToBeRemoved = 1 from dbo.raldaVia_Jobs jobs where jobs.ToBeRemoved = 0 AND jobs.CreateTable = 'tblJobCustomDates' AND NOT EXISTS(")
            sql.AppendLine("        select * from dbo.tblCustomer c JOIN dbo.tblJobCustomDates cu on c.CustomerId = cu.CustomerId JOIN dbo.tblUser u on cu.CustomUserId = u.UserId JOIN dbo.tbliFleetDeviceSetup d on u.raldaViaDevice = d.Id JOIN dbo.tblCustomer parent on c.ParentId = parent.CustomerId")
            sql.AppendLine("            where cu.Id = jobs.CreateID AND d.HandsetNumber = jobs.HandsetNumber AND c.CIsActive <> 0 AND c.Deleted = 0 AND c.CJobStatus = 1 AND c.RecordType IN (2, 12) AND c.UploadReady <> 0")
            sql.AppendLine("        )")
            sql.AppendLine("")
            ' The result set holds every flagged row not yet reported as removed. That includes
            ' rows flagged by this run and unreported rows flagged earlier. Rows flagged here have
            ' a null SentRemovedTimestamp, so the purge above never removes them in the same run.
            sql.AppendLine("    select Id, CustomerId, HandsetNumber from raldaVia_Jobs where ToBeRemoved = 1 and SentRemovedTimestamp is null")
            sql.AppendLine("end")
        End If

        ' Returns an empty string when the version gate was not met.
        Return sql.ToString
    End Function
End Class

''' <summary>
''' Unlike the other classes, this one has no version gate: every call drops the object and returns
''' a full script.
''' </summary>
Public Class uspiFleetLogSetupChange
    Inherits TableBase
    Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("uspiFleetLogSetupChange", pSource, pTarget)
        IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder
        Drop_Object()

        ' The header comment embeds the current time and the version string, so the generated text
        ' differs on every run even when the procedure body does not.
        sql.AppendLine("/****** Object:  StoredProcedure " + Me.TableName + "    Script Date: " + DateTime.Now.ToString() + "   Version: " + pCheckVerision + " ******/")

        sql.AppendLine("create procedure [dbo].[uspiFleetLogSetupChange](@changetype int) as")
        sql.AppendLine("begin")
        sql.AppendLine("    set nocount on;")
        ' Change type 100 is ignored: the procedure returns before the lookup and nothing is
        ' recorded.
        sql.AppendLine("   if @changetype = 100")
        sql.AppendLine("      Return ")
        sql.AppendLine("    -- is it already in the list")
        sql.AppendLine("    declare @cnt int")
        ' Counting before inserting keeps at most one row per change type from this procedure.
        ' Calling it twice with 5 adds a row the first time, and on the second call @cnt is 1 so
        ' nothing is added.
        sql.AppendLine("    select @cnt = count(*) from raldaVia_SetupChanges where ChangeType = @changetype")
        sql.AppendLine("")
        sql.AppendLine("    -- if not, add it now")
        sql.AppendLine("    if (@cnt = 0) begin")
        sql.AppendLine("        insert into raldaVia_SetupChanges (ChangeType)")
        sql.AppendLine("        values (@changetype)")
        sql.AppendLine("    end")
        sql.AppendLine("")
        sql.AppendLine("end")

        Return sql.ToString
    End Function
End Class

Public Class uspJobFromProspectJob
    Inherits TableBase
    Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("uspJobFromProspectJob", pSource, pTarget)
        IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        ' This gate, version 1.0.183, is the same as in uspLocationFromProspectLocation, so both
        ' conversion procedures appear together.
        If New Version(pCheckVerision) >= New Version("1.0.183") Then
            Drop_Object()
            sql.AppendLine("CREATE PROCEDURE dbo.uspJobFromProspectJob (@prospectid uniqueidentifier, @inactivateprospect as int, @clistid nvarchar(50), @cname nvarchar(4000), @cfullname nvarchar(4000), @login nvarchar(255))")
            sql.AppendLine("AS")
            sql.AppendLine("BEGIN")
            sql.AppendLine("    set nocount on;")
            sql.AppendLine("")
            sql.AppendLine("    -- guid for job record")
            sql.AppendLine("    declare @custId uniqueidentifier")
            ' The new job's GUID is generated up front. The customer insert, the item and
            ' commission copies, the correspondence copy and the prospect update all use this one
            ' value.
            sql.AppendLine("    set @custId = newid()")
            sql.AppendLine("")
            sql.AppendLine("    -- guid of parent record")
            sql.AppendLine("    declare @parentId uniqueidentifier")
            ' The parent used is the prospect parent's ConvertedToId, not the parent itself. The
            ' prospect's parent must already have been converted, for example by
            ' uspLocationFromProspectLocation, which stores ConvertedToId on the prospect it
            ' converts.
            sql.AppendLine("    select @parentId = p.ConvertedToId")
            sql.AppendLine("        from tblCustomer as c inner join tblCustomer as p on c.ParentId = p.CustomerId")
            sql.AppendLine("        where c.CustomerId = @prospectid;")
            sql.AppendLine("")
            sql.AppendLine("    -- make sure @parentId is not null")
            sql.AppendLine("    if (@parentId is null) begin")
            ' A severity-16 error with an immediate return means that when no converted parent is
            ' found, nothing is inserted or updated.
            sql.AppendLine("        raiserror ('Parent record not found for location.', 16, 1);")
            sql.AppendLine("        return;")
            sql.AppendLine("    end")
            sql.AppendLine("")
            sql.AppendLine("    -- get default job status")
            sql.AppendLine("    declare @jobstatus int")
            ' If tblSetup, tblSetupUDF or tblSetup2 has no rows, the matching variable stays null.
            ' A null @udf makes every "@udf <> 0" test unknown, so all UDF columns are copied as
            ' null.
            sql.AppendLine("    select @jobstatus = DCJobStatus from tblSetup;")
            sql.AppendLine("")
            sql.AppendLine("    -- convert udf also")
            sql.AppendLine("    declare @udf int")
            sql.AppendLine("    select @udf = PUDFtoCUDF from tblSetupUDF;")
            sql.AppendLine("")
            sql.AppendLine("    -- when jobs are not sent to QB, PendingForQB should be -1")
            sql.AppendLine("    declare @PendingForQB smallint")
            sql.AppendLine("    select @PendingForQB = QBDoNotSendJob from tblSetup2;")
            sql.AppendLine("")
            sql.AppendLine("    -- insert the new job record")
            sql.AppendLine("    insert into tblCustomer (CustomerId, CListID, ParentId, CStatus, CName, CIsActive, CClass, CCompanyName,")
            sql.AppendLine("        CSalutation, CFirstName, CMiddleName, CLastName,")
            sql.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry,")
            sql.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry,")
            sql.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact,")
            sql.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, CAccountNumber, CResaleNumber, CCreditLimit,")
            sql.AppendLine("        CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobDesc, CJobTypeRef, CJobInvoice,")
            sql.AppendLine("        CTargetPest, CMktgAllow, MarketingId,")
            sql.AppendLine("        JUDF1, JUDF2, JUDF3, JUDF4, JUDF5, JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12,")
            sql.AppendLine("        CCreateUser, RecordType, CFullName,")
            sql.AppendLine("        CARAccount, CLocation, CMapCode, CJobInstructions, CJobBillType,")
            sql.AppendLine("        SchedWaitingList, SchedUserId, SchedDate, SchedStart, SchedEnd, SchedCallAhead, SchedConfirmed,")
            sql.AppendLine("        CPriceLevel, CMemo, raldaViaNote, CLatitude, CLongitude, CPreferredSendMethod,")
            sql.AppendLine("        CBAddrCertified, CSAddrCertified, CSBingGood, PendingForQB, GlobalTaxCalc, QboBillParentCustomer)")
            ' The new row is always inserted active (-1) with marketing allowed (-1). It takes the
            ' caller's list id and names, the converted parent as ParentId, and the default job
            ' status from tblSetup.
            sql.AppendLine("    select @custId, @clistid, @parentId, c.CStatus, @cname, -1, c.CClass, c.CCompanyName,")
            sql.AppendLine("        c.CSalutation, c.CFirstName, c.CMiddleName, c.CLastName,")
            sql.AppendLine("        c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry,")
            sql.AppendLine("        c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry,")
            sql.AppendLine("        c.CPhone, c.CAltPhone, c.SMSNumber, c.SMSOptedIn, c.CFax, c.CEMail, c.CSEMail, c.CContact, c.CAltContact,")
            sql.AppendLine("        c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CAccountNumber, c.CResaleNumber, c.CCreditLimit,")
            sql.AppendLine("        c.CNote, @jobstatus, c.CJobStartDate, c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, c.CJobDesc, c.CJobTypeRef, c.CJobInvoice,")
            sql.AppendLine("        c.CTargetPest, -1, c.MarketingId,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF1 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF2 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF3 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF4 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF5 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF6 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF7 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF8 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF9 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF10 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF11 else null end,")
            sql.AppendLine("        case when @udf <> 0 then c.JUDF12 else null end,")
            ' The created row gets RecordType 2 and records @login as the creating user.
            sql.AppendLine("        @login, 2, @cfullname,")
            sql.AppendLine("        c.CARAccount, c.CLocation, c.CMapCode, c.CJobInstructions, c.CJobBillType,")
            ' Scheduling is reset on the new job: the user is 0, the date is null, and start and
            ' end are 0. The waiting-list, call-ahead and confirmed values are carried over.
            sql.AppendLine("        c.SchedWaitingList, 0, Null, 0, 0, c.SchedCallAhead, c.SchedConfirmed,")
            sql.AppendLine("        c.CPriceLevel, c.CMemo, c.raldaViaNote, c.CLatitude, c.CLongitude, c.CPreferredSendMethod,")
            sql.AppendLine("        c.CBAddrCertified, c.CSAddrCertified, c.CSBingGood, @PendingForQB, c.GlobalTaxCalc, ")
            ' Billing to the parent follows the parent row. If its RecordType is 0, the value
            ' comes from tblSetup2; otherwise the parent's own QboBillParentCustomer is copied.
            sql.AppendLine("        case p.RecordType when 0 then (select top 1 QboBillParentCustomer from dbo.tblSetup2) else p.QboBillParentCustomer end")
            sql.AppendLine("    from tblCustomer c, tblCustomer p")
            ' The insert copies only when the prospect row has RecordType 12 and a tblCustomer row
            ' exists for @parentId. Both tables are joined through the WHERE clause, so a missing
            ' match produces zero rows.
            sql.AppendLine("    where c.CustomerId = @prospectid and c.RecordType = 12 and p.CustomerId = @parentId")
            sql.AppendLine("")
            sql.AppendLine("    -- job items")
            sql.AppendLine("    insert into tblJobItem (CustomerId, JItemRef, JItemDesc, JItemQuantity, JItemCost, JItemTotalCost, JItemRate, JItemAmount,")
            sql.AppendLine("        JItemSalesTaxCode, JItemSortOrder, UpdateOrder, JItemPrintOnWO, JItemOneTime, JItemClass, JItemSite,")
            sql.AppendLine("        JItemGroupType, JItemGroup, JItemGroupPrint,")
            sql.AppendLine("        JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, JItemUDF5, JItemUDF6, JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12)")
            ' Items are copied under the new id with JItemGroup unchanged. At this point the
            ' copies still hold the prospect's grouping values, which the two updates below
            ' rewrite.
            sql.AppendLine("    select @custId, JItemRef, JItemDesc, JItemQuantity, JItemCost, JItemTotalCost, JItemRate, JItemAmount,")
            sql.AppendLine("        JItemSalesTaxCode, JItemSortOrder, UpdateOrder, JItemPrintOnWO, JItemOneTime, JItemClass, JItemSite,")
            sql.AppendLine("        JItemGroupType, JItemGroup, JItemGroupPrint,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF1 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF2 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF3 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF4 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF5 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF6 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF7 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF8 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF9 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF10 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF11 else null end,")
            sql.AppendLine("        case when @udf <> 0 then JItemUDF12 else null end")
            sql.AppendLine("    from tblJobItem")
            sql.AppendLine("    where CustomerId = @prospectid")
            sql.AppendLine("")
            sql.AppendLine("    -- update JItemGroup for GroupSub")
            ' Each GroupSub copy is pointed at the Id of the Group copy that shares its old
            ' JItemGroup value. For example, the prospect's group Id 7 and its sub both carry
            ' JItemGroup 7. After copying, the group row gets Id 20 and the sub row Id 21, and
            ' this update sets the sub's JItemGroup to 20.
            sql.AppendLine("		update tblJobItem ")
            sql.AppendLine("		set tblJobItem.JItemGroup = tblJobItem_1.Id")
            sql.AppendLine("		from tblJobItem INNER JOIN tblJobItem AS tblJobItem_1 ON tblJobItem.JItemGroup=tblJobItem_1.JItemGroup AND tblJobItem.CustomerId=tblJobItem_1.CustomerId ")
            sql.AppendLine("		where tblJobItem.JItemGroupType='GroupSub' AND tblJobItem.CustomerId=@custId AND tblJobItem_1.JItemGroupType='Group';")
            sql.AppendLine("")
            sql.AppendLine("    -- update JItemGroup for Group")
            ' Group rows are renumbered to their own Id only after the GroupSub pass. Doing this
            ' first would change the shared old value the GroupSub join matches on, and the subs
            ' would not be relinked.
            sql.AppendLine("	   update tblJobItem SET tblJobItem.JItemGroup = tblJobItem.Id")
            sql.AppendLine("	   where tblJobItem.JItemGroupType='Group' and tblJobItem.CustomerId=@custId;")
            sql.AppendLine("")
            ' The argument order is source prospect first, new job second.
            sql.AppendLine("    execute uspCopyCorrespondence @prospectid, @custId")
            sql.AppendLine("")
            ' Commission rows are copied as they are, under the new job id.
            sql.AppendLine("    INSERT INTO tblJobCommission (CustomerId, UserID, CType, CComm, CTotal, CActive, COneTime) ")
            sql.AppendLine("    SELECT @custId, UserID, CType, CComm, CTotal, CActive, COneTime ")
            sql.AppendLine("    FROM tblJobCommission WHERE CustomerId = @prospectid")
            sql.AppendLine("")
            sql.AppendLine("    -- update the prospect")
            sql.AppendLine("    update tblCustomer")
            ' @inactivateprospect 0 keeps the prospect's current CIsActive; any other value, such
            ' as 1 or -1, sets it to 0.
            sql.AppendLine("    set CIsActive = case when @inactivateprospect = 0 then CIsActive else 0 end,")
            sql.AppendLine("        Converted = -1,")
            sql.AppendLine("        CStatus = 'Customer Job',")
            sql.AppendLine("        CConvertedCListID = @clistid,")
            ' ConvertedToId and Converted = -1 record the link from prospect to new record.
            ' Conversions of child prospects read this value as their parent.
            sql.AppendLine("        ConvertedToId = @custId")
            sql.AppendLine("    where CustomerId = @prospectid")
            sql.AppendLine("")
            sql.AppendLine("    -- return the new id")
            ' The new id is returned as a single-row result set, not as an output parameter.
            sql.AppendLine("    select @custId")
            sql.AppendLine("")
            sql.AppendLine("END")
        End If
        Return sql.ToString
    End Function
End Class

Public Class uspLocationFromProspectLocation
    Inherits TableBase
    Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("uspLocationFromProspectLocation", pSource, pTarget)
        IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        ' This is the same 1.0.183 gate as the job conversion.
        If New Version(pCheckVerision) >= New Version("1.0.183") Then
            Drop_Object()
            sql.AppendLine("CREATE PROCEDURE dbo.uspLocationFromProspectLocation (@prospectid uniqueidentifier, @inactivateprospect as int, @clistid nvarchar(50), @cname nvarchar(4000), @cfullname nvarchar(4000), @login nvarchar(255))")
            sql.AppendLine("AS")
            sql.AppendLine("BEGIN")
            sql.AppendLine("    set nocount on;")
            sql.AppendLine("")
            sql.AppendLine("    -- guid for location record")
            sql.AppendLine("    declare @custId uniqueidentifier")
            sql.AppendLine("    set @custId = newid()")
            sql.AppendLine("")
            sql.AppendLine("    -- guid of parent record")
            ' The lookup and error are the same as in uspJobFromProspectJob. The prospect's parent
            ' must already have a ConvertedToId, or nothing is created.
            sql.AppendLine("    declare @parentId uniqueidentifier;")
            sql.AppendLine("    select @parentId = p.ConvertedToId")
            sql.AppendLine("        from tblCustomer as c inner join tblCustomer as p on c.ParentId = p.CustomerId")
            sql.AppendLine("        where c.CustomerId = @prospectid;")
            sql.AppendLine("")
            sql.AppendLine("    -- make sure @parentId is not null")
            sql.AppendLine("    if (@parentId is null) begin")
            sql.AppendLine("        raiserror ('Parent record not found for location.', 16, 1);")
            sql.AppendLine("        return;")
            sql.AppendLine("    end")
            sql.AppendLine("")
            ' @billParent starts from the tblSetup2 default. The next statement overwrites it from
            ' the parent row, keeping the default only when the parent's RecordType is 0. If no
            ' tblCustomer row has @parentId, that select assigns nothing and the default remains.
            sql.AppendLine("    declare @billParent smallint;")
            sql.AppendLine("    select @billParent = QboBillParentCustomer from dbo.tblSetup2;")
            sql.AppendLine("    select @billParent = case RecordType when 0 then @billParent else QboBillParentCustomer end from dbo.tblCustomer where CustomerId = @parentId")
            sql.AppendLine("")
            sql.AppendLine("    -- convert udf also")
            sql.AppendLine("    declare @udf int")
            sql.AppendLine("    select @udf = PUDFtoCUDF from tblSetupUDF;")
            sql.AppendLine("")
            sql.AppendLine("    -- insert the new customer record")
            sql.AppendLine("    insert into tblCustomer (CustomerId, CListID, ParentId, CStatus, CName, CIsActive, CClass, CCompanyName,")
            sql.AppendLine("        CSalutation, CFirstName, CMiddleName, CLastName,")
            sql.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry,")
            sql.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry,")
            sql.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact,")
            sql.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, CAccountNumber, CResaleNumber, CCreditLimit,")
            sql.AppendLine("        CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobDesc, CJobTypeRef, CJobInvoice,")
            sql.AppendLine("        CTargetPest, CMktgAllow, MarketingId,")
            sql.AppendLine("        CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12,")
            sql.AppendLine("        CCreateUser, RecordType, CFullName,")
            sql.AppendLine("        CARAccount, CLocation, CMapCode, CPriceLevel, CMemo, CLatitude, CLongitude, CPreferredSendMethod,")
            sql.AppendLine("        CBAddrCertified, CSAddrCertified, CSBingGood, GlobalTaxCalc, QboBillParentCustomer)")
            ' The new location is active (-1) with marketing allowed (-1), job status 0 and
            ' RecordType 1. It copies customer-level UDFs (CUDF), not the job UDFs used in the job
            ' conversion.
            sql.AppendLine("    select @custId, @clistid, @parentId, CStatus, @cname, -1, CClass, CCompanyName,")
            sql.AppendLine("        CSalutation, CFirstName, CMiddleName, CLastName,")
            sql.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry,")
            sql.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry,")
            sql.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact,")
            sql.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, CAccountNumber, CResaleNumber, CCreditLimit,")
            sql.AppendLine("        CNote, 0, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobDesc, CJobTypeRef, CJobInvoice,")
            sql.AppendLine("        CTargetPest, -1, MarketingId,")
            sql.AppendLine("        case when @udf <> 0 then CUDF1 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF2 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF3 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF4 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF5 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF6 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF7 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF8 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF9 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF10 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF11 else null end,")
            sql.AppendLine("        case when @udf <> 0 then CUDF12 else null end,")
            sql.AppendLine("        @login, 1, @cfullname,")
            sql.AppendLine("        CARAccount, CLocation, CMapCode, CPriceLevel, CMemo, CLatitude, CLongitude, CPreferredSendMethod,")
            sql.AppendLine("        CBAddrCertified, CSAddrCertified, CSBingGood, GlobalTaxCalc, @billParent")
            sql.AppendLine("    from tblCustomer ")
            ' Only a prospect row with RecordType 11 is copied; any other record type inserts
            ' nothing.
            sql.AppendLine("    where CustomerId = @prospectid and RecordType = 11")
            sql.AppendLine("")
            ' Correspondence, history and equipment are each copied from the prospect to the new
            ' id, source first.
            sql.AppendLine("    execute uspCopyCorrespondence @prospectid, @custId")
            sql.AppendLine("    execute uspCopyHistory @prospectid, @custId")
            sql.AppendLine("    execute uspCopyEquipment @prospectid, @custId")
            sql.AppendLine("")
            sql.AppendLine("    -- update the prospect")
            sql.AppendLine("    update tblCustomer")
            sql.AppendLine("    set CIsActive = case when @inactivateprospect = 0 then CIsActive else 0 end,")
            sql.AppendLine("        Converted = -1,")
            sql.AppendLine("        CStatus = 'Location',")
            sql.AppendLine("        CConvertedCListID = @clistid,")
            ' This ConvertedToId is what uspJobFromProspectJob reads for prospect jobs whose
            ' parent is this prospect.
            sql.AppendLine("        ConvertedToId = @custId")
            sql.AppendLine("    where CustomerId = @prospectid")
            sql.AppendLine("")
            sql.AppendLine("    -- return the new id")
            sql.AppendLine("    select @custId")
            sql.AppendLine("")
            sql.AppendLine("END")
        End If

        Return sql.ToString
    End Function
End Class

Public Class uspPricingUpdatePriceLevel
    Inherits TableBase
    Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("uspPricingUpdatePriceLevel", pSource, pTarget)
        IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        ' Version 1.0.70 is a lower gate than the other procedures in this file.
        If New Version(pCheckVerision) >= New Version("1.0.70") Then
            Drop_Object()

            sql.AppendLine("create procedure dbo.uspPricingUpdatePriceLevel(@CustomerId uniqueidentifier) as")
            sql.AppendLine("begin")
            sql.AppendLine("    set nocount on;")
            sql.AppendLine("")
            sql.AppendLine("    /* get the price level type for this customer */")
            sql.AppendLine("    declare @priceLevelType int")
            ' The type comes from the price level named in the customer's CPriceLevel. If no
            ' tblPriceLevel row matches, MAX returns null, neither branch runs, and only the
            ' group-amount update at the end executes.
            sql.AppendLine("    select @priceLevelType = max(pl.QBType)")
            sql.AppendLine("    from tblPriceLevel as pl inner join tblCustomer as c on pl.QBName = c.CPriceLevel")
            sql.AppendLine("    where c.CustomerId = @CustomerId")
            sql.AppendLine("")
            sql.AppendLine("    if @priceLevelType = 0 begin")
            sql.AppendLine("        /* fixed percent */")
            ' Type 0 scales each item's current rate by QBValue as a percentage and recomputes the
            ' amount from the scaled rate, rounded to two places. Every item of the customer is
            ' changed.
            sql.AppendLine("        update tblJobItem set JItemRate = ji.JItemRate * (1 + (pl.QBValue / 100)), JItemAmount = round(ji.JItemQuantity * ji.JItemRate * (1 + (pl.QBValue / 100)), 2)")
            sql.AppendLine("        from tblCustomer as c inner join tblJobItem as ji on c.CustomerId = ji.CustomerId")
            sql.AppendLine("            inner join tblPriceLevel as pl on c.CPriceLevel = pl.QBName")
            sql.AppendLine("        where c.CustomerId = @CustomerId")
            sql.AppendLine("")
            sql.AppendLine("    end")
            sql.AppendLine("    else if @priceLevelType = 1 begin")
            sql.AppendLine("        /* price per item */")
            ' Type 1 replaces the rate with QBValue for each item that has a row for both this
            ' level and the item's JItemRef. For example, quantity 4 at QBValue 12.5 gives a rate
            ' of 12.5 and an amount of 50.00. Items without such a row keep their rate and amount.
            sql.AppendLine("        update tblJobItem set JItemRate = pl.QBValue, JItemAmount = round(ji.JItemQuantity * pl.QBValue, 2)")
            sql.AppendLine("        from tblCustomer as c inner join tblJobItem as ji on c.CustomerId = ji.CustomerId")
            sql.AppendLine("             inner join tblPriceLevel as pl on ji.JItemRef = pl.QBItem")
            sql.AppendLine("        where c.CustomerId = @CustomerId and c.CPriceLevel = pl.QBName")
            sql.AppendLine("")
            sql.AppendLine("    end")
            sql.AppendLine("")
            sql.AppendLine("	   /* Update group header item amount */")
            ' This runs after either branch, or when no branch ran, so group header amounts
            ' reflect the updated item amounts.
            sql.AppendLine("    execute uspUpdateGroupItemAmount @CustomerId")
            sql.AppendLine("")
            sql.AppendLine("end")

        End If

        Return sql.ToString
    End Function
End Class

Public Class uspProspectAdd
    Inherits TableBase
    Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("uspProspectAdd", pSource, pTarget)
        IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        ' Version 1.0.165 gates creation of this procedure.
        If New Version(pCheckVerision) >= New Version("1.0.165") Then
            Drop_Object()
            sql.AppendLine("CREATE PROCEDURE [dbo].[uspProspectAdd] (@clistid nvarchar(50), @cname nvarchar(4000), @cfullname nvarchar(4000), @login nvarchar(255))")
            sql.AppendLine("AS")
            sql.AppendLine("BEGIN")
            sql.AppendLine("    set nocount on;")
            sql.AppendLine("    INSERT INTO tblCustomer ( CListID, CName, CIsActive, CMktgAllow, CFullName, CClass, CARAccount, CTypeRef, CTermsRef, ")
            sql.AppendLine("        CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, RecordType, CCreateUser, CStatus, GlobalTaxCalc )")
            ' tblSetup and tblSetup2 are combined with no join condition, and TOP 1 takes one
            ' pair. If either table is empty, no prospect is inserted.
            sql.AppendLine("    SELECT TOP 1 @clistid, @cname, -1, -1, @cfullname, s1.DCClass, s2.DCARAccount, s1.DCTypeRef, s1.DCTermsRef, s1.DCSalesRepRef, ")
            ' New prospects are created with RecordType 10, status 'New Prospect', active (-1) and
            ' marketing allowed (-1). Class, account, type, terms, rep and tax defaults come from
            ' the setup tables.
            sql.AppendLine("        s1.DCSalesTaxCodeRef, s1.DCItemSalesTaxRef, 10, @login, 'New Prospect', s1.GlobalTaxCalc")
            sql.AppendLine("    FROM tblSetup AS s1, tblSetup2 AS s2;")
            sql.AppendLine("END;")
        End If

        ' When the gate is not met, this returns an empty string.
        Return sql.ToString()
    End Function
End Class
