' Emits the CREATE TRIGGER text for dbo.trgSetupUDF on dbo.tblSetupUDF, which does two jobs in a
' fixed order. First, every statement that changed at least one row calls
' dbo.uspiFleetLogSetupChange with 5. Then, if dbo.tblRtzDeviceSetup has rows and the statement
' inserted or updated, it may write a ('setup udf', 'update') row to dbo.tblRtzSync.
' Create_Table_Sql builds this text, after Drop_Object, for version 1.0.143 and later, and returns
' an empty string for earlier versions.
Imports SSSettings.Settings
Imports System.Version
Public Class trgSetupUDF
    Inherits TableBase

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' For example, "1.0.142" yields an empty string and leaves Drop_Object uncalled, while
        ' "1.0.143" or "2.0" builds the trigger.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.143") Then
            Drop_Object()

            sb.AppendLine("Create TRIGGER dbo.trgSetupUDF")
            sb.AppendLine("    ON  dbo.tblSetupUDF")
            sb.AppendLine("    For INSERT, UPDATE, DELETE")
            sb.AppendLine("AS ")
            sb.AppendLine("BEGIN")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            sb.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb.AppendLine("")
            ' The log call sits ahead of the device check. Deletes, and changes made while no
            ' devices exist, are therefore still logged.
            sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 5")
            sb.AppendLine("")
            sb.AppendLine("    --If no Beldara devices are set up, this trigger is done.")
            sb.AppendLine("    if not exists(select * from dbo.tblRtzDeviceSetup) return;")
            sb.AppendLine("")
            sb.AppendLine("    --Beldara doesn't care about delete, not sure it ever happens.")
            ' A delete leaves inserted empty. A statement deleting one row is logged with 5 above,
            ' then exits here without writing a sync row.
            sb.AppendLine("    if not exists(select * from inserted) return;")
            sb.AppendLine("")
            ' Rows in inserted with none in deleted mean an insert. All inserted values count as
            ' new, and one sync row is written however many rows were added.
            sb.AppendLine("    if not exists(select * from deleted)")
            sb.AppendLine("        --record added, consider it all new values and call it an update")
            sb.AppendLine("        insert dbo.tblRtzSync(ItemType, ChangeType) values ('setup udf', 'update')")
            sb.AppendLine("    else")
            sb.AppendLine("        --record updated")
            ' Rows are paired on Id, and one sync row is written if any of the 26 tab or field
            ' columns differ. IsNull maps NULL to '', so changing PUDF3 from 'A' to NULL is
            ' detected, but changing it from NULL to '' is not.
            sb.AppendLine("        if exists(select 1 from deleted d join inserted i on d.Id = i.Id where")
            sb.AppendLine("                    IsNull(d.PUDFTab, '') <> IsNull(i.PUDFTab, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDFTab, '') <> IsNull(i.PJItemUDFTab, '')")
            sb.AppendLine("                    or IsNull(d.PUDF1, '') <> IsNull(i.PUDF1, '')")
            sb.AppendLine("                    or IsNull(d.PUDF2, '') <> IsNull(i.PUDF2, '')")
            sb.AppendLine("                    or IsNull(d.PUDF3, '') <> IsNull(i.PUDF3, '')")
            sb.AppendLine("                    or IsNull(d.PUDF4, '') <> IsNull(i.PUDF4, '')")
            sb.AppendLine("                    or IsNull(d.PUDF5, '') <> IsNull(i.PUDF5, '')")
            sb.AppendLine("                    or IsNull(d.PUDF6, '') <> IsNull(i.PUDF6, '')")
            sb.AppendLine("                    or IsNull(d.PUDF7, '') <> IsNull(i.PUDF7, '')")
            sb.AppendLine("                    or IsNull(d.PUDF8, '') <> IsNull(i.PUDF8, '')")
            sb.AppendLine("                    or IsNull(d.PUDF9, '') <> IsNull(i.PUDF9, '')")
            sb.AppendLine("                    or IsNull(d.PUDF10, '') <> IsNull(i.PUDF10, '')")
            sb.AppendLine("                    or IsNull(d.PUDF11, '') <> IsNull(i.PUDF11, '')")
            sb.AppendLine("                    or IsNull(d.PUDF12, '') <> IsNull(i.PUDF12, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF1, '') <> IsNull(i.PJItemUDF1, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF2, '') <> IsNull(i.PJItemUDF2, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF3, '') <> IsNull(i.PJItemUDF3, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF4, '') <> IsNull(i.PJItemUDF4, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF5, '') <> IsNull(i.PJItemUDF5, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF6, '') <> IsNull(i.PJItemUDF6, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF7, '') <> IsNull(i.PJItemUDF7, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF8, '') <> IsNull(i.PJItemUDF8, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF9, '') <> IsNull(i.PJItemUDF9, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF10, '') <> IsNull(i.PJItemUDF10, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF11, '') <> IsNull(i.PJItemUDF11, '')")
            sb.AppendLine("                    or IsNull(d.PJItemUDF12, '') <> IsNull(i.PJItemUDF12, '')")
            sb.AppendLine("                )")
            sb.AppendLine("            insert dbo.tblRtzSync(ItemType, ChangeType) values ('setup udf', 'update')")
            sb.AppendLine("END;")

        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' The base constructor receives the same name as the generated trigger, and IsTrigger is set
    ''' afterwards.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgSetupUDF", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
End Class
