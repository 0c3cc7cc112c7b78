''' <summary>
''' Builds the script for an AFTER DELETE trigger on tblEquipment that calls
''' dbo.uspiFleetLogSetupChange with 7 when a delete removes rows. The script is produced only for
''' schema version 1.0.143 and later. Below that version, Drop_Object is not called and an empty
''' string comes back.
''' </summary>
Public Class trigger1_DeltblEquipment_raldaVia
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trigger1_DeltblEquipment_raldaVia", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' Version compares component by component as numbers, so "1.0.99" is below "1.0.143". A
        ' string that is not a valid version makes the constructor throw.
        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            Drop_Object()
            b.AppendLine("Create TRIGGER [dbo].[trigger1_DeltblEquipment_raldaVia]")
            b.AppendLine("   ON  [dbo].[tblEquipment]")
            b.AppendLine("   AFTER DELETE")
            b.AppendLine("AS")
            b.AppendLine("BEGIN")
            b.AppendLine("    SET NOCOUNT ON;")
            b.AppendLine("")
            b.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            ' In an AFTER DELETE trigger inserted is always empty, so this test only checks
            ' whether deleted has rows.
            b.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            b.AppendLine("")
            b.AppendLine("    exec dbo.uspiFleetLogSetupChange 7")
            b.AppendLine("END")
        End If
        Return b.ToString()
    End Function
End Class
