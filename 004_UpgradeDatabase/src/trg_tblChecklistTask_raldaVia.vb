''' <summary>
''' Generates the trigger on tblChecklistTask that calls dbo.uspiFleetLogSetupChange with 11 after
''' any insert, delete or update that affected rows; the SQL is produced, and Drop_Object called,
''' only for version 1.0.143 or later.
''' </summary>
Public Class trg_tblChecklistTask_raldaVia
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trg_tblChecklistTask_raldaVia", pSource, pTarget)

        IsTrigger = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            Drop_Object()
            sb.AppendLine("Create TRIGGER [dbo].[trg_tblChecklistTask_raldaVia]")
            sb.AppendLine("   ON  [dbo].[tblChecklistTask]")
            sb.AppendLine("   AFTER INSERT, DELETE, UPDATE")
            sb.AppendLine("AS")
            sb.AppendLine("BEGIN")
            sb.AppendLine("    SET NOCOUNT ON;")
            sb.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exec the procedure only if records were actually inserted/deleted/updated.")
            ' The procedure runs once per statement, not once per row, however many rows the
            ' statement changed.
            sb.AppendLine("    if (select count(*) from inserted) > 0 or (select count(*) from deleted) > 0")
            sb.AppendLine("        exec dbo.uspiFleetLogSetupChange 11")
            sb.AppendLine("END")
        End If


        Return sb.ToString
    End Function

End Class
