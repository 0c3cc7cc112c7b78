' Generates the T-SQL that creates an update trigger on dbo.tblCustomer, which writes change
' records into dbo.tblRtzSync and dbo.tblRtzSyncProperty for customers whose old RecordType is 10,
' 11 or 12. The constructor hands the object name and both Database instances to TableBase and
' flags the object as a trigger. Create_Table_Sql then checks the supplied version string, calls
' Drop_Object and returns the script text. Inside the trigger, each updated customer is visited
' once. A CName change first queues 'CParentFullName' updates for qualifying children. A set of
' flags then decides whether the row's own changed columns are compared and logged as one sync row
' plus one property row per changed column.
Imports System.Data.SqlClient
Imports SSDB

Public Class trgCustomerBeldara_Update
    Inherits TableBase

    ''' <summary>
    ''' The name passed to the base constructor matches the trigger name used in the CREATE TRIGGER
    ''' text below, so both places must change together.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.new("trgCustomerBeldara_Update", pSource, pTarget)
        IsTrigger = True
    End Sub

    ''' <summary>
    ''' System.Version compares component by component as numbers, so "1.0.99" counts as lower than
    ''' "1.0.110" (99 &lt; 110) and yields an empty script, while "1.0.110" or "1.0.200" builds the
    ''' full trigger. A string that System.Version cannot parse makes the constructor throw before
    ''' anything is built.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim rebuildSql As New System.Text.StringBuilder

        '1.0.110 - split out dbo.tblCustomer Beldara trigger into separate triggers per table
        If New Version(pCheckVerision) >= New Version("1.0.110") Then
            ' Drop_Object is called only inside the version check, so for older versions nothing
            ' is dropped and nothing is built.
            Drop_Object()

            rebuildSql.AppendLine("Create TRIGGER dbo.trgCustomerBeldara_Update")
            rebuildSql.AppendLine("    ON  dbo.tblCustomer")
            rebuildSql.AppendLine("    For UPDATE")
            rebuildSql.AppendLine("AS ")
            rebuildSql.AppendLine("BEGIN")
            rebuildSql.AppendLine("    set nocount on;")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("    --If no Beldara devices are set up, this trigger is not relevant.")
            ' This exit comes before any cursor work, so when the device setup table is empty, an
            ' update of any size on tblCustomer costs one existence check and writes nothing.
            rebuildSql.AppendLine("    if not exists(select * from dbo.tblRtzDeviceSetup) return")
            rebuildSql.AppendLine("")
            ' These flags are reset at the top of each loop pass, so a decision made for one
            ' customer cannot carry over to the next.
            rebuildSql.AppendLine("    declare @removeEstimate bit, @testPropertyChanges bit")
            rebuildSql.AppendLine("    declare @typeChanged bit, @salesRepChanged bit, @oldSalesRepHasHandset bit")
            rebuildSql.AppendLine("    declare @wasEstimate bit, @cnameChanged bit")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("    declare @oldRecordType tinyint, @newRecordType tinyint")
            rebuildSql.AppendLine("    declare @oldSalesRep nvarchar(255), @newSalesRep nvarchar(255)")
            rebuildSql.AppendLine("    declare @oldInactiveOrDeleted bit, @newInactiveOrDeleted bit")
            rebuildSql.AppendLine("    declare @oldNTEditSeq int, @newNTEditSeq int")
            rebuildSql.AppendLine("    declare @newUploadReady smallint")
            rebuildSql.AppendLine("    declare @syncTypeStr nvarchar(25)")
            rebuildSql.AppendLine("")
            ' @fields holds at most one row: one bit column per tracked tblCustomer column, set to
            ' 1 when that column's value differs between deleted and inserted. Its column list and
            ' order must match the insert list and the CASE list further down.
            rebuildSql.AppendLine("    declare @fields table(CStatus bit, CName bit, CCompanyName bit, CFirstName bit, CLastName bit, CBAddr1 bit, CBAddr2 bit, CBAddr3 bit, CBAddr4 bit, CBCity bit, CBState bit, CBPostalCode bit")
            rebuildSql.AppendLine("        , CSAddr1 bit, CSAddr2 bit, CSAddr3 bit, CSAddr4 bit, CSCity bit, CSState bit, CSPostalCode bit, CPhone bit, CAltPhone bit, CEMail bit, CContact bit, CJobStatus bit")
            rebuildSql.AppendLine("        , CNote bit, CJobInstructions bit, MarketingId bit, SchedDate bit, SchedStart bit, SchedEnd bit, CSalesTaxCodeRef bit, CItemSalesTaxRef bit, CJobTypeRef bit, RecordType bit")
            rebuildSql.AppendLine("        , CUDF1 bit, CUDF2 bit, CUDF3 bit, CUDF4 bit, CUDF5 bit, CUDF6 bit, CUDF7 bit, CUDF8 bit, CUDF9 bit, CUDF10 bit, CUDF11 bit, CUDF12 bit")
            rebuildSql.AppendLine("        , JUDF1 bit, JUDF2 bit, JUDF3 bit, JUDF4 bit, JUDF5 bit, JUDF6 bit, JUDF7 bit, JUDF8 bit, JUDF9 bit, JUDF10 bit, JUDF11 bit, JUDF12 bit)")
            ' @records receives one row per changed column name. It feeds tblRtzSyncProperty, so a
            ' name written here must be the exact property name expected downstream.
            rebuildSql.AppendLine("    declare @records table(field nvarchar(100))")
            ' @pnames lets one generated Id per child be reused in both the tblRtzSync and the
            ' tblRtzSyncProperty inserts, so each property row points at its own sync row.
            rebuildSql.AppendLine("    declare @pnames table(Id uniqueidentifier, ItemId uniqueidentifier, ItemType nvarchar(50))")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("    declare @id uniqueidentifier, @syncid uniqueidentifier")
            rebuildSql.AppendLine("    declare @t table(customerId uniqueidentifier)")
            rebuildSql.AppendLine("")
            ' Multi-row updates are handled by copying every affected key into @t and consuming
            ' them one at a time. Each pass deletes the key it took, so the loop ends after
            ' exactly as many passes as there are distinct keys. "top 1" has no ORDER BY, so the
            ' order of processing is not fixed.
            rebuildSql.AppendLine("    insert @t (customerId) select customerId from deleted ")
            rebuildSql.AppendLine("    while exists(select * from @t)")
            rebuildSql.AppendLine("    begin")
            rebuildSql.AppendLine("        select top 1 @id = customerId from @t")
            rebuildSql.AppendLine("        delete @t where customerId = @id")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("        --initialize data and filter by RecordType, records that were already inactive or deleted, records being edited by NT Service and records not UploadReady")
            ' Resetting to null matters because a SELECT that assigns variables leaves them
            ' unchanged when it matches no row. Without the reset, a customer with no matching row
            ' would be judged on the previous customer's values.
            rebuildSql.AppendLine("        set @oldRecordType = null; set @newRecordType = null; set @oldSalesRep = null; set @newSalesRep = null; set @newInactiveOrDeleted = null; set @oldInactiveOrDeleted = null; set @oldNTEditSeq = null; set @newNTEditSeq = null; set @newUploadReady = null")
            rebuildSql.AppendLine("")
            ' deleted and inserted are joined on CustomerId and filtered to @id, so each variable
            ' pair holds the before and after value of one row. Inactive-or-deleted is folded to 1
            ' when CIsActive is 0 or Deleted is non-zero. For example, CIsActive 1 and Deleted 0
            ' gives 0.
            rebuildSql.AppendLine("        select @oldRecordType = d.RecordType, @newRecordType = i.RecordType, @oldSalesRep = d.CSalesRepRef, @newSalesRep = i.CSalesRepRef, @oldNTEditSeq = d.NTEditSeq, @newNTEditSeq = i.NTEditSeq, @newUploadReady = i.UploadReady")
            rebuildSql.AppendLine("            , @oldInactiveOrDeleted = case when d.CIsActive = 0 or d.Deleted <> 0 then 1 else 0 end ")
            rebuildSql.AppendLine("            , @newInactiveOrDeleted = case when i.CIsActive = 0 or i.Deleted <> 0 then 1 else 0 end ")
            rebuildSql.AppendLine("            , @cnameChanged = case when IsNull(d.CName, '') <> IsNull(i.CName, '') then 1 else 0 end")
            rebuildSql.AppendLine("            from deleted d join inserted i on d.CustomerId = i.CustomerId where d.CustomerId = @id")
            rebuildSql.AppendLine("")
            ' Only rows whose old RecordType is 10, 11 or 12 go any further. A row moving into one
            ' of these types from another type is skipped here.
            rebuildSql.AppendLine("        if @oldRecordType not in (10, 11, 12) continue")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("        --Because of the added calculated value 'CParentFullName', it's possible the CName change of a Prospect / Prospect Location that is or is not on any handset could affect CParentFullName value for any of its children that are on handsets.")
            rebuildSql.AppendLine("        --This is independent of our calculated @testPropertyChanges for this @id.  It should also happen regardless of whether NT Service is changing CName value or CYLEREX is changing it and regardless of some of the other normal factors as well.")
            ' This block sits before the three continue checks further down, so the child fan-out
            ' still runs when the parent was already inactive, is not upload-ready, or has had its
            ' NTEditSeq changed.
            rebuildSql.AppendLine("        if IsNull(@cnameChanged, 0) <> 0")
            rebuildSql.AppendLine("        begin")
            ' Table variables keep their rows across loop passes, so @pnames is emptied first.
            ' Otherwise, children of an earlier customer would be queued a second time.
            rebuildSql.AppendLine("            delete @pnames")
            rebuildSql.AppendLine("            insert @pnames(Id, ItemId, ItemType)")
            ' The CASE maps RecordType 10 and 11 to 'contact' and 12 to 'estimate'. A child of any
            ' other type gets a null ItemType in the sync row.
            rebuildSql.AppendLine("            select newid(), c.CustomerId, case c.RecordType when 10 then 'contact' when 11 then 'contact' when 12 then 'estimate' end")
            rebuildSql.AppendLine("            from dbo.fnChildCustomerIds(@id) f join dbo.tblCustomer c on f.CustomerId = c.CustomerId")
            ' Only active, non-deleted children that fnIsBeldaraCustomer rates at 10 or more are
            ' queued.
            rebuildSql.AppendLine("            where c.CIsActive <> 0 and c.Deleted = 0 and dbo.fnIsBeldaraCustomer(c.CustomerId) >= 10")
            rebuildSql.AppendLine("")
            ' Each queued child gets one 'update' row and one 'CParentFullName' property row
            ' sharing the same Id. Three qualifying children therefore produce three sync rows and
            ' three property rows.
            rebuildSql.AppendLine("            insert dbo.tblRtzSync(Id, ItemId, ItemType, ChangeType) select Id, ItemId, ItemType, 'update' from @pnames")
            rebuildSql.AppendLine("            insert dbo.tblRtzSyncProperty(SyncId, PropertyName) select Id, 'CParentFullName' from @pnames")
            rebuildSql.AppendLine("        end")
            rebuildSql.AppendLine("")
            ' From here on, processing skips a customer that was already inactive or deleted
            ' before this update, one whose new UploadReady is 0, and one whose NTEditSeq changed
            ' in this update. For example, NTEditSeq going from 5 to 6 skips the row, while 5
            ' staying 5 lets it through.
            rebuildSql.AppendLine("        if @oldInactiveOrDeleted = 1 continue")
            rebuildSql.AppendLine("        if @newUploadReady = 0 continue")
            rebuildSql.AppendLine("        if @oldNTEditSeq <> @newNTEditSeq continue")
            rebuildSql.AppendLine("        ")
            rebuildSql.AppendLine("        set @removeEstimate = 0; set @testPropertyChanges = 0;")
            rebuildSql.AppendLine("        set @typeChanged = 0; set @salesRepChanged = 0; set @oldSalesRepHasHandset = 0;")
            rebuildSql.AppendLine("        set @wasEstimate = 0;")
            rebuildSql.AppendLine("        ")
            ' @wasEstimate depends on the old RecordType only. An estimate being turned into a
            ' contact is still treated as an estimate for the checks below.
            rebuildSql.AppendLine("        if @oldRecordType = 12 set @wasEstimate = 1")
            rebuildSql.AppendLine("        if @oldRecordType <> @newRecordType set @typeChanged = 1 --RecordType is not nullable")
            ' Mapping null to '' makes null and '' count as equal. A rep going from null to 'A'
            ' counts as a change, and null staying null does not.
            rebuildSql.AppendLine("        if IsNull(@oldSalesRep, '') <> IsNull(@newSalesRep, '') set @salesRepChanged = 1 --CSalesRepRef is nullable")
            rebuildSql.AppendLine("        ")
            ' The device assignment lookup runs only when there was an old rep. A customer with no
            ' rep keeps @oldSalesRepHasHandset at 0 and cannot enter the estimate paths.
            rebuildSql.AppendLine("        if @oldSalesRep is not null")
            rebuildSql.AppendLine("            if exists(select * from dbo.tblRtzDeviceAssign where SalesRep = @oldSalesRep) set @oldSalesRepHasHandset = 1")
            rebuildSql.AppendLine("")
            ' @removeEstimate covers an estimate whose rep had a device and that changed type,
            ' changed rep or became inactive or deleted. Within this script its effect is to keep
            ' the property comparison below from running for that row, so no update record is
            ' logged for it.
            rebuildSql.AppendLine("        if @wasEstimate = 1 and @oldSalesRepHasHandset = 1 and (@typeChanged = 1 or @salesRepChanged = 1 or @newInactiveOrDeleted = 1) set @removeEstimate = 1")
            rebuildSql.AppendLine("")
            ' An estimate that stays with the same rep, type and active state takes the property
            ' comparison path. For example, an estimate whose rep has a device and only its CPhone
            ' changed reaches here with @removeEstimate 0.
            rebuildSql.AppendLine("        if @wasEstimate = 1 and @oldSalesRepHasHandset = 1 and @removeEstimate = 0 set @testPropertyChanges = 1")
            rebuildSql.AppendLine("")
            ' With no BEGIN/END, the ELSE belongs to the inner IF, so it runs only for a
            ' non-estimate whose type is unchanged. A contact whose rep changed from A to B, or
            ' whose rep has no device, falls to the ELSE. It is then logged only if some active,
            ' non-deleted child with RecordType 12 has a rep with a device assignment.
            rebuildSql.AppendLine("        if @wasEstimate = 0 and @typeChanged = 0")
            rebuildSql.AppendLine("            if @salesRepChanged = 0 and @oldSalesRepHasHandset = 1")
            rebuildSql.AppendLine("                set @testPropertyChanges = 1")
            rebuildSql.AppendLine("            else if exists(select * from dbo.tblRtzDeviceAssign a join dbo.tblCustomer c on a.SalesRep = c.CSalesRepRef where c.ParentId = @id and c.CIsActive <> 0 and c.Deleted = 0 and c.RecordType = 12)")
            rebuildSql.AppendLine("                set @testPropertyChanges = 1")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("        if @testPropertyChanges = 1")
            rebuildSql.AppendLine("        begin")
            ' The ItemType written to tblRtzSync follows the old type. An estimate reaching this
            ' point is logged as 'estimate', and anything else as 'contact'.
            rebuildSql.AppendLine("            if @wasEstimate = 1")
            rebuildSql.AppendLine("                set @syncTypeStr = 'estimate'")
            rebuildSql.AppendLine("            else")
            rebuildSql.AppendLine("                set @syncTypeStr = 'contact'")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("            --compare deleted to inserted to see what changed")
            ' Emptying @fields first, together with the single-row insert, keeps exactly one flag
            ' row in @fields for the checks that read "top 1" from it.
            rebuildSql.AppendLine("            delete @fields")
            rebuildSql.AppendLine("            insert @fields(CStatus, CName, CCompanyName, CFirstName, CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode")
            rebuildSql.AppendLine("                    , CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CPhone, CAltPhone, CEMail, CContact, CJobStatus, CNote, CJobInstructions, MarketingId, SchedDate, SchedStart, SchedEnd, CSalesTaxCodeRef, CItemSalesTaxRef, CJobTypeRef, RecordType")
            rebuildSql.AppendLine("                    , CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12, JUDF1, JUDF2, JUDF3, JUDF4, JUDF5, JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12)")
            rebuildSql.AppendLine("            select top 1 ")
            rebuildSql.AppendLine("                  case when IsNull(d.CStatus, '') <> IsNull(i.CStatus, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CName, '') <> IsNull(i.CName, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CCompanyName, '') <> IsNull(i.CCompanyName, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CFirstName, '') <> IsNull(i.CFirstName, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CLastName, '') <> IsNull(i.CLastName, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CBAddr1, '') <> IsNull(i.CBAddr1, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CBAddr2, '') <> IsNull(i.CBAddr2, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CBAddr3, '') <> IsNull(i.CBAddr3, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CBAddr4, '') <> IsNull(i.CBAddr4, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CBCity, '') <> IsNull(i.CBCity, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CBState, '') <> IsNull(i.CBState, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CBPostalCode, '') <> IsNull(i.CBPostalCode, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CSAddr1, '') <> IsNull(i.CSAddr1, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CSAddr2, '') <> IsNull(i.CSAddr2, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CSAddr3, '') <> IsNull(i.CSAddr3, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CSAddr4, '') <> IsNull(i.CSAddr4, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CSCity, '') <> IsNull(i.CSCity, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CSState, '') <> IsNull(i.CSState, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CSPostalCode, '') <> IsNull(i.CSPostalCode, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CPhone, '') <> IsNull(i.CPhone, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CAltPhone, '') <> IsNull(i.CAltPhone, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CEMail, '') <> IsNull(i.CEMail, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CContact, '') <> IsNull(i.CContact, '') then 1 else 0 end")
            ' From here, some flags are tied to @wasEstimate: CJobStatus, CJobInstructions,
            ' MarketingId, the schedule columns and JUDF1–12 count only for estimates, while
            ' CNote, RecordType and CUDF1–12 count only for the other types. A CNote edit on an
            ' estimate is therefore never logged.
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and d.CJobStatus <> i.CJobStatus then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CNote, '') <> IsNull(i.CNote, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.CJobInstructions, '') <> IsNull(i.CJobInstructions, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.MarketingId, '00000000-0000-0000-0000-000000000000') <> IsNull(i.MarketingId, '00000000-0000-0000-0000-000000000000') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.SchedDate, '') <> IsNull(i.SchedDate, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and d.SchedStart <> i.SchedStart then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and d.SchedEnd <> i.SchedEnd then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CSalesTaxCodeRef, '') <> IsNull(i.CSalesTaxCodeRef, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CItemSalesTaxRef, '') <> IsNull(i.CItemSalesTaxRef, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when IsNull(d.CJobTypeRef, '') <> IsNull(i.CJobTypeRef, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and d.RecordType <> i.RecordType then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF1, '') <> IsNull(i.CUDF1, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF2, '') <> IsNull(i.CUDF2, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF3, '') <> IsNull(i.CUDF3, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF4, '') <> IsNull(i.CUDF4, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF5, '') <> IsNull(i.CUDF5, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF6, '') <> IsNull(i.CUDF6, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF7, '') <> IsNull(i.CUDF7, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF8, '') <> IsNull(i.CUDF8, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF9, '') <> IsNull(i.CUDF9, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF10, '') <> IsNull(i.CUDF10, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF11, '') <> IsNull(i.CUDF11, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 0 and IsNull(d.CUDF12, '') <> IsNull(i.CUDF12, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF1, '') <> IsNull(i.JUDF1, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF2, '') <> IsNull(i.JUDF2, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF3, '') <> IsNull(i.JUDF3, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF4, '') <> IsNull(i.JUDF4, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF5, '') <> IsNull(i.JUDF5, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF6, '') <> IsNull(i.JUDF6, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF7, '') <> IsNull(i.JUDF7, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF8, '') <> IsNull(i.JUDF8, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF9, '') <> IsNull(i.JUDF9, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF10, '') <> IsNull(i.JUDF10, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF11, '') <> IsNull(i.JUDF11, '') then 1 else 0 end")
            rebuildSql.AppendLine("                , case when @wasEstimate = 1 and IsNull(d.JUDF12, '') <> IsNull(i.JUDF12, '') then 1 else 0 end")
            rebuildSql.AppendLine("            from deleted d join inserted i on d.CustomerId = i.CustomerId where d.CustomerId = @id")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("            --translate columnar changed flags to rows")
            rebuildSql.AppendLine("            delete @records")
            ' Each non-zero flag becomes one row named after its column. If @fields has no row,
            ' the subquery yields null, the comparison is not true, and nothing is inserted.
            rebuildSql.AppendLine("            if (select top 1 CStatus from @fields) <> 0 insert @records(field) values('CStatus')")
            rebuildSql.AppendLine("            if (select top 1 CName from @fields) <> 0 insert @records(field) values('CName')")
            rebuildSql.AppendLine("            if (select top 1 CCompanyName from @fields) <> 0 insert @records(field) values('CCompanyName')")
            rebuildSql.AppendLine("            if (select top 1 CFirstName from @fields) <> 0 insert @records(field) values('CFirstName')")
            rebuildSql.AppendLine("            if (select top 1 CLastName from @fields) <> 0 insert @records(field) values('CLastName')")
            rebuildSql.AppendLine("            if (select top 1 CBAddr1 from @fields) <> 0 insert @records(field) values('CBAddr1')")
            rebuildSql.AppendLine("            if (select top 1 CBAddr2 from @fields) <> 0 insert @records(field) values('CBAddr2')")
            rebuildSql.AppendLine("            if (select top 1 CBAddr3 from @fields) <> 0 insert @records(field) values('CBAddr3')")
            rebuildSql.AppendLine("            if (select top 1 CBAddr4 from @fields) <> 0 insert @records(field) values('CBAddr4')")
            rebuildSql.AppendLine("            if (select top 1 CBCity from @fields) <> 0 insert @records(field) values('CBCity')")
            rebuildSql.AppendLine("            if (select top 1 CBState from @fields) <> 0 insert @records(field) values('CBState')")
            rebuildSql.AppendLine("            if (select top 1 CBPostalCode from @fields) <> 0 insert @records(field) values('CBPostalCode')")
            rebuildSql.AppendLine("            if (select top 1 CSAddr1 from @fields) <> 0 insert @records(field) values('CSAddr1')")
            rebuildSql.AppendLine("            if (select top 1 CSAddr2 from @fields) <> 0 insert @records(field) values('CSAddr2')")
            rebuildSql.AppendLine("            if (select top 1 CSAddr3 from @fields) <> 0 insert @records(field) values('CSAddr3')")
            rebuildSql.AppendLine("            if (select top 1 CSAddr4 from @fields) <> 0 insert @records(field) values('CSAddr4')")
            rebuildSql.AppendLine("            if (select top 1 CSCity from @fields) <> 0 insert @records(field) values('CSCity')")
            rebuildSql.AppendLine("            if (select top 1 CSState from @fields) <> 0 insert @records(field) values('CSState')")
            rebuildSql.AppendLine("            if (select top 1 CSPostalCode from @fields) <> 0 insert @records(field) values('CSPostalCode')")
            rebuildSql.AppendLine("            if (select top 1 CPhone from @fields) <> 0 insert @records(field) values('CPhone')")
            rebuildSql.AppendLine("            if (select top 1 CAltPhone from @fields) <> 0 insert @records(field) values('CAltPhone')")
            rebuildSql.AppendLine("            if (select top 1 CEMail from @fields) <> 0 insert @records(field) values('CEMail')")
            rebuildSql.AppendLine("            if (select top 1 CContact from @fields) <> 0 insert @records(field) values('CContact')")
            rebuildSql.AppendLine("            if (select top 1 CJobStatus from @fields) <> 0 insert @records(field) values('CJobStatus')")
            rebuildSql.AppendLine("            if (select top 1 CNote from @fields) <> 0 insert @records(field) values('CNote')")
            rebuildSql.AppendLine("            if (select top 1 CJobInstructions from @fields) <> 0 insert @records(field) values('CJobInstructions')")
            rebuildSql.AppendLine("            if (select top 1 MarketingId from @fields) <> 0 insert @records(field) values('MarketingId')")
            rebuildSql.AppendLine("            if (select top 1 SchedDate from @fields) <> 0 insert @records(field) values('SchedDate')")
            rebuildSql.AppendLine("            if (select top 1 SchedStart from @fields) <> 0 insert @records(field) values('SchedStart')")
            rebuildSql.AppendLine("            if (select top 1 SchedEnd from @fields) <> 0 insert @records(field) values('SchedEnd')")
            rebuildSql.AppendLine("            if (select top 1 CSalesTaxCodeRef from @fields) <> 0 insert @records(field) values('CSalesTaxCodeRef')")
            rebuildSql.AppendLine("            if (select top 1 CItemSalesTaxRef from @fields) <> 0 insert @records(field) values('CItemSalesTaxRef')")
            rebuildSql.AppendLine("            if (select top 1 CJobTypeRef from @fields) <> 0 insert @records(field) values('CJobTypeRef')")
            rebuildSql.AppendLine("            if (select top 1 RecordType from @fields) <> 0 insert @records(field) values('RecordType')")
            rebuildSql.AppendLine("            if (select top 1 CUDF1 from @fields) <> 0 insert @records(field) values('CUDF1')")
            rebuildSql.AppendLine("            if (select top 1 CUDF2 from @fields) <> 0 insert @records(field) values('CUDF2')")
            rebuildSql.AppendLine("            if (select top 1 CUDF3 from @fields) <> 0 insert @records(field) values('CUDF3')")
            rebuildSql.AppendLine("            if (select top 1 CUDF4 from @fields) <> 0 insert @records(field) values('CUDF4')")
            rebuildSql.AppendLine("            if (select top 1 CUDF5 from @fields) <> 0 insert @records(field) values('CUDF5')")
            rebuildSql.AppendLine("            if (select top 1 CUDF6 from @fields) <> 0 insert @records(field) values('CUDF6')")
            rebuildSql.AppendLine("            if (select top 1 CUDF7 from @fields) <> 0 insert @records(field) values('CUDF7')")
            rebuildSql.AppendLine("            if (select top 1 CUDF8 from @fields) <> 0 insert @records(field) values('CUDF8')")
            rebuildSql.AppendLine("            if (select top 1 CUDF9 from @fields) <> 0 insert @records(field) values('CUDF9')")
            rebuildSql.AppendLine("            if (select top 1 CUDF10 from @fields) <> 0 insert @records(field) values('CUDF10')")
            rebuildSql.AppendLine("            if (select top 1 CUDF11 from @fields) <> 0 insert @records(field) values('CUDF11')")
            rebuildSql.AppendLine("            if (select top 1 CUDF12 from @fields) <> 0 insert @records(field) values('CUDF12')")
            rebuildSql.AppendLine("            if (select top 1 JUDF1 from @fields) <> 0 insert @records(field) values('JUDF1')")
            rebuildSql.AppendLine("            if (select top 1 JUDF2 from @fields) <> 0 insert @records(field) values('JUDF2')")
            rebuildSql.AppendLine("            if (select top 1 JUDF3 from @fields) <> 0 insert @records(field) values('JUDF3')")
            rebuildSql.AppendLine("            if (select top 1 JUDF4 from @fields) <> 0 insert @records(field) values('JUDF4')")
            rebuildSql.AppendLine("            if (select top 1 JUDF5 from @fields) <> 0 insert @records(field) values('JUDF5')")
            rebuildSql.AppendLine("            if (select top 1 JUDF6 from @fields) <> 0 insert @records(field) values('JUDF6')")
            rebuildSql.AppendLine("            if (select top 1 JUDF7 from @fields) <> 0 insert @records(field) values('JUDF7')")
            rebuildSql.AppendLine("            if (select top 1 JUDF8 from @fields) <> 0 insert @records(field) values('JUDF8')")
            rebuildSql.AppendLine("            if (select top 1 JUDF9 from @fields) <> 0 insert @records(field) values('JUDF9')")
            rebuildSql.AppendLine("            if (select top 1 JUDF10 from @fields) <> 0 insert @records(field) values('JUDF10')")
            rebuildSql.AppendLine("            if (select top 1 JUDF11 from @fields) <> 0 insert @records(field) values('JUDF11')")
            rebuildSql.AppendLine("            if (select top 1 JUDF12 from @fields) <> 0 insert @records(field) values('JUDF12')")
            rebuildSql.AppendLine("")
            ' A row is logged only when at least one tracked column changed. For example, a
            ' contact with CPhone and CEMail changed gets one tblRtzSync row with ItemType
            ' 'contact' and two tblRtzSyncProperty rows sharing the new @syncid.
            rebuildSql.AppendLine("            if exists(select * from @records)")
            rebuildSql.AppendLine("            begin")
            rebuildSql.AppendLine("                --Create change log record for update every time in case NT is in process of uploading prior values.")
            rebuildSql.AppendLine("                set @syncid = newid()")
            rebuildSql.AppendLine("                insert dbo.tblRtzSync(Id, ItemId, ItemType, ChangeType) values(@syncid, @id, @syncTypeStr, 'update')")
            rebuildSql.AppendLine("                insert dbo.tblRtzSyncProperty(SyncId, PropertyName) select @syncid, field from @records")
            rebuildSql.AppendLine("            end")
            rebuildSql.AppendLine("")
            rebuildSql.AppendLine("        end --if @testPropertyChanges = 1")
            rebuildSql.AppendLine("    end --while exists(select * from @t)")
            rebuildSql.AppendLine("END;")
        End If


        ' The caller receives an empty string when the version check fails, and the full CREATE
        ' TRIGGER text otherwise.
        Return rebuildSql.ToString()
    End Function


End Class
