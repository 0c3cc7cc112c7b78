''' <summary>
''' Builds the script for an AFTER INSERT, DELETE, UPDATE trigger on tblSetup that calls
''' dbo.uspiFleetLogSetupChange with 8 whenever a statement actually affects rows. For schema
''' versions below 1.0.143, Drop_Object is not called and an empty string is returned.
''' </summary>
Public Class trigger1_tblSetup_raldaVia
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trigger1_tblSetup_raldaVia", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        ' The threshold is compared numerically per component, so "1.0.200" qualifies and "1.0.99"
        ' does not.
        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            Drop_Object()
            b.AppendLine("CREATE TRIGGER [dbo].[trigger1_tblSetup_raldaVia]")
            b.AppendLine("   ON  [dbo].[tblSetup]")
            b.AppendLine("   AFTER INSERT, DELETE, UPDATE")
            b.AppendLine("AS")
            b.AppendLine("BEGIN")
            b.AppendLine("    SET NOCOUNT ON;")
            b.AppendLine("")
            b.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            b.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            b.AppendLine("")
            b.AppendLine("    exec dbo.uspiFleetLogSetupChange 8")
            b.AppendLine("END")
        End If
        Return b.ToString()
    End Function
End Class
