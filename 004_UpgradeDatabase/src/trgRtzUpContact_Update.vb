''' <summary>
''' Produces the T-SQL for an update trigger on dbo.tblRtzUpContact. When a contact row is newly
''' marked ToBeRemoved and no other handset still holds that customer, it deletes the customer's
''' unprocessed contact and contact correspondence entries from dbo.tblRtzSync. Below version
''' 1.0.110 it returns an empty string and skips Drop_Object.
''' </summary>
Public Class trgRtzUpContact_Update
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgRtzUpContact_Update", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.110") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgRtzUpContact_Update")
            sb1.AppendLine("    ON  dbo.tblRtzUpContact")
            sb1.AppendLine("    For UPDATE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("--This trigger will delete obsolete pending change log entries related to records here.  NT will manage all change log entries including ones with no related records here.")
            sb1.AppendLine("    set nocount on;")
            sb1.AppendLine("    declare @id uniqueidentifier")
            sb1.AppendLine("    declare @t table(id uniqueidentifier not null)")
            sb1.AppendLine("    declare @customerId uniqueidentifier")
            sb1.AppendLine("")
            sb1.AppendLine("    --records updated")
            sb1.AppendLine("    insert @t(id) select Id from inserted")
            sb1.AppendLine("    while exists(select 1 from @t)")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        select top 1 @id = id from @t")
            sb1.AppendLine("        delete @t where id = @id")
            sb1.AppendLine("")
            sb1.AppendLine("        --Check if this Contact is being removed from the current handset and is not active on other handsets.  If it is active on other handsets, let them all get the sync log changes.")
            ' Only a ToBeRemoved change from 0 to 1 qualifies; an update that leaves the flag at 1
            ' or sets it back to 0 yields null and deletes nothing.
            sb1.AppendLine("        set @customerId = (   select top 1 i.CustomerId from inserted i join deleted d on i.Id = d.Id where i.Id = @id and d.ToBeRemoved = 0 and i.ToBeRemoved = 1")
            ' Other handsets count only if their row for the same CustomerId is uploaded, not
            ' flagged for removal and not yet removed; one such row keeps the entries for them.
            sb1.AppendLine("            and not exists( select * from dbo.tblRtzUpContact where CustomerId = i.CustomerId and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null and HandsetNumber <> i.HandsetNumber )   )")
            ' SET with a scalar subquery assigns null when nothing matches, so a customer id from
            ' an earlier loop pass never carries over.
            sb1.AppendLine("        if @customerId is not null")
            sb1.AppendLine("            --Remove obsolete, unprocessed change log entries for contacts and contact correspondences.  tblRtzSync cascade deletes from tblRtzSyncProp.  This may be redundant with some of the management in uspRtzContacts.")
            ' Entries already processed are kept, and correspondences are matched on RefId rather
            ' than ItemId.
            sb1.AppendLine("            delete dbo.tblRtzSync where RecordProcessed is null and ((ItemId = @customerId and ItemType = 'contact') or (RefId = @customerId and ItemType = 'contact correspondence'))")
            sb1.AppendLine("    end")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
