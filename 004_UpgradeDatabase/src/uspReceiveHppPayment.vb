''' <summary>
''' Stores an incoming payment from version 1.0.182 on, returning an empty string for older versions
''' and otherwise calling Drop_Object and returning the create script. The generated procedure first
''' rejects an id already in tblPayment. It then checks the customer and each optional history,
''' batch-invoice and contract reference, clearing any that do not resolve and raising the outcome
''' flag. Depending on that flag, it writes one row to tblPayment or, when the flag is 3, to
''' tblPaymentOrphan. A linked contract may then move from quoted to sold, or from pending to active
''' along with its waiting jobs. The flag comes back as a one-row ReturnLevel result set.
''' </summary>
Public Class uspReceiveHppPayment
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspReceiveHppPayment", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim lRetStr As New System.Text.StringBuilder
        If New System.Version(pCheckVerision) >= New System.Version("1.0.182") Then
            Drop_Object()
            lRetStr.AppendLine("create procedure [dbo].[uspReceiveHppPayment] (  @serverid uniqueidentifier, @json nvarchar(max), @custid uniqueidentifier")
            lRetStr.AppendLine("    , @histId uniqueidentifier, @batid uniqueidentifier, @contId uniqueidentifier, @pmtDate datetime, @pmtAmt decimal(18, 4), @pmtNumber nvarchar(50)")
            lRetStr.AppendLine("    , @ccResptext nvarchar(50), @hppPmtType nvarchar(50), @hppCardType nvarchar(50), @hppNumber nvarchar(50), @hppAccountNumber nvarchar(50)")
            lRetStr.AppendLine("    , @savePmtOnFile nvarchar(50)  ) as")
            lRetStr.AppendLine("begin")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("set nocount on;")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("--tblPayment has FK constraints on CustomerId, ParentId, HistoryId, BatchInvoiceId, ContractId.  CustomerId can't be null but the other ids can.")
            lRetStr.AppendLine("--If CustomerId can't be found, it's an orphan we can't persist in tblPayment.")
            lRetStr.AppendLine("--If CustomerId can be found but HistoryId/BatchInvoiceId/ContractId can't, we can still persist the payment.")
            lRetStr.AppendLine("--A flag to let the app know of various outcomes.  0=success, 1=duplicate entry ignored, 2=invalid HistoryId/BatchInvoiceId/ContractId payment saved without it, 3=invalid customer Id, save to tblPaymentOrphan")
            lRetStr.AppendLine("declare @retval int, @isContractRecord bit, @isSavePmt smallint;")
            ' like against 'yes' has no wildcards, so it acts as a comparison under the database
            ' collation: 'yes' gives -1, while null, empty or any other text gives 0.
            lRetStr.AppendLine("select @retval = 0, @isContractRecord = 0, @isSavePmt = case when IsNull(@savePmtOnFile, N'') like N'yes' then -1 else 0 end;")
            lRetStr.AppendLine("")
            ' Only tblPayment is checked here; a match sets 1 and jumps straight to doreturn, so
            ' nothing is written or updated.
            lRetStr.AppendLine("if exists(select * from dbo.tblPayment where Id = @serverid)")
            lRetStr.AppendLine("begin")
            lRetStr.AppendLine("    --A duplicate entry, ignore it and inform the app.")
            lRetStr.AppendLine("    set @retval = 1;")
            lRetStr.AppendLine("    goto doreturn;")
            lRetStr.AppendLine("end")
            lRetStr.AppendLine("")
            ' While the flag is 3, the history and batch checks, the ParentId lookup and the
            ' tblPayment insert are all skipped.
            lRetStr.AppendLine("if not exists(select * from dbo.tblCustomer where CustomerId = @custid)")
            lRetStr.AppendLine("    --can't be persisted in tblPayment, persist in tblPaymentOrphan, no need to validate HistoryId/BatchInvoiceId/ContractId and can't look up ParentId.")
            lRetStr.AppendLine("    set @retval = 3;")
            lRetStr.AppendLine("")
            ' An unknown history id is cleared to null and sets flag 2, so the payment row is
            ' written without it.
            lRetStr.AppendLine("if @retval <> 3 and @histid is not null and not exists(select * from dbo.tblHistory where HistoryId = @histid)")
            lRetStr.AppendLine("begin")
            lRetStr.AppendLine("    --set a flag informing the app that @histid couldn't be used but continue to persist the payment in tblPayment")
            lRetStr.AppendLine("    set @histid = null;")
            lRetStr.AppendLine("    set @retval = 2;")
            lRetStr.AppendLine("end")
            lRetStr.AppendLine("")
            ' Batch invoice ids are treated the same way: unknown ones are cleared to null and set
            ' flag 2.
            lRetStr.AppendLine("if @retval <> 3 and @batid is not null and not exists(select * from dbo.tblBatchInvoice where BatchInvoiceId = @batid)")
            lRetStr.AppendLine("begin")
            lRetStr.AppendLine("    --set a flag informing the app that @batid couldn't be used but continue to persist the payment in tblPayment")
            lRetStr.AppendLine("    set @batid = null;")
            lRetStr.AppendLine("    set @retval = 2;")
            lRetStr.AppendLine("end")
            lRetStr.AppendLine("")
            ' An id found in tblContract is kept and marked as a contract record, one found only
            ' in tblContractHistory is kept unmarked, and one found in neither is cleared and sets
            ' flag 2.
            lRetStr.AppendLine("if @contId is not null")
            lRetStr.AppendLine("begin")
            lRetStr.AppendLine("    if exists(select * from dbo.tblContract where Id = @contId)")
            lRetStr.AppendLine("        set @isContractRecord = 1;")
            lRetStr.AppendLine("    else if not exists(select * from dbo.tblContractHistory where Id = @contId)")
            lRetStr.AppendLine("    begin")
            lRetStr.AppendLine("        --set a flag informing the app that @contId couldn't be used but continue to persist the payment in tblPayment")
            lRetStr.AppendLine("        set @contId = null;")
            lRetStr.AppendLine("        set @retval = 2;")
            lRetStr.AppendLine("    end")
            lRetStr.AppendLine("end")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("--Note that tblCustomer does not have a FK constraint on ParentId but tblPayment does.  Assure ParentId exists as CustomerId or don't use it.")
            lRetStr.AppendLine("declare @pid uniqueidentifier;")
            lRetStr.AppendLine("if @retval <> 3")
            lRetStr.AppendLine("begin")
            ' ParentId is read from the customer row and kept only if it also exists as a
            ' CustomerId; otherwise it is stored as null.
            lRetStr.AppendLine("    select top 1 @pid = ParentId from dbo.tblCustomer where CustomerId = @custid")
            lRetStr.AppendLine("    if @pid is not null and not exists(select * from dbo.tblCustomer where CustomerId = @pid) set @pid = null")
            lRetStr.AppendLine("end")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("declare @acct nvarchar(50), @pmtMethod nvarchar(50);")
            ' ACH payments store the account number in CCAccount and all other types store the
            ' card number; the method text comes from dbo.fnHppCardTypeToQBPmtMethod.
            lRetStr.AppendLine("select @acct = case when @hppPmtType = 'ACH' then @hppAccountNumber else @hppNumber end, @pmtMethod = dbo.fnHppCardTypeToQBPmtMethod(@hppPmtType, @hppCardType)")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("if @retval <> 3")
            lRetStr.AppendLine("begin")
            lRetStr.AppendLine("    insert dbo.tblPayment")
            lRetStr.AppendLine("    (Id,       CustomerId, ParentId, HistoryId, BatchInvoiceId, PmtDate, PmtAmount, PmtMethod,  PmtNumber, CardConnect, CCReqType, CCAccount, CCRetref, CCRespstat, CCResptext, CCJsonResp, SaveProfileOnFile)")
            lRetStr.AppendLine("    values")
            ' CardConnect -1, CCReqType 'auth' and CCRespstat 'A' are fixed values, and @pmtNumber
            ' fills both PmtNumber and CCRetref.
            lRetStr.AppendLine("    (@serverid, @custid,   @pid,     @histid,  @batid,         @pmtDate, @pmtAmt,   @pmtMethod, @pmtNumber,    -1,       'auth',     @acct,  @pmtNumber,    'A',    @ccResptext,   @json,   @isSavePmt   )")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("    if @contId is not null")
            lRetStr.AppendLine("    begin")
            ' A tblContract match is written to ContractRecordId and a tblContractHistory match to
            ' ContractId, each through an update of the row just inserted.
            lRetStr.AppendLine("        if @isContractRecord = 1")
            lRetStr.AppendLine("            update dbo.tblPayment set ContractRecordId = @contId where Id = @serverid;")
            lRetStr.AppendLine("        else")
            lRetStr.AppendLine("            update dbo.tblPayment set ContractId = @contId where Id = @serverid;")
            lRetStr.AppendLine("    end")
            lRetStr.AppendLine("end")
            ' A repeated orphan id still returns 3, unlike a repeated tblPayment id, which returns
            ' 1.
            lRetStr.AppendLine("else if not exists(select * from dbo.tblPaymentOrphan where Id = @serverid) --ignore duplicates silently here")
            lRetStr.AppendLine("begin")
            lRetStr.AppendLine("    insert dbo.tblPaymentOrphan")
            lRetStr.AppendLine("    (Id,       CustomerId, ParentId, HistoryId, BatchInvoiceId, PmtDate, PmtAmount, PmtMethod,  PmtNumber, CardConnect, CCReqType, CCAccount, CCRetref, CCRespstat, CCResptext, CCJsonResp, SaveProfileOnFile)")
            lRetStr.AppendLine("    values")
            ' On this path @pid is still null, because the ParentId lookup ran only when the flag
            ' was not 3, and the history and batch ids are stored exactly as passed.
            lRetStr.AppendLine("    (@serverid, @custid,   @pid,     @histid,  @batid,         @pmtDate, @pmtAmt,   @pmtMethod, @pmtNumber,    -1,       'auth',     @acct,  @pmtNumber,    'A',    @ccResptext,   @json,   @isSavePmt   )")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("    if @contId is not null")
            lRetStr.AppendLine("    begin")
            lRetStr.AppendLine("        if @isContractRecord = 1")
            lRetStr.AppendLine("            update dbo.tblPaymentOrphan set ContractRecordId = @contId where Id = @serverid;")
            lRetStr.AppendLine("        else")
            lRetStr.AppendLine("            update dbo.tblPaymentOrphan set ContractId = @contId where Id = @serverid;")
            lRetStr.AppendLine("    end")
            lRetStr.AppendLine("end")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("if @retval <> 3 and @contId is not null")
            lRetStr.AppendLine("begin")
            lRetStr.AppendLine("    declare @status tinyint, @autoBill smallint, @setPending smallint, @realContId uniqueidentifier;")
            ' A history id is resolved to its contract through tblContractHistory.ContractId, so
            ' the status changes below act on tblContract.
            lRetStr.AppendLine("    if @isContractRecord = 1 select @realContId = @contId else select @realContId = ContractId from dbo.tblContractHistory where Id = @contId;")
            ' tblContract and tblSetup2 are cross-joined, so the auto-bill settings come from
            ' whichever tblSetup2 row top 1 returns; if either table yields no row, the variables
            ' stay null and no status changes.
            lRetStr.AppendLine("    select top 1 @status = t.Status, @autoBill = s.SAAutoBill, @setPending = s.SAAutoBillSetPendingWhenDeclined from dbo.tblContract t, dbo.tblSetup2 s where t.Id = @realContId;")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("    --If contract is quoted, set contract to sold.")
            lRetStr.AppendLine("    if @status = 3")
            lRetStr.AppendLine("        update dbo.tblContract set [Status] = 4 where Id = @realContId;")
            lRetStr.AppendLine("    --If contract is pending and auto-bill settings are enabled, set contract and pending jobs to active.")
            ' Both auto-bill settings must be exactly -1; any other value, including null, leaves
            ' a pending contract unchanged.
            lRetStr.AppendLine("    else if @status = 5 and @autoBill = -1 and @setPending = -1")
            lRetStr.AppendLine("    begin")
            lRetStr.AppendLine("        update dbo.tblContract set [Status] = 0 where Id = @realContId;")
            lRetStr.AppendLine("")
            ' Only this contract's jobs still at CJobStatus 0 move to 1; jobs at any other status
            ' are untouched.
            lRetStr.AppendLine("        update j set CJobStatus = 1")
            lRetStr.AppendLine("        from dbo.tblContract t join dbo.tblContractJob cj on t.Id = cj.ContractId join dbo.tblCustomer j on cj.CustomerId = j.CustomerId")
            lRetStr.AppendLine("        where t.Id = @realContId and j.CJobStatus = 0;")
            lRetStr.AppendLine("    end")
            lRetStr.AppendLine("end")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("doreturn:")
            ' Every path that reaches this label, including the duplicate jump, returns one
            ' ReturnLevel row, and the return code is then 0.
            lRetStr.AppendLine("select @retval ReturnLevel")
            lRetStr.AppendLine("return 0;")
            lRetStr.AppendLine("")
            lRetStr.AppendLine("end")
        End If
        Return lRetStr.ToString
    End Function
End Class
