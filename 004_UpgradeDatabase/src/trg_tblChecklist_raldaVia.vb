Public Class trg_tblChecklist_raldaVia
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' The base name and the CREATE below both use trg_tblCheck_raldaVia, not the class name.
        ' They must stay equal for the drop to remove the object this script recreates.
        MyBase.New("trg_tblCheck_raldaVia", pSource, pTarget)

        IsTrigger = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.143") Then

            Drop_Object()
            sb.AppendLine("Create TRIGGER [dbo].[trg_tblCheck_raldaVia]")
            sb.AppendLine("  ON  [dbo].[tblChecklist]")
            sb.AppendLine("   AFTER INSERT, DELETE, UPDATE")
            sb.AppendLine("AS")
            sb.AppendLine("BEGIN")
            sb.AppendLine("    SET NOCOUNT ON;")
            sb.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exec the procedure only if records were actually inserted/deleted/updated.")
            sb.AppendLine("    if (select count(*) from inserted) > 0 or (select count(*) from deleted) > 0")
            sb.AppendLine("        exec dbo.uspiFleetLogSetupChange 10")
            sb.AppendLine("END")
        End If


        Return sb.ToString
    End Function

End Class
