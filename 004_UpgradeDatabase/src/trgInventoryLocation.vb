' Builds, for versions 1.0.143 and later and after calling Drop_Object, a trigger on
' dbo.tblInventoryLocation that runs dbo.uspiFleetLogSetupChange with argument 16 when rows
' change; older versions get an empty string.
Imports SSDB

Public Class trgInventoryLocation
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.new("trgInventoryLocation", pSource, pTarget)
        IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim rebuildSql As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            Drop_Object()
            rebuildSql.AppendLine("CREATE TRIGGER dbo.trgInventoryLocation")
            rebuildSql.AppendLine("   ON  dbo.tblInventoryLocation")
            rebuildSql.AppendLine("   AFTER INSERT, UPDATE, DELETE")
            rebuildSql.AppendLine("AS")
            rebuildSql.AppendLine("BEGIN")
            rebuildSql.AppendLine("    SET NOCOUNT ON;")
            rebuildSql.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exec the procedure only if records were actually inserted/deleted/updated.")
            ' An insert fills only inserted, a delete fills only deleted, and an update fills
            ' both. A statement touching zero rows leaves both counts at 0 and skips the call.
            rebuildSql.AppendLine("    if (select count(*) from inserted) > 0 or (select count(*) from deleted) > 0")
            rebuildSql.AppendLine("        exec dbo.uspiFleetLogSetupChange 16")
            rebuildSql.AppendLine("END")
        End If

        Return rebuildSql.ToString()
    End Function
End Class
