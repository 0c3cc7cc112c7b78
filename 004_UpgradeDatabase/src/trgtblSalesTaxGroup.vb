' Produces trigger trgtblSalesTaxGroup, which fires on any insert, update or delete of
' tblSalesTaxGroup. When a relevant change happened, it calls uspiFleetLogSetupChange with 14, and
' if tblRtzDeviceSetup has any rows it queues a 'sales tax group' row in tblRtzSync. The script
' and the Drop_Object call happen only when pCheckVerision is at least 1.0.143, compared as
' System.Version.
Imports System.Text

Public Class trgtblSalesTaxGroup
    Inherits TableBase
    '1.0.143
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgtblSalesTaxGroup", pSource, pTarget)
        IsTrigger = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            Drop_Object()
            x.AppendLine("CREATE TRIGGER [dbo].[trgtblSalesTaxGroup] ")
            x.AppendLine("ON [dbo].[tblSalesTaxGroup] ")
            x.AppendLine("FOR INSERT, UPDATE, DELETE ")
            x.AppendLine("AS ")
            x.AppendLine("BEGIN ")
            x.AppendLine("    set nocount on; ")
            x.AppendLine("")
            x.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            x.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            x.AppendLine("")
            ' A pure INSERT or DELETE fills only one of inserted and deleted, so it always logs.
            ' An UPDATE fills both and falls through to the column check below.
            x.AppendLine("    if not exists(select * from inserted) or not exists(select * from deleted)")
            x.AppendLine("    begin")
            x.AppendLine("        --records deleted or added")
            x.AppendLine("        exec dbo.uspiFleetLogSetupChange 14 ")
            x.AppendLine("        if exists(select * from dbo.tblRtzDeviceSetup)")
            x.AppendLine("            insert dbo.tblRtzSync(ItemType, ChangeType) values ('sales tax group', 'update')")
            x.AppendLine("    end")
            x.AppendLine("    else")
            x.AppendLine("        --records modified")
            x.AppendLine("        if exists (select * from inserted i join deleted d on i.Id = d.Id")
            ' CItemTaxDescription passes through IsNull, so a change from NULL to '' is no change
            ' while NULL to 'X' is. Changing Id alone breaks the join, so that update matches no
            ' row and logs nothing.
            x.AppendLine("                where i.CItemSalesTaxGroupRef <> d.CItemSalesTaxGroupRef or IsNull(i.CItemTaxDescription, '') <> IsNull(d.CItemTaxDescription, '') or i.CItemSalesTaxRef <> d.CItemSalesTaxRef)")
            x.AppendLine("        begin")
            x.AppendLine("            exec dbo.uspiFleetLogSetupChange 14")
            x.AppendLine("            if exists(select * from dbo.tblRtzDeviceSetup)")
            x.AppendLine("                insert dbo.tblRtzSync(ItemType, ChangeType) values ('sales tax group', 'update')")
            x.AppendLine("        end")
            x.AppendLine("END")
        End If
        Return x.ToString
    End Function

End Class
