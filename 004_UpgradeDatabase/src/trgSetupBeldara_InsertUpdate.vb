' Emits the CREATE TRIGGER text for dbo.trgSetupBeldara_InsertUpdate on dbo.tblSetup. The trigger
' adds a ('setup', 'update') row to dbo.tblRtzSync when the setup row is inserted, or when an
' update changes one of the listed company, address, contact, estimate-text or job-type columns.
' Nothing happens while dbo.tblRtzDeviceSetup has no rows. Create_Table_Sql calls Drop_Object and
' returns this text only for version 1.0.110 or later; otherwise it returns an empty string.
Imports SSSettings.Settings
Imports System.Version
Public Class trgSetupBeldara_InsertUpdate
    Inherits TableBase

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.110") Then
            Drop_Object()

            sb.AppendLine("Create TRIGGER dbo.trgSetupBeldara_InsertUpdate")
            sb.AppendLine("    ON  dbo.tblSetup")
            sb.AppendLine("    For INSERT, UPDATE")
            sb.AppendLine("AS ")
            sb.AppendLine("BEGIN")
            sb.AppendLine("    --This trigger presumes any changes may be in the process of being uploaded and current changes may need to be subsequently uploaded to Beldara.")
            sb.AppendLine("    --If no Beldara devices are set up, this trigger is not relevant.")
            ' The device check comes before both branches, so with no device rows neither inserts
            ' nor updates produce a sync row.
            sb.AppendLine("    if not exists(select * from dbo.tblRtzDeviceSetup) return;")
            sb.AppendLine("")
            sb.AppendLine("    --There may be some scenarios that delete the one setup record before it inserts another one.  Delete is not relevant. ")
            sb.AppendLine("    --There is no known reason for the change log entry to differentiate between an 'add' and an 'update' or have an Id. ")
            sb.AppendLine("    set nocount on;")
            ' No test on inserted precedes this. An update that matches no rows also leaves
            ' deleted empty, so it takes this branch and adds a sync row.
            sb.AppendLine("    if not exists(select * from deleted)")
            sb.AppendLine("        --record added, consider it all new values and call it an update")
            sb.AppendLine("        insert dbo.tblRtzSync(ItemType, ChangeType) values ('setup', 'update')")
            sb.AppendLine("    else")
            sb.AppendLine("        --record updated")
            ' Old and new rows are paired on SCounter, and at most one sync row is written per
            ' statement, even when several rows change. WOType is compared without IsNull, so a
            ' change to or from NULL there goes unnoticed. The IsNull-wrapped columns treat NULL
            ' and '' as equal.
            sb.AppendLine("        if exists(select * from deleted d join inserted i on d.SCounter = i.SCounter where")
            sb.AppendLine("                    IsNull(d.SCompany, '') <> IsNull(i.SCompany, '')")
            sb.AppendLine("                    or d.WOType <> i.WOType")
            sb.AppendLine("                    or IsNull(d.SAddress1, '') <> IsNull(i.SAddress1, '')")
            sb.AppendLine("                    or IsNull(d.SAddress2, '') <> IsNull(i.SAddress2, '')")
            sb.AppendLine("                    or IsNull(d.SCity, '') <> IsNull(i.SCity, '')")
            sb.AppendLine("                    or IsNull(d.SState, '') <> IsNull(i.SState, '')")
            sb.AppendLine("                    or IsNull(d.SZip, '') <> IsNull(i.SZip, '')")
            sb.AppendLine("                    or IsNull(d.SPhone1, '') <> IsNull(i.SPhone1, '')")
            sb.AppendLine("                    or IsNull(d.SPhone2, '') <> IsNull(i.SPhone2, '')")
            sb.AppendLine("                    or IsNull(d.SEMail, '') <> IsNull(i.SEMail, '')")
            sb.AppendLine("                    or IsNull(d.SWebSite, '') <> IsNull(i.SWebSite, '')")
            sb.AppendLine("                    or IsNull(d.ESTHeader, '') <> IsNull(i.ESTHeader, '')")
            sb.AppendLine("                    or IsNull(d.ESTNote1, '') <> IsNull(i.ESTNote1, '')")
            sb.AppendLine("                    or IsNull(d.ESTNote2, '') <> IsNull(i.ESTNote2, '')")
            sb.AppendLine("                    or IsNull(d.DCJobTypeRef, '') <> IsNull(i.DCJobTypeRef, '')")
            sb.AppendLine("                )")
            sb.AppendLine("            insert dbo.tblRtzSync(ItemType, ChangeType) values ('setup', 'update')")
            sb.AppendLine("END;")

        End If

        Return sb.ToString
    End Function

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgSetupBeldara_InsertUpdate", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
End Class
