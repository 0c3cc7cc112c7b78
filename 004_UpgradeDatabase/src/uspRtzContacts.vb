''' <summary>
''' Generates the T-SQL for a stored procedure, as a string. The procedure works out which customer
''' records belong on which handset and reconciles tblRtzUpContact against that set. It also trims
''' pending change-log entries in tblRtzSync and queue rows in tblRtzQueue, then returns eight
''' result sets in a fixed order: active handsets, contacts to remove, correspondences to remove,
''' contacts to upload, correspondences to send, changed property values, contact resend requests
''' and correspondence resend requests. Anything reading the result sets depends on that order, so
''' inserting or reordering a SELECT shifts every later set. Create_Table_Sql emits text only when
''' the version it is given reaches the creation threshold; the constructor registers the object
''' name and both databases with TableBase and flags it as a procedure.
''' </summary>
Public Class uspRtzContacts
    Inherits TableBase

    ''' <summary>
    ''' Returns the full CREATE PROCEDURE script, or an empty string when the requested version is
    ''' below the threshold, because the builder is then never written to.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim _Sql = New System.Text.StringBuilder
        Dim _sCreateVersion As String = "1.0.110"

        ' System.Version compares component by component and numerically, so "1.0.99" counts as
        ' lower than "1.0.110" (a plain string compare would get this wrong), while "1.0.110" and
        ' "1.1.0" both pass. A version string that cannot be parsed makes the Version constructor
        ' throw before anything is built.
        If New System.Version(pCheckVerision) >= New System.Version(_sCreateVersion) Then

            ' Runs only on the qualifying branch, before the script text is returned. CREATE
            ' PROCEDURE fails in SQL Server if a procedure with this name already exists, so lower
            ' versions leave the existing object untouched.
            Drop_Object()

            _Sql.AppendLine("CREATE PROCEDURE [dbo].[uspRtzContacts] AS")
            _Sql.AppendLine("BEGIN")
            _Sql.AppendLine("")
            _Sql.AppendLine("set nocount on")

            ' @cids ends up holding the complete target set of (customer id, handset number)
            ' pairs, and every reconciliation step below is measured against it. @ctmp only stages
            ' the parent-derived pairs.
            _Sql.AppendLine("declare @cids table(id uniqueidentifier, hn nvarchar(255))")
            _Sql.AppendLine("declare @ctmp table(id uniqueidentifier, hn nvarchar(255))")
            _Sql.AppendLine("")
            _Sql.AppendLine("--direct contacts")
            ' A qualifying customer goes to every handset whose SalesRep matches and whose two
            ' list flags are nonzero. A rep with two such handsets yields two rows, and a customer
            ' whose rep has no qualifying handset yields none.
            _Sql.AppendLine("insert @cids(id, hn)")
            _Sql.AppendLine("select c.CustomerId, h.HandsetNumber")
            _Sql.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblCustomer c on h.SalesRep = c.CSalesRepRef")
            _Sql.AppendLine("where h.SalesRep is not null and h.SmallListsUp <> 0 and h.ItemListUp <> 0")
            _Sql.AppendLine("and c.RecordType in (10, 11) and c.CIsActive <> 0 and c.Deleted = 0 and c.UploadReady <> 0")
            _Sql.AppendLine("")
            _Sql.AppendLine("--indirect contacts, are assigned to the child estimates of the contacts, could result in same contact going to multiple handsets and is contingent upon the contact being upload ready, doesn't need to be contingent on the estimate itself being upload ready")
            _Sql.AppendLine("insert @ctmp(id, hn)")
            ' The pair stored is (ParentId, handset), not the child's own id. distinct collapses
            ' several children of one parent on the same handset into one row. For example, parent
            ' P with rep A and children C1 and C2 with rep B puts P on A's handsets through the
            ' direct query and once on each of B's handsets here.
            _Sql.AppendLine("select distinct c.ParentId, h.HandsetNumber")
            _Sql.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblCustomer c on h.SalesRep = c.CSalesRepRef join dbo.tblCustomer p on c.ParentId = p.CustomerId")
            _Sql.AppendLine("where h.SalesRep is not null and h.SmallListsUp <> 0 and h.ItemListUp <> 0")
            _Sql.AppendLine("and c.RecordType = 12 and c.CIsActive <> 0 and c.Deleted = 0")
            _Sql.AppendLine("and p.RecordType in (10, 11) and p.CIsActive <> 0 and p.Deleted = 0 and p.UploadReady <> 0")
            _Sql.AppendLine("")
            _Sql.AppendLine("--ParentIds in @ctmp may or may not have been already included as CustomerId in @cids.  Merge the ones that haven't been.")
            ' The anti-join skips pairs the direct query already produced, so @cids holds each
            ' pair once. If P is already paired with handset H1 directly, the indirect (P, H1) row
            ' is not added again.
            _Sql.AppendLine("insert @cids(id, hn) select i.id, i.hn from @ctmp i left join @cids d on i.id = d.id and i.hn = d.hn where d.id is null")
            _Sql.AppendLine("")

            _Sql.AppendLine("delete @ctmp --done with it, free memory")
            _Sql.AppendLine("")
            _Sql.AppendLine("--@cids represents the complete list of id, hn pairs that are current.  It is the authority.")
            _Sql.AppendLine("--tblRtzUpContact with a RemoveCompleteDate are archive records only.")
            _Sql.AppendLine("--delete ones that are there but shouldn't be and haven't been uploaded yet regardless of ToBeRemoved or RemoveCompleteDate")
            ' Rows that never reached a handset (null UploadCompleteDate) can simply vanish,
            ' because nothing on the device needs undoing.
            _Sql.AppendLine("delete u")
            _Sql.AppendLine("from dbo.tblRtzUpContact u left join @cids c on u.CustomerId = c.id and u.HandsetNumber = c.hn")
            _Sql.AppendLine("where c.id is null and u.UploadCompleteDate is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--flag ToBeRemoved ones that are there but shouldn't be and have been uploaded but not flagged ToBeRemoved yet")
            ' Rows already uploaded must instead be flagged so they get removed from the device.
            ' The ToBeRemoved = 0 filter means a row is flagged once, and its first
            ' ToBeRemovedDate is kept on later runs.
            _Sql.AppendLine("update u set ToBeRemoved = 1, ToBeRemovedDate = getdate()")
            _Sql.AppendLine("from dbo.tblRtzUpContact u left join @cids c on u.CustomerId = c.id and u.HandsetNumber = c.hn")
            _Sql.AppendLine("where c.id is null and u.UploadCompleteDate is not null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--add ones that should be there but aren't, archive records should be ignored, to be removed records should be ignored")
            ' A pair that exists only as an archived or flagged row gets a fresh row here, so the
            ' same pair can hold several rows over time. A contact removed from a handset and
            ' later wanted again is one case.
            _Sql.AppendLine("insert dbo.tblRtzUpContact(CustomerId, HandsetNumber)")
            _Sql.AppendLine("select c.id, c.hn ")
            _Sql.AppendLine("from @cids c")
            _Sql.AppendLine("where not exists(select * from dbo.tblRtzUpContact where CustomerId = c.id and HandsetNumber = c.hn and RemoveCompleteDate is null and ToBeRemoved = 0)")
            _Sql.AppendLine("")
            _Sql.AppendLine("delete @cids --done with it, free memory")
            _Sql.AppendLine("")
            _Sql.AppendLine("--Keep an audit trail of contacts removed from handsets for seven days, delete ones older than that.")
            ' datediff(day, ...) counts midnight boundaries. A row completed on day X is therefore
            ' deleted from day X+8, once more than seven boundaries have passed.
            _Sql.AppendLine("delete dbo.tblRtzUpContact where RemoveCompleteDate is not null and datediff(day, RemoveCompleteDate, getdate()) > 7")
            _Sql.AppendLine("")
            _Sql.AppendLine("--At this point, tblRtzUpContact should have the complete set of id, hn pairs for all contacts that should be, are or were on a handset.")
            _Sql.AppendLine("--trgCustomerBeldara_Update only creates contact change log entries for ChangeType = 'update'.  Nothing else creates any contact change log entries.")
            _Sql.AppendLine("--A pending contact change log entry is relevant only if it is for a contact that has been uploaded to at least one handset where it is not flagged to be removed.")
            _Sql.AppendLine("--Delete ones that aren't relevant.  This should keep tblRtzSync clean of all unused/obsolete contact type entries other than archived ones.")
            _Sql.AppendLine("--Be aware that other irrelevant ones may be added as this procedure continues.")
            ' Only pending entries (RecordProcessed is null) are touched. For 'contact' entries
            ' ItemId is the customer id, and an entry survives only while at least one uploaded,
            ' active, non-removed row exists for that customer.
            _Sql.AppendLine("delete s")
            _Sql.AppendLine("from dbo.tblRtzSync s")
            _Sql.AppendLine("where s.ItemType = 'contact' and s.RecordProcessed is null")
            _Sql.AppendLine("and not exists(select * from dbo.tblRtzUpContact where CustomerId = s.ItemId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            _Sql.AppendLine("")
            _Sql.AppendLine("--ditto for correspondence change log entries")
            ' For correspondence entries, ItemId is the correspondence itself and RefId is its
            ' owning customer, so the relevance test joins on RefId.
            _Sql.AppendLine("delete s")
            _Sql.AppendLine("from dbo.tblRtzSync s")
            _Sql.AppendLine("where s.ItemType = 'contact correspondence' and s.RecordProcessed is null")
            _Sql.AppendLine("and not exists(select * from dbo.tblRtzUpContact where CustomerId = s.RefId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            _Sql.AppendLine("")
            _Sql.AppendLine("--more processing for correspondence change log entries")
            _Sql.AppendLine("declare @removeIds table(LogId uniqueidentifier, ItemId uniqueidentifier, CustomerId uniqueidentifier)")
            _Sql.AppendLine("declare @addIds table(LogId uniqueidentifier, ItemId uniqueidentifier, CustomerId uniqueidentifier)")
            _Sql.AppendLine("")
            ' A snapshot of the pending remove entries. The later deletes and flags work from this
            ' table variable, so entries written after this point are unaffected.
            _Sql.AppendLine("insert @removeIds(LogId, ItemId, CustomerId) select Id, ItemId, RefId from dbo.tblRtzSync where ItemType = 'contact correspondence' and ChangeType = 'remove' and RecordProcessed is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--There may be obsolete add/update entries for correspondences that were later deleted, remove the obsolete add/update entries.")
            ' For any correspondence with a pending remove, every other pending non-remove entry
            ' for the same ItemId is deleted, whether it was added before or after the remove.
            _Sql.AppendLine("delete s from @removeIds r join dbo.tblRtzSync s on r.ItemId = s.ItemId where r.LogId <> s.Id and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--There may be obsolete correspondence remove entries for contacts that are no longer active on a handset.")
            _Sql.AppendLine("delete s from @removeIds r join dbo.tblRtzSync s on r.LogId = s.Id")
            _Sql.AppendLine("where not exists(select * from dbo.tblRtzUpContact where CustomerId = r.CustomerId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            _Sql.AppendLine("")
            ' Prunes @removeIds down to entries still present in tblRtzSync, so the flags set
            ' later and the third result set cover only surviving remove entries.
            _Sql.AppendLine("delete r from @removeIds r left join dbo.tblRtzSync s on r.LogId = s.Id where s.Id is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--only one update record per ItemId is needed, get the most recent add/update entry for each item - group by ItemId then get top 1 matching ItemId and Max(RecordAdded)")
            ' For each correspondence this keeps one add/update entry. For example, pending
            ' entries added at 10:00 and 10:05 keep the 10:05 one. If two entries share the latest
            ' RecordAdded, top 1 with no ORDER BY picks either one.
            _Sql.AppendLine("insert @addIds(LogId, ItemId, CustomerId)")
            _Sql.AppendLine("select o.Id, o.ItemId, o.RefId from")
            _Sql.AppendLine("(")
            _Sql.AppendLine("    select r.ItemId, max(RecordAdded) MaxRecordAdded")
            _Sql.AppendLine("    from dbo.tblRtzSync r")
            _Sql.AppendLine("    where r.ItemType = 'contact correspondence' and r.ChangeType <> 'remove' and r.RecordProcessed is null")
            _Sql.AppendLine("    group by r.ItemId")
            _Sql.AppendLine(") i")
            _Sql.AppendLine("cross apply")
            _Sql.AppendLine("(")
            _Sql.AppendLine("    select top 1 s.Id, s.ItemId, s.RefId")
            _Sql.AppendLine("    from dbo.tblRtzSync s")
            _Sql.AppendLine("    where s.ItemId = i.ItemId and s.RecordAdded = i.MaxRecordAdded and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            _Sql.AppendLine(") o")
            _Sql.AppendLine("")
            _Sql.AppendLine("--delete redundant add/update entries for the correspondences")
            ' Removes every other pending non-remove entry for the same ItemId, leaving only the
            ' entry chosen above.
            _Sql.AppendLine("delete s from @addIds a join dbo.tblRtzSync s on a.ItemId = s.ItemId where a.LogId <> s.Id and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--There may be obsolete correspondence add/update entries for contacts that are no longer active on a handset.")
            _Sql.AppendLine("delete s from @addIds a join dbo.tblRtzSync s on a.LogId = s.Id")
            _Sql.AppendLine("where not exists(select * from dbo.tblRtzUpContact where CustomerId = a.CustomerId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            _Sql.AppendLine("")
            ' Brings @addIds back in line with tblRtzSync after the delete above, matching the
            ' @removeIds pruning.
            _Sql.AppendLine("delete a from @addIds a left join dbo.tblRtzSync s on a.LogId = s.Id where s.Id is null")
            _Sql.AppendLine("")

            _Sql.AppendLine("--clear orphaned process pending flags, then set process pending flags to help NT expedite clean up")
            ' Resetting every pending correspondence flag first and then setting it only on the
            ' survivors clears flags left by earlier runs on entries that no longer qualify.
            _Sql.AppendLine("update dbo.tblRtzSync set ProcessPending = 0 where RecordProcessed is null and ItemType = 'contact correspondence' and ProcessPending <> 0")
            _Sql.AppendLine("update s set ProcessPending = 1 from @removeIds r join dbo.tblRtzSync s on r.LogId = s.Id")
            _Sql.AppendLine("update s set ProcessPending = 1 from @addIds a join dbo.tblRtzSync s on a.LogId = s.Id")
            _Sql.AppendLine("")

            _Sql.AppendLine("--return active handsets for NT Service to loop, they may or may not have any subsequent contact data to process")
            ' First result set. The filter is the same handset test used to build @cids.
            _Sql.AppendLine("select HandsetNumber from dbo.tblRtzUpHandset where SalesRep is not null and SmallListsUp <> 0 and ItemListUp <> 0")
            _Sql.AppendLine("")

            _Sql.AppendLine("--return contacts that have been uploaded and need to be removed but haven't been")
            ' Second result set. Id is the tblRtzUpContact row id, not the customer id.
            _Sql.AppendLine("select Id, CustomerId, HandsetNumber from dbo.tblRtzUpContact where UploadCompleteDate is not null and ToBeRemoved <> 0 and RemoveCompleteDate is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--return correspondences that need removed from contacts that have been uploaded")
            ' Third result set, one row per correspondence and handset. distinct collapses
            ' duplicates when one correspondence still has several remove entries.
            _Sql.AppendLine("select distinct r.ItemId Id, u.HandsetNumber")
            _Sql.AppendLine("from @removeIds r join dbo.tblRtzUpContact u on r.CustomerId = u.CustomerId")
            _Sql.AppendLine("where u.UploadCompleteDate is not null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            _Sql.AppendLine("")

            ' @removeIds is not read after the third result set.
            _Sql.AppendLine("delete @removeIds")
            _Sql.AppendLine("")
            _Sql.AppendLine("--return all the relevant contact info for contacts that haven't been uploaded yet")
            ' Fourth result set, one row per pending tblRtzUpContact row. fnParentFullName is
            ' evaluated per row, and the column list matches the property names handled in the
            ' @props CASE below.
            _Sql.AppendLine("select u.Id, c.CustomerId, u.HandsetNumber")
            _Sql.AppendLine(", c.ParentId, c.CStatus, c.CName, dbo.fnParentFullName(c.CustomerId) CParentFullName, c.CCompanyName, c.CFirstName, c.CLastName, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState")
            _Sql.AppendLine(", c.CBPostalCode, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CPhone, c.CAltPhone, c.CEMail, c.CContact, c.CNote, c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CJobTypeRef, c.RecordType")
            _Sql.AppendLine(", c.CUDF1, c.CUDF2, c.CUDF3, c.CUDF4, c.CUDF5, c.CUDF6, c.CUDF7, c.CUDF8, c.CUDF9, c.CUDF10, c.CUDF11, c.CUDF12")
            _Sql.AppendLine("from dbo.tblRtzUpContact u join dbo.tblCustomer c on u.CustomerId = c.CustomerId")
            _Sql.AppendLine("where u.UploadCompleteDate is null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--return all relevant contact correspondence info for contacts that haven't been uploaded yet")
            _Sql.AppendLine("--also return all contact correspondence info for correspondences that have been added/updated and the contact has already been uploaded")
            _Sql.AppendLine("--Choose([XType],'Phone Call','Reminder','Letter/Post Card','Picture','Text Message','Attachment','QA Survey','Fax','','E-Mail')")
            ' Fifth result set. union, not union all, drops rows duplicated between the two
            ' branches. The XType filter applies only to the first branch; the second returns the
            ' chosen add/update correspondences of any XType.
            _Sql.AppendLine("select c.Id, c.CustomerId, u.HandsetNumber")
            _Sql.AppendLine(", c.XType, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes")
            _Sql.AppendLine("from dbo.tblRtzUpContact u join dbo.tblCorrespondence c on u.CustomerId = c.CustomerId")
            _Sql.AppendLine("where u.UploadCompleteDate is null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null and c.XType in (1,2,3,5,8,10)")
            _Sql.AppendLine("union")
            _Sql.AppendLine("select c.Id, c.CustomerId, u.HandsetNumber")
            _Sql.AppendLine(", c.XType, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes")
            _Sql.AppendLine("from @addIds a join dbo.tblCorrespondence c on a.ItemId = c.Id join dbo.tblRtzUpContact u on c.CustomerId = u.CustomerId")
            _Sql.AppendLine("where u.UploadCompleteDate is not null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--collect change log data for contacts that have been uploaded and have had modifications")
            _Sql.AppendLine("declare @pids table (id uniqueidentifier, ItemId uniqueidentifier)")
            _Sql.AppendLine("declare @names table (id uniqueidentifier, name nvarchar(50))")
            _Sql.AppendLine("declare @props table (CustomerId uniqueidentifier, PName nvarchar(50), IsVariant bit, VariantValue sql_variant, NVarCharValue nvarchar(max))")
            _Sql.AppendLine("")

            _Sql.AppendLine("--Need to track every tblRtzSync.Id we work with for setting the processing flag.  More change log entries may be added while this procedure is in process.  ")
            _Sql.AppendLine("--The same contact id may appear in tblRtzUpContact more than once, the same ItemId may appear multiple times in tblRtzSync.")
            ' The join on ItemId is not filtered by ItemType, so any pending entry whose ItemId
            ' equals an active uploaded customer is captured. distinct is needed because a
            ' customer on two handsets joins each entry twice.
            _Sql.AppendLine("insert @pids(id, ItemId)")
            _Sql.AppendLine("select distinct s.Id, s.ItemId")
            _Sql.AppendLine("from dbo.tblRtzUpContact u join dbo.tblRtzSync s on u.CustomerId = s.ItemId")
            _Sql.AppendLine("where u.UploadCompleteDate is not null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null and s.RecordProcessed is null")
            _Sql.AppendLine("")
            _Sql.AppendLine("--clear orphaned process pending flags, then set process pending flags to help NT expedite clean up")
            ' Same reset-then-set pattern as for correspondences, limited to the entries captured
            ' in @pids.
            _Sql.AppendLine("update dbo.tblRtzSync set ProcessPending = 0 where RecordProcessed is null and ItemType = 'contact' and ProcessPending <> 0")
            _Sql.AppendLine("update s set ProcessPending = 1 from @pids p join dbo.tblRtzSync s on p.id = s.Id")
            _Sql.AppendLine("")
            _Sql.AppendLine("--get the unique CustomerId, PropertyName combinations from the tblRtzSync records we're working with")
            ' Several pending entries for one customer collapse to one row per changed property.
            ' Three logged CPhone changes give a single (customer, CPhone) row.
            _Sql.AppendLine("insert @names(id, name)")
            _Sql.AppendLine("select distinct s.ItemId, p.PropertyName")
            _Sql.AppendLine("from @pids s join dbo.tblRtzSyncProperty p on s.Id = p.SyncId")
            _Sql.AppendLine("")

            _Sql.AppendLine("delete @pids --done with it, free memory")
            _Sql.AppendLine("")

            _Sql.AppendLine("--collect all the properties and their current values")
            ' Values come from the current tblCustomer row, not from the log, so only the latest
            ' value is sent. CNote is carried in the nvarchar(max) column with IsVariant 0,
            ' because sql_variant cannot hold nvarchar(max). A property name missing from the CASE
            ' gets IsVariant 1 and a null VariantValue.
            _Sql.AppendLine("insert @props(CustomerId, PName, IsVariant, VariantValue, NVarCharValue)")
            _Sql.AppendLine("select n.Id, n.name")
            _Sql.AppendLine("    , case when n.name = 'CNote' then 0 else 1 end")
            _Sql.AppendLine("    , case n.name when 'ParentId' then cast(c.ParentId as sql_variant)")
            _Sql.AppendLine("        when 'CStatus' then cast(c.CStatus as sql_variant)")
            _Sql.AppendLine("        when 'CName' then cast(c.CName as sql_variant)")
            _Sql.AppendLine("        when 'CParentFullName' then cast(dbo.fnParentFullName(c.CustomerId) as sql_variant)")
            _Sql.AppendLine("        when 'CCompanyName' then cast(c.CCompanyName as sql_variant)")
            _Sql.AppendLine("        when 'CFirstName' then cast(c.CFirstName as sql_variant)")
            _Sql.AppendLine("        when 'CLastName' then cast(c.CLastName as sql_variant)")
            _Sql.AppendLine("        when 'CBAddr1' then cast(c.CBAddr1 as sql_variant)")
            _Sql.AppendLine("        when 'CBAddr2' then cast(c.CBAddr2 as sql_variant)")
            _Sql.AppendLine("        when 'CBAddr3' then cast(c.CBAddr3 as sql_variant)")
            _Sql.AppendLine("        when 'CBAddr4' then cast(c.CBAddr4 as sql_variant)")
            _Sql.AppendLine("        when 'CBCity' then cast(c.CBCity as sql_variant)")
            _Sql.AppendLine("        when 'CBState' then cast(c.CBState as sql_variant)")
            _Sql.AppendLine("        when 'CBPostalCode' then cast(c.CBPostalCode as sql_variant)")
            _Sql.AppendLine("        when 'CSAddr1' then cast(c.CSAddr1 as sql_variant)")
            _Sql.AppendLine("        when 'CSAddr2' then cast(c.CSAddr2 as sql_variant)")
            _Sql.AppendLine("        when 'CSAddr3' then cast(c.CSAddr3 as sql_variant)")
            _Sql.AppendLine("        when 'CSAddr4' then cast(c.CSAddr4 as sql_variant)")
            _Sql.AppendLine("        when 'CSCity' then cast(c.CSCity as sql_variant)")
            _Sql.AppendLine("        when 'CSState' then cast(c.CSState as sql_variant)")
            _Sql.AppendLine("        when 'CSPostalCode' then cast(c.CSPostalCode as sql_variant)")
            _Sql.AppendLine("        when 'CPhone' then cast(c.CPhone as sql_variant)")
            _Sql.AppendLine("        when 'CAltPhone' then cast(c.CAltPhone as sql_variant)")
            _Sql.AppendLine("        when 'CEMail' then cast(c.CEMail as sql_variant)")
            _Sql.AppendLine("        when 'CContact' then cast(c.CContact as sql_variant)")
            _Sql.AppendLine("        when 'CSalesTaxCodeRef' then cast(c.CSalesTaxCodeRef as sql_variant)")
            _Sql.AppendLine("        when 'CItemSalesTaxRef' then cast(c.CItemSalesTaxRef as sql_variant)")
            _Sql.AppendLine("        when 'CJobTypeRef' then cast(c.CJobTypeRef as sql_variant)")
            _Sql.AppendLine("        when 'RecordType' then cast(c.RecordType as sql_variant)")
            _Sql.AppendLine("        when 'CUDF1' then cast(c.CUDF1 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF2' then cast(c.CUDF2 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF3' then cast(c.CUDF3 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF4' then cast(c.CUDF4 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF5' then cast(c.CUDF5 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF6' then cast(c.CUDF6 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF7' then cast(c.CUDF7 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF8' then cast(c.CUDF8 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF9' then cast(c.CUDF9 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF10' then cast(c.CUDF10 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF11' then cast(c.CUDF11 as sql_variant)")
            _Sql.AppendLine("        when 'CUDF12' then cast(c.CUDF12 as sql_variant)")
            _Sql.AppendLine("    else null end")
            _Sql.AppendLine("    , case n.name when 'CNote' then c.CNote")
            _Sql.AppendLine("    else null end")
            _Sql.AppendLine("from @names n join dbo.tblCustomer c on n.id = c.CustomerId")
            _Sql.AppendLine("")

            _Sql.AppendLine("delete @names --done with it, free memory")
            _Sql.AppendLine("")

            _Sql.AppendLine("--return all the updated property values with the handsets that need them")
            ' Sixth result set, one row per handset holding the customer. Unlike the earlier
            ' relevance checks, this filter does not require UploadCompleteDate, so a handset
            ' still awaiting the upload also receives the values.
            _Sql.AppendLine("select distinct u.HandsetNumber, p.*")
            _Sql.AppendLine("from @props p join dbo.tblRtzUpContact u on p.CustomerId = u.CustomerId")
            _Sql.AppendLine("where u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            _Sql.AppendLine("")

            _Sql.AppendLine("--If a queue record has been processed and added a contact after the request resend flag was set (but not yet sent for some reason), the resend request can be ignored.")
            ' The join alone is the test: once the customer row exists locally, a pending resend
            ' request for it is marked ignored.
            _Sql.AppendLine("update q set Ignored = 1")
            _Sql.AppendLine("from dbo.tblRtzQueue q join dbo.tblCustomer d on q.ObjectId = d.CustomerId")
            _Sql.AppendLine("where q.DataType = 'contact' and q.RequestResend <> 0 and q.RequestSent = 0 and q.Ignored = 0")
            _Sql.AppendLine("")
            _Sql.AppendLine("--Ditto for correspondences")
            _Sql.AppendLine("update q set Ignored = 1")
            _Sql.AppendLine("from dbo.tblRtzQueue q join dbo.tblCorrespondence d on q.ObjectId = d.Id")
            _Sql.AppendLine("where q.DataType = 'correspondence' and q.RequestResend <> 0 and q.RequestSent = 0 and q.Ignored = 0;")
            _Sql.AppendLine("")
            _Sql.AppendLine("--There may have been multiple updates from Beldara for the same missing object causing multiple queue records requesting a resend of the same object.  Ignore any redundant ones.")
            _Sql.AppendLine("--This applies to all values of DataType.")
            ' Rows are numbered per ObjectId by RecordCreated and every row after the first is
            ' ignored, so three pending requests for one object keep only the earliest. The
            ' partition does not include DataType or HandsetNumber, so requests from different
            ' handsets for the same object also collapse to one.
            _Sql.AppendLine("with OrderedIds as")
            _Sql.AppendLine("(")
            _Sql.AppendLine("    select Id, row_number() over (partition by ObjectId order by RecordCreated) RowNum")
            _Sql.AppendLine("    from dbo.tblRtzQueue")
            _Sql.AppendLine("    where RequestResend <> 0 and RequestSent = 0 and Ignored = 0")
            _Sql.AppendLine(")")
            _Sql.AppendLine("")
            _Sql.AppendLine("update q set Ignored = 1")
            _Sql.AppendLine("from OrderedIds o join dbo.tblRtzQueue q on o.Id = q.Id")
            _Sql.AppendLine("where o.RowNum > 1")
            _Sql.AppendLine("")
            _Sql.AppendLine("--Return contact Ids requesting a resend from Beldara, then do the same for correspondences.")
            ' Seventh and eighth result sets. They read only requests that survived both ignore
            ' passes above.
            _Sql.AppendLine("select Id, HandsetNumber, ObjectId from dbo.tblRtzQueue where DataType = 'contact' and RequestResend <> 0 and RequestSent = 0 and Ignored = 0")
            _Sql.AppendLine("select Id, HandsetNumber, ObjectId from dbo.tblRtzQueue where DataType = 'correspondence' and RequestResend <> 0 and RequestSent = 0 and Ignored = 0")
            _Sql.AppendLine("")

            _Sql.AppendLine("END")

        End If

        Return _Sql.ToString

    End Function
    ''' <summary>
    ''' Hands the object name and both databases to TableBase, and IsProc marks this entry as a
    ''' stored procedure rather than a table.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspRtzContacts", pSource, pTarget)
        IsProc = True
    End Sub

End Class
