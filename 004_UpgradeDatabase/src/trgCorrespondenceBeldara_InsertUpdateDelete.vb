''' <summary>
''' Produces the script for a tblCorrespondence trigger that queues rows in tblRtzSync. The queued
''' rows mark correspondence of the listed XType values for customers recognised by
''' fnIsBeldaraCustomer. It handles delete, insert and update batches separately. Each branch copies
''' the affected Ids into a table variable and works through them one row at a time. A batch of
''' three deleted rows can therefore queue up to three 'remove' entries. The object is marked as a
''' trigger and lists no dependents of its own.
''' </summary>
Public Class trgCorrespondenceBeldara_InsertUpdateDelete
    Inherits UpgradeDatabase.TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgCorrespondenceBeldara_InsertUpdateDelete", pSource, pTarget)
        Me.IsTrigger = True


    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim pSB As New Text.StringBuilder


        ' Version compares each part as a number, so "1.0.99" is below "1.0.110" even though it
        ' would sort above it as text. Below the gate, Drop_Object is not called and the
        ' StringBuilder stays empty. A string that Version cannot parse throws here.
        If New Version(pCheckVerision) >= New Version("1.0.110") Then

            Drop_Object()
            pSB.AppendLine("Create TRIGGER dbo.trgCorrespondenceBeldara_InsertUpdateDelete")
            pSB.AppendLine("    ON  dbo.tblCorrespondence")
            pSB.AppendLine("    For INSERT, UPDATE, DELETE")
            pSB.AppendLine("AS ")
            pSB.AppendLine("BEGIN")
            pSB.AppendLine("    --This trigger presumes any correspondence may be in the process of being uploaded and current changes may need to be subsequently uploaded to Beldara.")
            pSB.AppendLine("    --If no Beldara devices are set up, this trigger is not relevant.")
            pSB.AppendLine("    set nocount on;")
            ' When tblRtzDeviceSetup has no rows, the trigger exits before touching any row, so
            ' nothing is queued.
            pSB.AppendLine("    if not exists(select * from dbo.tblRtzDeviceSetup) return")
            pSB.AppendLine("")
            pSB.AppendLine("    declare @id uniqueidentifier")
            pSB.AppendLine("    declare @t table(id uniqueidentifier)")
            pSB.AppendLine("    declare @custid uniqueidentifier")
            pSB.AppendLine("    declare @oldType smallint, @newType smallint")
            pSB.AppendLine("    declare @recordType tinyint")
            pSB.AppendLine("    declare @corrType nvarchar(30)")
            pSB.AppendLine("    declare @oldNTEditSeq int, @newNTEditSeq int")
            pSB.AppendLine("")
            pSB.AppendLine("    if not exists(select * from inserted)")
            pSB.AppendLine("    begin")
            pSB.AppendLine("        --records deleted")
            pSB.AppendLine("        insert @t(id) select Id from deleted")
            ' Each pass takes one Id and then deletes it from @t, which guarantees the loop ends
            ' once every affected row has been handled.
            pSB.AppendLine("        while exists(select 1 from @t)")
            pSB.AppendLine("        begin")
            pSB.AppendLine("            select top 1 @id = id from @t")
            pSB.AppendLine("            delete @t where id = @id")
            pSB.AppendLine("")
            ' The variable is reset because a SELECT that matches no row leaves it unchanged.
            ' Without the reset, a CustomerId from the previous pass could be reused.
            pSB.AppendLine("            set @custid = null")
            pSB.AppendLine("            select @custid = CustomerId, @oldType = XType, @oldNTEditSeq = NTEditSeq from deleted where Id = @id")
            ' On delete, the skip marker is NTEditSeq = -99 on the old row. On insert, the marker
            ' is NTEditSeq = 1.
            pSB.AppendLine("            if @oldNTEditSeq = -99 continue --a flag set by NT service code")
            pSB.AppendLine("")
            pSB.AppendLine("            --Choose([XType],'Phone Call','Reminder','Letter/Post Card','Picture','Text Message','Attachment','QA Survey','Fax','','E-Mail')")
            pSB.AppendLine("            if @custid is null or @oldType not in (1,2,3,5,8,10) continue")
            pSB.AppendLine("")
            ' fnIsBeldaraCustomer returning 0 means no entry is queued. Returning 12 labels the
            ' entry as estimate correspondence, and any other non-zero value labels it as contact
            ' correspondence.
            pSB.AppendLine("            set @recordType = dbo.fnIsBeldaraCustomer(@custid)")
            pSB.AppendLine("            if @recordType = 0 continue")
            pSB.AppendLine("            if @recordType = 12 set @corrType = 'estimate correspondence' else set @corrType = 'contact correspondence'")
            pSB.AppendLine("            insert dbo.tblRtzSync(ItemId, RefId, ItemType, ChangeType) values (@id, @custid, @corrType, 'remove')")
            pSB.AppendLine("        end")
            pSB.AppendLine("    end")
            pSB.AppendLine("    else if not exists(select * from deleted)")
            pSB.AppendLine("    begin")
            pSB.AppendLine("        --records added")
            pSB.AppendLine("        insert @t(id) select Id from inserted")
            pSB.AppendLine("        while exists(select 1 from @t)")
            pSB.AppendLine("        begin")
            pSB.AppendLine("            select top 1 @id = id from @t")
            pSB.AppendLine("            delete @t where id = @id")
            pSB.AppendLine("")
            pSB.AppendLine("            set @custid = null")
            pSB.AppendLine("            select @custid = CustomerId, @newType = XType, @newNTEditSeq = NTEditSeq from inserted where Id = @id")
            ' This is the same filter as the delete branch, applied to the new row and ending in
            ' an 'add' entry.
            pSB.AppendLine("            if @newNTEditSeq = 1 continue --a flag set by NT service code")
            pSB.AppendLine("")
            pSB.AppendLine("            if @custid is null or @newType not in (1,2,3,5,8,10) continue")
            pSB.AppendLine("")
            pSB.AppendLine("            set @recordType = dbo.fnIsBeldaraCustomer(@custid)")
            pSB.AppendLine("            if @recordType = 0 continue")
            pSB.AppendLine("            if @recordType = 12 set @corrType = 'estimate correspondence' else set @corrType = 'contact correspondence'")
            pSB.AppendLine("            insert dbo.tblRtzSync(ItemId, RefId, ItemType, ChangeType) values (@id, @custid, @corrType, 'add')")
            pSB.AppendLine("        end")
            pSB.AppendLine("    end")
            pSB.AppendLine("    else")
            pSB.AppendLine("    begin")
            pSB.AppendLine("        --records updated")
            ' Iterating over deleted and joining to inserted by Id means that only rows whose Id
            ' still exists on both sides are found.
            pSB.AppendLine("        insert @t(id) select Id from deleted")
            pSB.AppendLine("        while exists(select 1 from @t)")
            pSB.AppendLine("        begin")
            pSB.AppendLine("            select top 1 @id = id from @t")
            pSB.AppendLine("            delete @t where id = @id")
            pSB.AppendLine("            ")
            pSB.AppendLine("            set @custid = null")
            ' The customer is read from the old row, so the queued RefId is the CustomerId as it
            ' stood before the update.
            pSB.AppendLine("            select @custid = d.CustomerId, @oldType = d.XType, @newType = i.XType, @oldNTEditSeq = d.NTEditSeq, @newNTEditSeq = i.NTEditSeq from deleted d join inserted i on d.Id = i.Id where d.Id = @id")
            pSB.AppendLine("            if @custid is null continue")
            ' An update that changes NTEditSeq is skipped entirely. For example, going from 5 to 6
            ' queues nothing, even if XType or XNotes also changed.
            pSB.AppendLine("            if @oldNTEditSeq <> @newNTEditSeq continue")
            pSB.AppendLine("            set @recordType = dbo.fnIsBeldaraCustomer(@custid)")
            pSB.AppendLine("            if @recordType = 0 continue")
            pSB.AppendLine("            if @recordType = 12 set @corrType = 'estimate correspondence' else set @corrType = 'contact correspondence'")
            pSB.AppendLine("")
            ' Moving into or out of the listed types queues add or remove. Otherwise an update is
            ' queued only for a listed type when one of the columns below differs.
            pSB.AppendLine("            if @oldType in (1,2,3,5,8,10) and @newType not in (1,2,3,5,8,10)")
            pSB.AppendLine("                insert dbo.tblRtzSync(ItemId, RefId, ItemType, ChangeType) values (@id, @custid, @corrType, 'remove')")
            pSB.AppendLine("            else if @oldType not in (1,2,3,5,8,10) and @newType in (1,2,3,5,8,10)")
            pSB.AppendLine("                insert dbo.tblRtzSync(ItemId, RefId, ItemType, ChangeType) values (@id, @custid, @corrType, 'add')")
            ' Example: XType 3 to 3 with XNotes going from NULL to 'Call back' compares '' with
            ' 'Call back' and queues 'update'. XType 4 to 3 takes the 'add' branch instead.
            pSB.AppendLine("            else if @newType in (1,2,3,5,8,10) and exists(select 1 from deleted d join inserted i on d.Id = i.Id and d.Id = @id where")
            pSB.AppendLine("                        d.XType <> i.XType")
            pSB.AppendLine("                        or IsNull(d.XDescription, '') <> IsNull(i.XDescription, '')")
            pSB.AppendLine("                        or d.XDueDate <> i.XDueDate")
            pSB.AppendLine("                        or d.XDueTime <> i.XDueTime")
            pSB.AppendLine("                        or d.XDueEnd <> i.XDueEnd")
            pSB.AppendLine("                        or d.XComplete <> i.XComplete")
            pSB.AppendLine("                        or IsNull(d.XNotes, '') <> IsNull(i.XNotes, '')")
            pSB.AppendLine("                    )")
            pSB.AppendLine("                insert dbo.tblRtzSync(ItemId, RefId, ItemType, ChangeType) values (@id, @custid, @corrType, 'update')")
            pSB.AppendLine("        end")
            pSB.AppendLine("    end")
            pSB.AppendLine("END;")


        End If
        ' When the version check fails, this returns the empty text of the untouched
        ' StringBuilder.
        Return pSB.ToString
    End Function


End Class
