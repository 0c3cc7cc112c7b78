''' <summary>
''' Returns the T-SQL for an update trigger on dbo.tblRtzUpEstimate. For each row whose ToBeRemoved
''' goes from 0 to 1, it deletes the unprocessed estimate and estimate correspondence entries in
''' dbo.tblRtzSync for that row's CustomerId. Versions below 1.0.110 get an empty string and no
''' Drop_Object call.
''' </summary>
Public Class trgRtzUpEstimate_Update
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgRtzUpEstimate_Update", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.110") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgRtzUpEstimate_Update")
            sb1.AppendLine("    ON  dbo.tblRtzUpEstimate")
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
            ' Unlike the tblRtzUpContact trigger, this one does not check whether other handsets
            ' hold the same customer, so the entries are removed as soon as one handset's row is
            ' flagged.
            sb1.AppendLine("        set @customerId = (select top 1 i.CustomerId from inserted i join deleted d on i.Id = d.Id where i.Id = @id and d.ToBeRemoved = 0 and i.ToBeRemoved = 1)")
            ' The scalar subquery gives null when the flag did not flip, which also clears any
            ' value left from the previous pass; rows updated without that change delete nothing.
            sb1.AppendLine("        if @customerId is not null")
            sb1.AppendLine("            --This estimate is being removed from the current handset.  Remove obsolete, unprocessed change log entries for estimates and estimate correspondences.  tblRtzSync cascade deletes from tblRtzSyncProp.  This may be redundant with some of the management in uspRtzEstimates.")
            ' Estimate entries are matched by ItemId and correspondence entries by RefId, both
            ' against the customer id, and entries with RecordProcessed set are kept.
            sb1.AppendLine("            delete dbo.tblRtzSync where RecordProcessed is null and ((ItemId = @customerId and ItemType = 'estimate') or (RefId = @customerId and ItemType = 'estimate correspondence'))")
            sb1.AppendLine("    end")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
