' Builds the T-SQL script that recreates the stored procedure dbo.uspHotlineNewJob, which adds a
' job or estimate row under an existing parent customer in one call. Create_Table_Sql builds the
' script only when the checked version is at least 1.0.180, and calls Drop_Object first. Otherwise
' it returns an empty string. Inside the procedure the steps run in a fixed order: read the
' settings, derive a name from the naming rule, make the name unique, then build the full name and
' check the depth. Last, it inserts the row, an optional invoice number and the copied contacts in
' one transaction.
Imports SSSettings.Utility
Imports System.Text
Public Class uspHotlineNewJob
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspHotlineNewJob", pSource, pTarget)
        IsProc = True
    End Sub

    ''' <summary>
    ''' New Version throws on a string that is not a dotted version number, so pCheckVerision must
    ''' be well formed. For versions below 1.0.180 nothing is appended, and the empty StringBuilder
    ''' yields an empty string.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New StringBuilder
        ' Versions compare part by part as numbers. Example: "1.0.200" is at least "1.0.180", so
        ' the script is built. "1.0.99" is lower, because 99 < 180 as numbers rather than as text.
        If New Version(pCheckVerision) >= New Version("1.0.180") Then
            Drop_Object()
            sb.AppendLine("create procedure dbo.uspHotlineNewJob(")
            sb.AppendLine("  @CustomerId uniqueidentifier, @ParentId uniqueidentifier, @CName nvarchar(4000), @CListID nvarchar(4000), @CCreateUser nvarchar(4000)")
            sb.AppendLine(", @CCompanyName nvarchar(4000), @CFirstName nvarchar(4000), @CLastName nvarchar(4000)")
            sb.AppendLine(", @CClass nvarchar(4000), @CARAccount nvarchar(4000), @CTypeRef nvarchar(4000), @CTermsRef nvarchar(4000), @CSalesRepRef nvarchar(4000), @CSalesTaxCodeRef nvarchar(4000), @CItemSalesTaxRef nvarchar(4000)")
            sb.AppendLine(", @CSAddr1 nvarchar(4000), @CSAddr2 nvarchar(4000), @CSAddr3 nvarchar(4000), @CSAddr4 nvarchar(4000), @CSCity nvarchar(4000), @CSState nvarchar(4000), @CSPostalCode nvarchar(4000), @CSCountry nvarchar(4000)")
            sb.AppendLine(", @CBAddr1 nvarchar(4000), @CBAddr2 nvarchar(4000), @CBAddr3 nvarchar(4000), @CBAddr4 nvarchar(4000), @CBCity nvarchar(4000), @CBState nvarchar(4000), @CBPostalCode nvarchar(4000), @CBCountry nvarchar(4000)")
            sb.AppendLine(", @CPhone nvarchar(4000), @CAltPhone nvarchar(4000), @CContact nvarchar(4000), @CAltContact nvarchar(4000), @CEMail nvarchar(4000), @CSEMail nvarchar(4000), @CJobTypeRef nvarchar(4000), @CJobDesc nvarchar(4000)")
            ' Only @isEstimate has a default, so the caller must pass every other parameter. Null
            ' values are allowed, and several of them are later replaced from the parent row.
            sb.AppendLine(", @SchedUserId int, @SchedDate datetime, @SchedStart smallint, @SchedEnd smallint, @GlobalTaxCalc tinyint, @isEstimate bit = 0, @CJobInstructions nvarchar(max), @raldaViaNote nvarchar(max)")
            sb.AppendLine(") as")
            sb.AppendLine("set nocount on;")
            ' With xact_abort on, a runtime error inside the later transaction rolls the whole
            ' transaction back. The job row, the invoice number and the copied contacts are
            ' therefore written together or not at all.
            sb.AppendLine("set xact_abort on;")
            sb.AppendLine("")
            sb.AppendLine("declare @isqbo bit, @wogen smallint, @nrule nvarchar(255), @max integer, @pName nvarchar(4000), @origpName nvarchar(4000), @added nvarchar(50), @CFullName nvarchar(4000);")
            ' @isqbo becomes 1 only when the USysInfo qb_mode value is 1. With no USysInfo row it
            ' stays null until the IsNull below turns it into 0.
            sb.AppendLine("set @isqbo = (select top 1 case qb_mode when 1 then 1 else 0 end from dbo.USysInfo);")
            ' @wogen is read only for jobs. For an estimate it stays null, so the invoice-number
            ' step near the end is skipped.
            sb.AppendLine("if @isEstimate = 0")
            sb.AppendLine("    select top 1 @nrule = JobNaming, @wogen = WOGenInvoice from dbo.tblSetup;")
            sb.AppendLine("else")
            sb.AppendLine("    select top 1 @nrule = ProspectJobNaming from dbo.tblSetup2;")
            sb.AppendLine("select @isqbo = IsNull(@isqbo, 0), @nrule = IsNull(@nrule, N'');")
            ' @max is the limit on name length: 255 when @isqbo is 1, otherwise 41.
            sb.AppendLine("select @max = case @isqbo when 1 then 255 else 41 end;")
            ' Both variables start as the parent's name. @pName may be cut to fit the length
            ' limit, while @origpName keeps the full value for building CFullName. If no parent
            ' row matches, both stay null.
            sb.AppendLine("select top 1 @pName = CName, @origpName = CName from dbo.tblCustomer where CustomerId = @ParentId;")
            sb.AppendLine("")
            sb.AppendLine("if @nrule like N'%Job Number%' begin")
            ' The counter is incremented and read in one statement, so the job takes the new number. This
            ' runs outside the transaction opened below.
            sb.AppendLine("    update dbo.tblSetup set @added = cast(NextJobNum + 1 as nvarchar(50)), NextJobNum = NextJobNum + 1;")
            ' Style 101 formats today as a 10-character mm/dd/yyyy string. Because the 'Job
            ' Number' test comes first, a rule that contains both phrases takes the job-number
            ' path.
            sb.AppendLine("end else if @nrule like N'%Date' ")
            sb.AppendLine("    select @added = convert(nvarchar(50), getdate(), 101);")
            sb.AppendLine("")
            ' Reserves room for @added plus the three-character ' - ' separator. Example: a limit
            ' of 41 and job number '123' give 41 - 3 - 3 = 35, so the parent name is cut to 35
            ' characters and 'name - 123' is at most 41. The plain 'Job Number' rule uses no
            ' parent name, so it is left out. The uniqueness loop below also works with this
            ' reduced @max.
            sb.AppendLine("if len(@added) > 0 and @nrule <> N'Job Number' begin")
            sb.AppendLine("    select @max = @max - len(@added) - 3;")
            sb.AppendLine("    select @pName = left(@pName, @max);")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("--Four defined job naming rules:      'Customer Name - Date';'Job Number';'Job Number - Customer Name';'Customer Name - Job Number'")
            sb.AppendLine("--Four defined estimate naming rules: 'Prospect Name - Date';'Job Number';'Job Number - Prospect Name';'Prospect Name - Job Number'")
            sb.AppendLine("--If job naming rule is blank: If @CName is supplied use it else we have to invent one.")
            ' The tests run from most specific to least: an exact 'Job Number' rule, then a
            ' prefix, then a suffix or date. A caller-supplied @CName is kept only when no rule
            ' applies, and an empty one falls back to the parent name.
            sb.AppendLine("if @nrule = N'Job Number' select @CName = @added;")
            sb.AppendLine("else if @nrule like N'Job Number%' select @CName = @added + N' - ' + @pName;")
            sb.AppendLine("else if @nrule like N'%Job Number' or @nrule like N'%Date' select @CName = @pName + N' - ' + @added;")
            sb.AppendLine("else if len(IsNull(@CName, N'')) = 0 select @CName = @pName")
            sb.AppendLine("")
            sb.AppendLine("--Since there is no UI involved in this name selection, we must assure we have a unique name, especially in the edge case where we set @CName = @pName.")
            sb.AppendLine("--This is expected to be a rare occurrence, so name length is controlled simply rather than by rebuilding according to the naming rule.")
            ' The check covers every tblCustomer row, not just the siblings under the same parent.
            sb.AppendLine("if exists(select * from dbo.tblCustomer where CName = @CName) begin")
            sb.AppendLine("    declare @i integer, @newmax integer, @newName nvarchar(4000), @numpart nvarchar(50);")
            sb.AppendLine("    select @i = 0, @newName = @CName;")
            ' Each pass appends ' (n)' and trims the base name so the result still fits @max.
            ' Example: with @max at 41 and a taken 41-character name, the first try keeps 37
            ' characters plus ' (1)'. Later tries use ' (2)', ' (3)' and so on, until no row has
            ' that name.
            sb.AppendLine("    while exists(select * from dbo.tblCustomer where CName = @newName) begin")
            sb.AppendLine("        select @i = @i + 1;")
            ' After 9999 attempts the procedure raises a severity-16 error and returns -1 before
            ' any insert, outside the transaction.
            sb.AppendLine("        if @i > 9999 begin raiserror(N'Exceeded 9999 tries to find a unique job name.', 16, 1); return -1; end")
            sb.AppendLine("        select @numpart = N' (' + cast(@i as nvarchar(50)) + N')'")
            sb.AppendLine("        select @newmax = @max - len(@numpart)")
            sb.AppendLine("        select @newName = left(@CName, @newmax) + @numpart")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    select @CName = @newName")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("--We have to use fnParentFullName with @ParentId (GrandparentFullName) and build on from there.  Then validate we haven't exceeded 5 levels.")
            ' Uses @origpName rather than the possibly cut @pName. When fnParentFullName returns
            ' null, null + ':' is null and IsNull drops the whole prefix. Example: parent 'P' and
            ' job 'J' with a null prefix give 'P:J'.
            sb.AppendLine("select @CFullName = IsNull(dbo.fnParentFullName(@ParentId) + N':', N'') + @origpName + N':' + @CName")
            ' A value above 4 from fnCustomerIdLevel for the parent stops the call with a
            ' severity-16 error and return -1, before anything is inserted.
            sb.AppendLine("if (select dbo.fnCustomerIdLevel(@ParentId)) > 4 begin raiserror(N'Exceeded 5 levels for Job.', 16, 2); return -1; end")
            sb.AppendLine("")
            sb.AppendLine("begin transaction")
            sb.AppendLine("insert dbo.tblCustomer (")
            sb.AppendLine("  CustomerId, ParentId, CName, CListID, CFullName, CCreateUser")
            sb.AppendLine(", CIsActive, CMktgAllow, PendingForQB, RecordType")
            sb.AppendLine(", CCompanyName, CFirstName, CLastName")
            sb.AppendLine(", CClass, CARAccount, CTypeRef, CTermsRef")
            sb.AppendLine(", CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef")
            sb.AppendLine(", CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry")
            sb.AppendLine(", CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry")
            sb.AppendLine(", CPhone, CAltPhone, CContact, CAltContact, CEMail, CSEMail, CJobTypeRef, CJobDesc")
            sb.AppendLine(", SchedUserId, SchedDate, SchedStart, SchedEnd")
            sb.AppendLine(", SMSNumber, SMSOptedIn, CFax, MarketingId, CLocation, CMapCode, CAccountNumber, CResaleNumber")
            sb.AppendLine(", CCreditLimit, CPriceLevel, CMemo, CPreferredSendMethod")
            sb.AppendLine(", CJobStatus, CJobBillType, GlobalTaxCalc, CJobInstructions, raldaViaNote, QboBillParentCustomer")
            ' The select pairs the parent row with every tblSetup row and keeps one. If @ParentId
            ' matches no customer or tblSetup is empty, no row is inserted and no error is raised.
            sb.AppendLine(") select top 1")
            sb.AppendLine("  @CustomerId, @ParentId, @CName, @CListID, @CFullName, @CCreateUser")
            ' Fixed flags: CIsActive and CMktgAllow are -1. PendingForQB is -1 for a job and 0 for
            ' an estimate. RecordType is 2 for a job and 12 for an estimate.
            sb.AppendLine(", -1, -1, case @isEstimate when 0 then -1 else 0 end, case @isEstimate when 0 then 2 else 12 end")
            sb.AppendLine(", @CCompanyName, @CFirstName, @CLastName")
            ' A null argument takes the parent's value through IsNull. The job type is the
            ' exception: it falls back to the setup default DCJobTypeRef instead.
            sb.AppendLine(", IsNull(@CClass, c.CClass), IsNull(@CARAccount, c.CARAccount), IsNull(@CTypeRef, c.CTypeRef), IsNull(@CTermsRef, c.CTermsRef)")
            sb.AppendLine(", IsNull(@CSalesRepRef, c.CSalesRepRef), IsNull(@CSalesTaxCodeRef, c.CSalesTaxCodeRef), IsNull(@CItemSalesTaxRef, c.CItemSalesTaxRef)")
            sb.AppendLine(", @CSAddr1, @CSAddr2, @CSAddr3, @CSAddr4, @CSCity, @CSState, @CSPostalCode, @CSCountry")
            sb.AppendLine(", @CBAddr1, @CBAddr2, @CBAddr3, @CBAddr4, @CBCity, @CBState, @CBPostalCode, @CBCountry")
            sb.AppendLine(", @CPhone, @CAltPhone, @CContact, @CAltContact, @CEMail, @CSEMail, IsNull(@CJobTypeRef, s.DCJobTypeRef), @CJobDesc")
            sb.AppendLine(", @SchedUserId, @SchedDate, @SchedStart, @SchedEnd")
            ' These fields are copied straight from the parent, with no parameter to override
            ' them.
            sb.AppendLine(", c.SMSNumber, c.SMSOptedIn, c.CFax, c.MarketingId, c.CLocation, c.CMapCode, c.CAccountNumber, c.CResaleNumber")
            sb.AppendLine(", c.CCreditLimit, c.CPriceLevel, c.CMemo, c.CPreferredSendMethod")
            ' CJobStatus is set to 1, and CJobBillType comes from tblSetup.
            sb.AppendLine(", 1, s.DCJobBillType, IsNull(@GlobalTaxCalc, c.GlobalTaxCalc), @CJobInstructions, @raldaViaNote")
            ' Estimates get 0. For a job, a parent with RecordType 0 takes the tblSetup2 setting,
            ' and any other parent passes on its own QboBillParentCustomer value.
            sb.AppendLine(", case @isEstimate when 0 then (case c.RecordType when 0 then (select top 1 QboBillParentCustomer from dbo.tblSetup2) else c.QboBillParentCustomer end) else 0 end")
            sb.AppendLine("from dbo.tblCustomer c, dbo.tblSetup s where c.CustomerId = @ParentId;")
            sb.AppendLine("")
            ' Runs only for jobs whose setup WOGenInvoice is nonzero. It comes after the insert
            ' and inside the transaction, and passes the new job's id and scheduled date.
            sb.AppendLine("if IsNull(@wogen, 0) <> 0")
            sb.AppendLine("    exec dbo.uspGenerateInvoiceNumber @CustomerId, @SchedDate;")
            sb.AppendLine("")
            ' Copies each of the parent's contacts to the new job. A parent with no contacts
            ' copies nothing.
            sb.AppendLine("insert dbo.tblContact(CustomerId, ACName, ACType, ACPhone)")
            sb.AppendLine("select @CustomerId, ACName, ACType, ACPhone from dbo.tblContact where CustomerId = @ParentId;")
            sb.AppendLine("commit transaction")
        End If
        ' Returns the assembled script, or an empty string when the version check failed.
        Return sb.ToString
    End Function

End Class
