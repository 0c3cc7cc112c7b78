' Builds the text of a SQL Server stored procedure that works out which estimates, estimate items
' and correspondences belong on which handsets, trims the change log and resend queue, and returns
' the data still to be sent or removed. The class plugs into TableBase with a fixed object name
' and the source and target databases. Create_Table_Sql is its only method and yields either the
' full CREATE PROCEDURE script or an empty string, depending on the version passed in. The script
' runs in a strict order: compute the current estimate/handset pairs, prune and flag tracking
' rows, add missing ones, clean tblRtzSync and tblRtzQueue, then emit its result sets.
Option Strict Off
Option Explicit On

Imports SSSettings.UpgradeMain

''' <summary>
''' Represents the uspRtzEstimates procedure as one object handled through TableBase; it declares no
''' fields of its own.
''' </summary>
Public Class uspRtzEstimates
    Inherits TableBase

    ''' <summary>
    ''' Passes the fixed procedure name and both databases to the base constructor, then sets the
    ''' inherited IsProc flag to True for this object.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspRtzEstimates", pSource, pTarget)
        IsProc = True
    End Sub

    ''' <summary>
    ''' pCheckVerision must parse as a System.Version, so a malformed or empty string makes the
    ''' Version constructor throw before anything is dropped. The comparison is numeric per
    ''' component, so "1.0.99" counts as below "1.0.110" even though it sorts higher as text, and
    ''' for it the method returns an empty string.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.110") Then

            ' Drop_Object runs only when the script will be produced, so for older versions
            ' nothing is dropped; it runs here, while the text is built, not when the caller later
            ' executes the script.
            Drop_Object()

            ' Every SQL line goes through AppendLine so each keeps its own line break; the
            ' embedded '--' comments end at that break, and joining lines without it would comment
            ' out the statements that follow.
            sb.AppendLine("CREATE PROCEDURE [dbo].[uspRtzEstimates] AS")
            sb.AppendLine("BEGIN")
            ' set nocount on stops the row-count messages that each insert, update and delete
            ' would otherwise send between the result sets.
            sb.AppendLine("set nocount on")
            ' @eids holds one row per customer/handset pair that should currently be on a handset;
            ' every prune and add step below measures tblRtzUpEstimate against it.
            sb.AppendLine("declare @eids table(id uniqueidentifier, hn nvarchar(255))")
            sb.AppendLine("")
            sb.AppendLine("--get active estimate ids for active handsets, uploading contacts is contingent upon being upload ready, active and not deleted, the estimate upload is also contingent upon its parent contact qualifying for upload")
            sb.AppendLine("insert @eids(id, hn)")
            sb.AppendLine("select c.CustomerId, h.HandsetNumber")
            ' The join on SalesRep puts a customer in once for each qualifying handset of its
            ' sales rep, so two handsets sharing a SalesRep each get their own pair. The second
            ' join to tblCustomer reads the customer's parent, and both rows must pass their own
            ' active, not-deleted and upload-ready checks.
            sb.AppendLine("from dbo.tblRtzUpHandset h join dbo.tblCustomer c on h.SalesRep = c.CSalesRepRef join dbo.tblCustomer p on c.ParentId = p.CustomerId")
            sb.AppendLine("where h.SalesRep is not null and h.SmallListsUp <> 0 and h.ItemListUp <> 0")
            sb.AppendLine("and c.RecordType = 12 and c.CIsActive <> 0 and c.Deleted = 0 and c.UploadReady <> 0")
            sb.AppendLine("and p.RecordType in (10, 11) and p.CIsActive <> 0 and p.Deleted = 0 and p.UploadReady <> 0")
            sb.AppendLine("")
            sb.AppendLine("--@eids represents the complete list of id, hn pairs that are current.  It is the authority.")
            sb.AppendLine("--tblRtzUpEstimate with a RemoveCompleteDate are archive records only.")
            sb.AppendLine("")
            sb.AppendLine("--delete estimates that are there but shouldn't be and haven't been uploaded yet regardless of ToBeRemoved or RemoveCompleteDate, will cascade delete tblRtzUpEstimateItem")
            ' The left join with e.id is null is an anti-join: it keeps only tracking rows whose
            ' CustomerId/HandsetNumber pair is absent from @eids. It runs before the flagging
            ' update, so rows never uploaded are removed outright rather than flagged.
            sb.AppendLine("delete u")
            sb.AppendLine("from dbo.tblRtzUpEstimate u left join @eids e on u.CustomerId = e.id and u.HandsetNumber = e.hn")
            sb.AppendLine("where e.id is null and u.UploadCompleteDate is null")
            sb.AppendLine("")
            sb.AppendLine("--flag ToBeRemoved estimates that are there but shouldn't be and have been uploaded but not flagged ToBeRemoved yet")
            ' Rows already flagged are skipped, so ToBeRemovedDate keeps the time of the first
            ' flagging.
            sb.AppendLine("update u set ToBeRemoved = 1, ToBeRemovedDate = getdate()")
            sb.AppendLine("from dbo.tblRtzUpEstimate u left join @eids e on u.CustomerId = e.id and u.HandsetNumber = e.hn")
            sb.AppendLine("where e.id is null and u.UploadCompleteDate is not null and u.ToBeRemoved = 0")
            sb.AppendLine("")
            sb.AppendLine("--nt will not upload anything about estimate items for estimates getting removed but we want archiving to be consistent")
            sb.AppendLine("--delete estimate items if estimate is flagged to be removed but the item hasn't been uploaded yet")
            ' The estimate flagging above must run first: the item steps keyed on u.ToBeRemoved =
            ' 1 then also cover estimates flagged in this same run.
            sb.AppendLine("delete i")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblRtzUpEstimateItem i on u.Id = i.UpId")
            sb.AppendLine("where u.ToBeRemoved = 1 and i.UploadCompleteDate is null")
            sb.AppendLine("")
            sb.AppendLine("--flag estimate items to be removed if estimate is flagged to be removed and the item has been uploaded for archiving consistency")
            sb.AppendLine("update i set ToBeRemoved = 1, ToBeRemovedDate = getdate()")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblRtzUpEstimateItem i on u.Id = i.UpId")
            sb.AppendLine("where u.ToBeRemoved = 1 and i.UploadCompleteDate is not null and i.ToBeRemoved = 0")
            sb.AppendLine("")
            sb.AppendLine("--delete estimate items if they are no longer on the estimate and haven't been uploaded yet")
            ' The left join to tblJobItem with j.Id is null finds items whose job item row no
            ' longer exists; limiting to u.ToBeRemoved = 0 leaves items of flagged estimates to
            ' the two steps above.
            sb.AppendLine("delete i")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblRtzUpEstimateItem i on u.Id = i.UpId left join dbo.tblJobItem j on i.JobItemId = j.Id")
            sb.AppendLine("where u.ToBeRemoved = 0 and i.UploadCompleteDate is null and j.Id is null")
            sb.AppendLine("")
            sb.AppendLine("--flag estimate items to be removed if they are no longer on the estimate and have been uploaded and have not been removed yet")
            sb.AppendLine("update i set ToBeRemoved = 1, ToBeRemovedDate = getdate()")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblRtzUpEstimateItem i on u.Id = i.UpId left join dbo.tblJobItem j on i.JobItemId = j.Id")
            sb.AppendLine("where u.ToBeRemoved = 0 and i.UploadCompleteDate is not null and i.ToBeRemoved = 0 and j.Id is null")
            sb.AppendLine("")
            sb.AppendLine("--add estimates that should be there but aren't, archive records should be ignored, to be removed records should be ignored")
            ' A pair is inserted only when it has no live row, meaning one neither archived nor
            ' flagged. A pair that was flagged or archived and is back in @eids therefore gets a
            ' fresh row beside the old one, so one pair can own several rows told apart by these
            ' flags.
            sb.AppendLine("insert dbo.tblRtzUpEstimate(CustomerId, HandsetNumber)")
            sb.AppendLine("select e.id, e.hn ")
            sb.AppendLine("from @eids e")
            sb.AppendLine("where not exists(select * from dbo.tblRtzUpEstimate where CustomerId = e.id and HandsetNumber = e.hn and RemoveCompleteDate is null and ToBeRemoved = 0)")
            sb.AppendLine("")
            sb.AppendLine("--add estimate items that should be there but aren't whether estimate has been uploaded or not, archive records / to be removed records should be ignored")
            ' The join on CustomerId pairs each live estimate row with every job item of that
            ' customer, so a new job item is tracked for every handset holding that estimate.
            ' Columns not listed, such as UploadCompleteDate, are left to their defaults or null.
            sb.AppendLine("insert dbo.tblRtzUpEstimateItem(UpId, JobItemId)")
            sb.AppendLine("select u.Id, j.Id")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblJobItem j on u.CustomerId = j.CustomerId")
            sb.AppendLine("where u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            sb.AppendLine("and not exists(select * from dbo.tblRtzUpEstimateItem where UpId = u.Id and JobItemId = j.Id and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            sb.AppendLine("")
            sb.AppendLine("delete @eids --done with it, free memory")
            sb.AppendLine("")
            sb.AppendLine("--Keep an audit trail of estimates removed from handsets for seven days, delete ones older than that, tblRtzUpEstimateItem will cascade delete.")
            ' datediff(day, ...) counts midnight boundaries crossed, not 24-hour periods: a row
            ' removed on day 1 is kept through day 8 (difference 7) and deleted from day 9 on.
            sb.AppendLine("delete dbo.tblRtzUpEstimate where RemoveCompleteDate is not null and datediff(day, RemoveCompleteDate, getdate()) > 7")
            sb.AppendLine("")
            sb.AppendLine("--There may be estimate items removed some time ago but the estimate is still active, delete ones older than seven days.")
            sb.AppendLine("delete dbo.tblRtzUpEstimateItem where RemoveCompleteDate is not null and datediff(day, RemoveCompleteDate, getdate()) > 7")
            sb.AppendLine("")
            sb.AppendLine("--At this point, tblRtzUpEstimate should have the complete set of id, hn pairs for all estimates that should be, are or were on a handset.  tblRtzUpEstimateItem should also be current.")
            sb.AppendLine("--trgCustomerBeldara_Update only creates estimate change log entries for ChangeType = 'update'.  Nothing else creates any estimate change log entries.")
            sb.AppendLine("--A pending estimate change log entry is relevant only if it is for a estimate that has been uploaded to a handset where it is not flagged to be removed.")
            sb.AppendLine("--Delete ones that aren't relevant.  This should keep tblRtzSync clean of all unused/obsolete estimate type entries other than archived ones.")
            ' For 'estimate' entries ItemId holds a CustomerId; an entry survives only if some
            ' tracking row for that customer is uploaded, unflagged and not archived. Entries with
            ' RecordProcessed set are left alone.
            sb.AppendLine("delete s")
            sb.AppendLine("from dbo.tblRtzSync s")
            sb.AppendLine("where s.ItemType = 'estimate' and s.RecordProcessed is null")
            sb.AppendLine("and not exists(select * from dbo.tblRtzUpEstimate where CustomerId = s.ItemId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            sb.AppendLine("")
            sb.AppendLine("--ditto for correspondence change log entries")
            ' Correspondence entries carry the correspondence id in ItemId and the owning customer
            ' in RefId, so the estimate check here tests RefId.
            sb.AppendLine("delete s")
            sb.AppendLine("from dbo.tblRtzSync s")
            sb.AppendLine("where s.ItemType = 'estimate correspondence' and s.RecordProcessed is null")
            sb.AppendLine("and not exists(select * from dbo.tblRtzUpEstimate where CustomerId = s.RefId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            sb.AppendLine("")
            sb.AppendLine("--more processing for correspondence change log entries")
            ' Both table variables hold LogId (the tblRtzSync Id), ItemId (the correspondence) and
            ' CustomerId (copied from RefId); they feed the ProcessPending updates and two of the
            ' result sets further down.
            sb.AppendLine("declare @removeIds table(LogId uniqueidentifier, ItemId uniqueidentifier, CustomerId uniqueidentifier)")
            sb.AppendLine("declare @addIds table(LogId uniqueidentifier, ItemId uniqueidentifier, CustomerId uniqueidentifier)")
            sb.AppendLine("")
            sb.AppendLine("insert @removeIds(LogId, ItemId, CustomerId) select Id, ItemId, RefId from dbo.tblRtzSync where ItemType = 'estimate correspondence' and ChangeType = 'remove' and RecordProcessed is null")
            sb.AppendLine("")
            sb.AppendLine("--There may be obsolete add/update entries for correspondences that were later deleted, remove the obsolete add/update entries.")
            ' The join matches on ItemId alone, and r.LogId <> s.Id spares the remove entry
            ' itself, so every pending non-remove entry sharing that ItemId is deleted.
            sb.AppendLine("delete s from @removeIds r join dbo.tblRtzSync s on r.ItemId = s.ItemId where r.LogId <> s.Id and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            sb.AppendLine("")
            sb.AppendLine("--There may be obsolete correspondence remove entries for estimates that are no longer active on a handset.")
            sb.AppendLine("delete s from @removeIds r join dbo.tblRtzSync s on r.LogId = s.Id")
            sb.AppendLine("where not exists(select * from dbo.tblRtzUpEstimate where CustomerId = r.CustomerId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            sb.AppendLine("")
            ' Drops @removeIds rows whose log entry was just deleted, so the flag update and the
            ' result set that read @removeIds later see only entries still in tblRtzSync.
            sb.AppendLine("delete r from @removeIds r left join dbo.tblRtzSync s on r.LogId = s.Id where s.Id is null")
            sb.AppendLine("")
            sb.AppendLine("--only one update record per ItemId is needed, get the most recent add/update entry for each item - group by ItemId then get top 1 matching ItemId and Max(RecordAdded)")
            sb.AppendLine("insert @addIds(LogId, ItemId, CustomerId)")
            ' The inner query finds the latest RecordAdded per correspondence and the cross apply
            ' fetches one log row with that time. Example: entries added at 09:00, 09:05 and 09:10
            ' for one ItemId put the 09:10 entry in @addIds, and the next step deletes the other
            ' two. If two entries share the latest time, top 1 has no order by, so either may be
            ' the one kept.
            sb.AppendLine("select o.Id, o.ItemId, o.RefId from")
            sb.AppendLine("(")
            sb.AppendLine("    select r.ItemId, max(RecordAdded) MaxRecordAdded")
            sb.AppendLine("    from dbo.tblRtzSync r")
            sb.AppendLine("    where r.ItemType = 'estimate correspondence' and r.ChangeType <> 'remove' and r.RecordProcessed is null")
            sb.AppendLine("    group by r.ItemId")
            sb.AppendLine(") i")
            sb.AppendLine("cross apply")
            sb.AppendLine("(")
            sb.AppendLine("    select top 1 s.Id, s.ItemId, s.RefId")
            sb.AppendLine("    from dbo.tblRtzSync s")
            sb.AppendLine("    where s.ItemId = i.ItemId and s.RecordAdded = i.MaxRecordAdded and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            sb.AppendLine(") o")
            sb.AppendLine("")
            sb.AppendLine("--delete redundant add/update entries for the correspondences")
            sb.AppendLine("delete s from @addIds a join dbo.tblRtzSync s on a.ItemId = s.ItemId where a.LogId <> s.Id and s.ChangeType <> 'remove' and s.RecordProcessed is null")
            sb.AppendLine("")
            sb.AppendLine("--There may be obsolete correspondence add/update entries for estimates that are no longer active on a handset.")
            sb.AppendLine("delete s from @addIds a join dbo.tblRtzSync s on a.LogId = s.Id")
            sb.AppendLine("where not exists(select * from dbo.tblRtzUpEstimate where CustomerId = a.CustomerId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null)")
            sb.AppendLine("")
            ' Same pruning as for @removeIds: rows whose log entry was deleted just above leave
            ' @addIds, so the flags and the correspondence result set use only surviving entries.
            sb.AppendLine("delete a from @addIds a left join dbo.tblRtzSync s on a.LogId = s.Id where s.Id is null")
            sb.AppendLine("")
            sb.AppendLine("--clear orphaned process pending flags, then set process pending flags to help NT expedite clean up")
            ' Clearing first and then setting means that afterwards the only pending
            ' correspondence entries with ProcessPending = 1 are those named in @removeIds or
            ' @addIds.
            sb.AppendLine("update dbo.tblRtzSync set ProcessPending = 0 where RecordProcessed is null and ItemType = 'estimate correspondence' and ProcessPending <> 0")
            sb.AppendLine("update s set ProcessPending = 1 from @removeIds r join dbo.tblRtzSync s on r.LogId = s.Id")
            sb.AppendLine("update s set ProcessPending = 1 from @addIds a join dbo.tblRtzSync s on a.LogId = s.Id")
            sb.AppendLine("")
            sb.AppendLine("--return active handsets for NT Service to loop, they may or may not have any subsequent estimate data to process")
            ' From here the procedure returns unnamed result sets that can only be told apart by
            ' position: active handsets, estimates to remove, items to remove, correspondences to
            ' remove, new estimates, items to send, correspondences to send, changed properties,
            ' estimate resends and item resends. Adding, dropping or moving a SELECT shifts every
            ' later set. The handset filter here repeats the handset conditions used to build
            ' @eids.
            sb.AppendLine("select HandsetNumber from dbo.tblRtzUpHandset where SalesRep is not null and SmallListsUp <> 0 and ItemListUp <> 0")
            sb.AppendLine("")
            sb.AppendLine("--return estimates that have been uploaded and need to be removed but haven't been")
            sb.AppendLine("select Id, CustomerId, HandsetNumber from dbo.tblRtzUpEstimate where UploadCompleteDate is not null and ToBeRemoved <> 0 and RemoveCompleteDate is null")
            sb.AppendLine("")
            sb.AppendLine("--return estimate items that have been uploaded and need to be removed from the estimate but haven't been")
            sb.AppendLine("select u.HandsetNumber, i.Id, i.JobItemId")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblRtzUpEstimateItem i on u.Id = i.UpId")
            sb.AppendLine("where u.UploadCompleteDate is not null and u.ToBeRemoved = 0 and i.ToBeRemoved = 1 and i.RemoveCompleteDate is null")
            sb.AppendLine("")
            sb.AppendLine("--return correspondences that need removed from estimates that have been uploaded")
            ' distinct collapses repeats when one correspondence has several pending remove
            ' entries or its customer reaches one handset through more than one live row.
            sb.AppendLine("select distinct r.ItemId Id, u.HandsetNumber")
            sb.AppendLine("from @removeIds r join dbo.tblRtzUpEstimate u on r.CustomerId = u.CustomerId")
            sb.AppendLine("where u.UploadCompleteDate is not null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            sb.AppendLine("")
            ' Nothing reads @removeIds after the result set above.
            sb.AppendLine("delete @removeIds")
            sb.AppendLine("")
            sb.AppendLine("--return all the relevant estimate info for estimates that haven't been uploaded yet")
            ' Each estimate not yet uploaded is returned with the full customer record;
            ' CParentFullName is computed per row by dbo.fnParentFullName.
            sb.AppendLine("select u.Id, c.CustomerId, u.HandsetNumber")
            sb.AppendLine(", c.ParentId, c.CStatus, c.CName, dbo.fnParentFullName(c.CustomerId) CParentFullName, c.CCompanyName, c.CFirstName, c.CLastName, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState")
            sb.AppendLine(", c.CBPostalCode, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CPhone, c.CAltPhone, c.CEMail, c.CContact, c.CJobStatus, c.CJobInstructions, c.MarketingId, c.SchedDate, c.SchedStart, c.SchedEnd, c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CJobTypeRef")
            sb.AppendLine(", c.JUDF1, c.JUDF2, c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblCustomer c on u.CustomerId = c.CustomerId")
            sb.AppendLine("where u.UploadCompleteDate is null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            sb.AppendLine("")
            sb.AppendLine("--return all relevant estimate item info for items that haven't been uploaded yet and also ones that have been uploaded but have been modified")
            ' IsModified = 1 sends an already uploaded item again; the inner join to tblJobItem
            ' leaves out items whose job item row is gone, which the earlier steps have already
            ' deleted or flagged.
            sb.AppendLine("select u.HandsetNumber, u.CustomerId, i.Id, i.IsModified, i.JobItemId")
            sb.AppendLine(", j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemSortOrder, j.JItemPrintOnWO, j.JItemOneTime, j.JItemClass, j.JItemSite")
            sb.AppendLine(", j.JItemUDF1, j.JItemUDF2, j.JItemUDF3, j.JItemUDF4, j.JItemUDF5, j.JItemUDF6, j.JItemUDF7, j.JItemUDF8, j.JItemUDF9, j.JItemUDF10, j.JItemUDF11, j.JItemUDF12")
            sb.AppendLine(", j.JItemGroupType, j.JItemGroup, j.JItemGroupPrint")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblRtzUpEstimateItem i on u.Id = i.UpId join dbo.tblJobItem j on i.JobItemId = j.Id")
            sb.AppendLine("where u.ToBeRemoved = 0 and u.RemoveCompleteDate is null and i.ToBeRemoved = 0 and i.RemoveCompleteDate is null and (i.UploadCompleteDate is null or i.IsModified = 1)")
            sb.AppendLine("")
            sb.AppendLine("--return all relevant estimate correspondence info for estimates that haven't been uploaded yet")
            sb.AppendLine("--also return all estimate correspondence info for correspondences that have been added/updated and the estimate has already been uploaded")
            sb.AppendLine("--Choose([XType],'Phone Call','Reminder','Letter/Post Card','Picture','Text Message','Attachment','QA Survey','Fax','','E-Mail')")
            sb.AppendLine("select c.Id, c.CustomerId, u.HandsetNumber")
            sb.AppendLine(", c.XType, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblCorrespondence c on u.CustomerId = c.CustomerId")
            ' The first branch sends every correspondence of the listed XType values for estimates
            ' not yet uploaded; the second sends only entries named in @addIds for estimates
            ' already on a handset, with no XType filter. union, unlike union all, removes rows
            ' that appear in both branches.
            sb.AppendLine("where u.UploadCompleteDate is null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null and c.XType in (1,2,3,5,8,10)")
            sb.AppendLine("union")
            sb.AppendLine("select c.Id, c.CustomerId, u.HandsetNumber")
            sb.AppendLine(", c.XType, c.XDescription, c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes")
            sb.AppendLine("from @addIds a join dbo.tblCorrespondence c on a.ItemId = c.Id join dbo.tblRtzUpEstimate u on c.CustomerId = u.CustomerId")
            sb.AppendLine("where u.UploadCompleteDate is not null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            sb.AppendLine("")
            sb.AppendLine("delete @addIds")
            sb.AppendLine("")
            sb.AppendLine("--collect change log data for estimates that have been uploaded and have had modifications")
            ' These three table variables stage property-level changes: @pids the log entries
            ' taken, @names the distinct customer/property pairs, @props the current values read
            ' from tblCustomer.
            sb.AppendLine("declare @pids table (id uniqueidentifier, ItemId uniqueidentifier)")
            sb.AppendLine("declare @names table (id uniqueidentifier, name nvarchar(50))")
            sb.AppendLine("declare @props table (CustomerId uniqueidentifier, PName nvarchar(50), IsVariant bit, VariantValue sql_variant, NVarCharValue nvarchar(max))")
            sb.AppendLine("")
            sb.AppendLine("--Need to track every tblRtzSync.Id we work with for setting the processing flag.  More change log entries may be added while this procedure is in process.  Ignore archive records that have been processed.")
            sb.AppendLine("--The same ItemId may appear multiple times in tblRtzSync.  The CustomerId in tblRtzUpEstimate where it has been uploaded and not marked to be removed shouldn't appear more than once but am using distinct for that to be sure.")
            ' The join on u.CustomerId = s.ItemId has no ItemType filter, so any pending log entry
            ' whose ItemId equals an uploaded, live estimate's CustomerId is collected.
            sb.AppendLine("insert @pids(id, ItemId)")
            sb.AppendLine("select distinct s.Id, s.ItemId")
            sb.AppendLine("from dbo.tblRtzUpEstimate u join dbo.tblRtzSync s on u.CustomerId = s.ItemId")
            sb.AppendLine("where u.UploadCompleteDate is not null and u.ToBeRemoved = 0 and u.RemoveCompleteDate is null and s.RecordProcessed is null")
            sb.AppendLine("")
            sb.AppendLine("--clear orphaned process pending flags, then set process pending flags to help NT expedite clean up")
            ' Unlike the correspondence reset, this clears ProcessPending on every 'estimate'
            ' entry, processed or not, before flagging only those in @pids.
            sb.AppendLine("update dbo.tblRtzSync set ProcessPending = 0 where ItemType = 'estimate' and ProcessPending <> 0")
            sb.AppendLine("update s set ProcessPending = 1 from @pids p join dbo.tblRtzSync s on p.id = s.Id")
            sb.AppendLine("")
            sb.AppendLine("--get the unique CustomerId, PropertyName combinations from the tblRtzSync records we're working with")
            ' Property names come from tblRtzSyncProperty rows tied to the captured entries;
            ' distinct leaves one row per customer and property even when several entries changed
            ' the same property.
            sb.AppendLine("insert @names(id, name)")
            sb.AppendLine("select distinct s.ItemId, p.PropertyName")
            sb.AppendLine("from @pids s join dbo.tblRtzSyncProperty p on s.Id = p.SyncId")
            sb.AppendLine("")
            sb.AppendLine("delete @pids --done with it, free memory")
            sb.AppendLine("")
            sb.AppendLine("--collect all the properties and their current values")
            sb.AppendLine("insert @props(CustomerId, PName, IsVariant, VariantValue, NVarCharValue)")
            sb.AppendLine("select n.Id, n.name")
            ' CJobInstructions is the only property routed to NVarCharValue, an nvarchar(max)
            ' column, while every other listed property is cast to sql_variant, which cannot hold
            ' max-length types; IsVariant tells the reader which value column to use. A property
            ' name missing from the CASE lists gets IsVariant 1 and null in both value columns.
            sb.AppendLine("    , case when n.name = 'CJobInstructions' then 0 else 1 end")
            sb.AppendLine("    , case n.name when 'ParentId' then cast(c.ParentId as sql_variant)")
            sb.AppendLine("        when 'CStatus' then cast(c.CStatus as sql_variant)")
            sb.AppendLine("        when 'CName' then cast(c.CName as sql_variant)")
            sb.AppendLine("        when 'CParentFullName' then cast(dbo.fnParentFullName(c.CustomerId) as sql_variant)")
            sb.AppendLine("        when 'CCompanyName' then cast(c.CCompanyName as sql_variant)")
            sb.AppendLine("        when 'CFirstName' then cast(c.CFirstName as sql_variant)")
            sb.AppendLine("        when 'CLastName' then cast(c.CLastName as sql_variant)")
            sb.AppendLine("        when 'CBAddr1' then cast(c.CBAddr1 as sql_variant)")
            sb.AppendLine("        when 'CBAddr2' then cast(c.CBAddr2 as sql_variant)")
            sb.AppendLine("        when 'CBAddr3' then cast(c.CBAddr3 as sql_variant)")
            sb.AppendLine("        when 'CBAddr4' then cast(c.CBAddr4 as sql_variant)")
            sb.AppendLine("        when 'CBCity' then cast(c.CBCity as sql_variant)")
            sb.AppendLine("        when 'CBState' then cast(c.CBState as sql_variant)")
            sb.AppendLine("        when 'CBPostalCode' then cast(c.CBPostalCode as sql_variant)")
            sb.AppendLine("        when 'CSAddr1' then cast(c.CSAddr1 as sql_variant)")
            sb.AppendLine("        when 'CSAddr2' then cast(c.CSAddr2 as sql_variant)")
            sb.AppendLine("        when 'CSAddr3' then cast(c.CSAddr3 as sql_variant)")
            sb.AppendLine("        when 'CSAddr4' then cast(c.CSAddr4 as sql_variant)")
            sb.AppendLine("        when 'CSCity' then cast(c.CSCity as sql_variant)")
            sb.AppendLine("        when 'CSState' then cast(c.CSState as sql_variant)")
            sb.AppendLine("        when 'CSPostalCode' then cast(c.CSPostalCode as sql_variant)")
            sb.AppendLine("        when 'CPhone' then cast(c.CPhone as sql_variant)")
            sb.AppendLine("        when 'CAltPhone' then cast(c.CAltPhone as sql_variant)")
            sb.AppendLine("        when 'CEMail' then cast(c.CEMail as sql_variant)")
            sb.AppendLine("        when 'CContact' then cast(c.CContact as sql_variant)")
            sb.AppendLine("        when 'CJobStatus' then cast(c.CJobStatus as sql_variant)")
            sb.AppendLine("        when 'MarketingId' then cast(c.MarketingId as sql_variant)")
            sb.AppendLine("        when 'SchedDate' then cast(c.SchedDate as sql_variant)")
            sb.AppendLine("        when 'SchedStart' then cast(c.SchedStart as sql_variant)")
            sb.AppendLine("        when 'SchedEnd' then cast(c.SchedEnd as sql_variant)")
            sb.AppendLine("        when 'CSalesTaxCodeRef' then cast(c.CSalesTaxCodeRef as sql_variant)")
            sb.AppendLine("        when 'CItemSalesTaxRef' then cast(c.CItemSalesTaxRef as sql_variant)")
            sb.AppendLine("        when 'CJobTypeRef' then cast(c.CJobTypeRef as sql_variant)")
            sb.AppendLine("        when 'JUDF1' then cast(c.JUDF1 as sql_variant)")
            sb.AppendLine("        when 'JUDF2' then cast(c.JUDF2 as sql_variant)")
            sb.AppendLine("        when 'JUDF3' then cast(c.JUDF3 as sql_variant)")
            sb.AppendLine("        when 'JUDF4' then cast(c.JUDF4 as sql_variant)")
            sb.AppendLine("        when 'JUDF5' then cast(c.JUDF5 as sql_variant)")
            sb.AppendLine("        when 'JUDF6' then cast(c.JUDF6 as sql_variant)")
            sb.AppendLine("        when 'JUDF7' then cast(c.JUDF7 as sql_variant)")
            sb.AppendLine("        when 'JUDF8' then cast(c.JUDF8 as sql_variant)")
            sb.AppendLine("        when 'JUDF9' then cast(c.JUDF9 as sql_variant)")
            sb.AppendLine("        when 'JUDF10' then cast(c.JUDF10 as sql_variant)")
            sb.AppendLine("        when 'JUDF11' then cast(c.JUDF11 as sql_variant)")
            sb.AppendLine("        when 'JUDF12' then cast(c.JUDF12 as sql_variant)")
            sb.AppendLine("    else null end")
            sb.AppendLine("    , case n.name when 'CJobInstructions' then c.CJobInstructions")
            sb.AppendLine("    else null end")
            ' Values are read now from tblCustomer, not from the log, so several changes to one
            ' property yield only its current value.
            sb.AppendLine("from @names n join dbo.tblCustomer c on n.id = c.CustomerId")
            sb.AppendLine("")
            sb.AppendLine("delete @names --done with it, free memory")
            sb.AppendLine("")
            sb.AppendLine("--return all the updated property values with the handsets that need them")
            ' The join needs only an unflagged, unarchived tracking row, so every handset holding
            ' that customer gets the values; distinct removes repeats when a handset has several
            ' such rows.
            sb.AppendLine("select distinct u.HandsetNumber, p.*")
            sb.AppendLine("from @props p join dbo.tblRtzUpEstimate u on p.CustomerId = u.CustomerId")
            sb.AppendLine("where u.ToBeRemoved = 0 and u.RemoveCompleteDate is null")
            sb.AppendLine("")
            sb.AppendLine("--If a queue record has been processed and added an estimate after the request resend flag was set (but not yet sent for some reason), the resend request can be ignored.")
            ' A resend request is marked Ignored once the requested object exists in tblCustomer
            ' (for 'estimate') or tblJobItem (for 'item'); the inner join itself is the existence
            ' test.
            sb.AppendLine("update q set Ignored = 1")
            sb.AppendLine("from dbo.tblRtzQueue q join dbo.tblCustomer d on q.ObjectId = d.CustomerId")
            sb.AppendLine("where q.DataType = 'estimate' and q.RequestResend <> 0 and q.RequestSent = 0 and q.Ignored = 0")
            sb.AppendLine("")
            sb.AppendLine("--Ditto for estimate items")
            sb.AppendLine("update q set Ignored = 1")
            sb.AppendLine("from dbo.tblRtzQueue q join dbo.tblJobItem d on q.ObjectId = d.Id")
            ' The trailing semicolon is needed because a WITH common table expression must follow
            ' a terminated statement, or SQL Server rejects the batch.
            sb.AppendLine("where q.DataType = 'item' and q.RequestResend <> 0 and q.RequestSent = 0 and q.Ignored = 0;")
            sb.AppendLine("")
            sb.AppendLine("--There may have been multiple updates from Beldara for the same missing object causing multiple queue records requesting a resend of the same object.  Ignore any redundant ones.")
            sb.AppendLine("--This applies to all values of DataType.")
            sb.AppendLine("with OrderedIds as")
            sb.AppendLine("(")
            ' Numbering restarts for each ObjectId and follows RecordCreated, so the earliest
            ' pending request gets RowNum 1. Example: three pending requests for one object
            ' created at 10:00, 10:01 and 10:02 leave the 10:00 one active and mark the other two
            ' Ignored. The partition ignores DataType and HandsetNumber, so requests from
            ' different handsets for the same object also collapse to one.
            sb.AppendLine("    select Id, row_number() over (partition by ObjectId order by RecordCreated) RowNum")
            sb.AppendLine("    from dbo.tblRtzQueue")
            sb.AppendLine("    where RequestResend <> 0 and RequestSent = 0 and Ignored = 0")
            sb.AppendLine(")")
            sb.AppendLine("")
            sb.AppendLine("update q set Ignored = 1")
            sb.AppendLine("from OrderedIds o join dbo.tblRtzQueue q on o.Id = q.Id")
            sb.AppendLine("where o.RowNum > 1")
            sb.AppendLine("")
            sb.AppendLine("--Return estimate Ids requesting a resend from Beldara, then do the same for estimate items.")
            ' Both resend lists read only requests still unsent and not ignored after the two
            ' steps above, and they form the last two result sets.
            sb.AppendLine("select Id, HandsetNumber, ObjectId from dbo.tblRtzQueue where DataType = 'estimate' and RequestResend <> 0 and RequestSent = 0 and Ignored = 0")
            sb.AppendLine("select Id, HandsetNumber, ObjectId from dbo.tblRtzQueue where DataType = 'item' and RequestResend <> 0 and RequestSent = 0 and Ignored = 0")
            sb.AppendLine("")
            sb.AppendLine("END")

        End If

        ' Returns an empty string when the version check fails, since nothing was appended.
        Return sb.ToString()

    End Function

End Class
