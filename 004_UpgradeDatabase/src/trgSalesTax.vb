''' <summary>
''' Builds the T-SQL for a trigger on dbo.tblSalesTax that reports changes in two ways: a
''' dbo.uspiFleetLogSetupChange call with 4 and, when dbo.tblRtzDeviceSetup has rows, a 'sales tax'
''' update row in dbo.tblRtzSync. Inserts and deletes always set off both, while updates use a
''' separate column test for each. The script is produced from version 1.0.143; earlier versions get
''' an empty string.
''' </summary>
Public Class trgSalesTax
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgSalesTax", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.143") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgSalesTax")
            sb1.AppendLine("    ON  dbo.tblSalesTax")
            sb1.AppendLine("    For INSERT, UPDATE, DELETE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("    set nocount on;")
            sb1.AppendLine("")
            sb1.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            sb1.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb1.AppendLine("")
            ' Past the early return at least one pseudo-table has rows, so exactly one being empty
            ' means an insert or a delete.
            sb1.AppendLine("    if not exists(select * from inserted) or not exists(select * from deleted)")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        --records deleted or added")
            sb1.AppendLine("        exec dbo.uspiFleetLogSetupChange 4")
            sb1.AppendLine("        if exists(select * from dbo.tblRtzDeviceSetup)")
            sb1.AppendLine("            insert dbo.tblRtzSync(ItemType, ChangeType) values ('sales tax', 'update')")
            sb1.AppendLine("    end")
            sb1.AppendLine("    else begin")
            sb1.AppendLine("        --records modified")
            ' Old and new rows are paired on CItemSalesTaxRef, and only a changed percent or
            ' description is logged, with the description compared through IsNull.
            sb1.AppendLine("        if exists(select * from inserted i join deleted d on i.CItemSalesTaxRef = d.CItemSalesTaxRef ")
            sb1.AppendLine("                where i.CItemSalesTaxPercent <> d.CItemSalesTaxPercent or IsNull(i.CItemTaxDescription, '') <> IsNull(d.CItemTaxDescription, ''))")
            sb1.AppendLine("            exec dbo.uspiFleetLogSetupChange 4")
            sb1.AppendLine("")
            sb1.AppendLine("        if exists(select * from dbo.tblRtzDeviceSetup)")
            ' The sync test is wider: changing only CItemTaxGroup, say from 1 to 2, writes a
            ' tblRtzSync row but makes no log call.
            sb1.AppendLine("            if exists(select * from inserted i join deleted d on i.CItemSalesTaxRef = d.CItemSalesTaxRef ")
            sb1.AppendLine("                    where i.CItemSalesTaxPercent <> d.CItemSalesTaxPercent or IsNull(i.CItemTaxDescription, '') <> IsNull(d.CItemTaxDescription, '') ")
            sb1.AppendLine("                    or i.CItemTaxGroup <> d.CItemTaxGroup or i.CQboComponentTax <> d.CQboComponentTax)")
            sb1.AppendLine("                insert dbo.tblRtzSync(ItemType, ChangeType) values ('sales tax', 'update')")
            sb1.AppendLine("    end")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
