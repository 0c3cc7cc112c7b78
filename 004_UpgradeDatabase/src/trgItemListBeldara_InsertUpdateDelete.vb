''' <summary>
''' Builds the T-SQL for an insert/update/delete trigger on dbo.tblItemList that queues one
''' dbo.tblRtzSync row per affected item, with ChangeType 'remove', 'add' or 'update' chosen by
''' which of the inserted and deleted pseudo-tables hold rows. Create_Table_Sql checks the version
''' string, calls the inherited Drop_Object, then returns the CREATE TRIGGER text for the caller to
''' run. Below the version gate it returns an empty string and does nothing else.
''' </summary>
Public Class trgItemListBeldara_InsertUpdateDelete
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgItemListBeldara_InsertUpdateDelete", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        ' The Version constructor throws on null or non-numeric text, so pCheckVerision must be a
        ' dotted version such as "1.0.110".
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.110") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgItemListBeldara_InsertUpdateDelete")
            sb1.AppendLine("    ON  dbo.tblItemList")
            sb1.AppendLine("    For INSERT, UPDATE, DELETE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("    --This trigger presumes any item may be in the process of being uploaded and current changes may need to be subsequently uploaded to Beldara.")
            sb1.AppendLine("    --If no Beldara devices are set up, this trigger is not relevant.")
            sb1.AppendLine("    set nocount on;")
            sb1.AppendLine("    if not exists(select * from dbo.tblRtzDeviceSetup) return")
            sb1.AppendLine("")
            sb1.AppendLine("    declare @id uniqueidentifier")
            sb1.AppendLine("    declare @t table(id uniqueidentifier)")
            sb1.AppendLine("")
            ' An empty inserted table means a delete. A statement that affects no rows also lands
            ' here, but then deleted is empty too and the loop body never runs.
            sb1.AppendLine("    if not exists(select * from inserted)")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        --records deleted")
            sb1.AppendLine("        insert @t(id) select Id from deleted")
            sb1.AppendLine("        while exists(select 1 from @t)")
            sb1.AppendLine("        begin")
            ' Ids are taken one at a time: top 1 picks any remaining id and the delete below
            ' removes it, so each id yields one tblRtzSync row; deleting two items gives two
            ' 'remove' rows.
            sb1.AppendLine("            select top 1 @id = id from @t")
            sb1.AppendLine("            delete @t where id = @id")
            sb1.AppendLine("")
            sb1.AppendLine("            insert dbo.tblRtzSync(ItemId, ItemType, ChangeType) values (@id, 'list item', 'remove')")
            sb1.AppendLine("        end")
            sb1.AppendLine("    end")
            ' Reached only when inserted has rows. An empty deleted then means an insert;
            ' otherwise both tables hold rows and the statement was an update.
            sb1.AppendLine("    else if not exists(select * from deleted)")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        --records added")
            sb1.AppendLine("        insert @t(id) select Id from inserted")
            sb1.AppendLine("        while exists(select 1 from @t)")
            sb1.AppendLine("        begin")
            sb1.AppendLine("            select top 1 @id = id from @t")
            sb1.AppendLine("            delete @t where id = @id")
            sb1.AppendLine("")
            sb1.AppendLine("            insert dbo.tblRtzSync(ItemId, ItemType, ChangeType) values (@id, 'list item', 'add')")
            sb1.AppendLine("        end")
            sb1.AppendLine("    end")
            sb1.AppendLine("    else")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        --records updated")
            ' Update ids come from deleted, and each one is joined back to inserted on the same Id
            ' to compare old and new values.
            sb1.AppendLine("        insert @t(id) select Id from deleted")
            sb1.AppendLine("        while exists(select 1 from @t)")
            sb1.AppendLine("        begin")
            sb1.AppendLine("            select top 1 @id = id from @t")
            sb1.AppendLine("            delete @t where id = @id")
            sb1.AppendLine("")
            ' Nullable text columns are wrapped in IsNull so that null and '' count as equal: Desc
            ' going from null to '' queues nothing, while Price going from 10 to 12 queues one
            ' 'update' row.
            sb1.AppendLine("            if exists(select 1 from deleted d join inserted i on d.Id = i.Id and d.Id = @id where")
            sb1.AppendLine("                        d.FullName <> i.FullName")
            sb1.AppendLine("                        or IsNull(d.[Desc], '') <> IsNull(i.[Desc], '')")
            sb1.AppendLine("                        or d.Price <> i.Price")
            sb1.AppendLine("                        or IsNull(d.SalesTaxCodeRef, '') <> IsNull(i.SalesTaxCodeRef, '')")
            sb1.AppendLine("                        or d.ListType <> i.ListType")
            sb1.AppendLine("                        or d.DiscountPercent <> i.DiscountPercent")
            sb1.AppendLine("                        or IsNull(d.GroupItem, '') <> IsNull(i.GroupItem, '')")
            sb1.AppendLine("                        or d.GroupItemQty <> i.GroupItemQty")
            sb1.AppendLine("                        or d.GroupItemOrder <> i.GroupItemOrder")
            sb1.AppendLine("                        or d.PrintItemInGroup <> i.PrintItemInGroup")
            sb1.AppendLine("                        or d.OnHand <> i.OnHand")
            sb1.AppendLine("                        or d.PurchaseCost <> i.PurchaseCost")
            sb1.AppendLine("                        or IsNull(d.PurchaseDesc, '') <> IsNull(i.PurchaseDesc, '')")
            sb1.AppendLine("                    )")
            sb1.AppendLine("                insert dbo.tblRtzSync(ItemId, ItemType, ChangeType) values (@id, 'list item', 'update')")
            sb1.AppendLine("        end")
            sb1.AppendLine("    end")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
