' Returns the script for an AFTER UPDATE trigger on tblSetup that runs
' uspCreateJobPaymentTotalsView when CCMerchId really changes. Below version 1.0.155, it returns
' an empty string and does not call Drop_Object.
Imports SSSQL.Database

Public Class trgSetupCCMerchId_Update
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgSetupCCMerchId_Update", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        If New System.Version(pCheckVerision) >= New System.Version("1.0.155") Then
            Drop_Object()
            sb.AppendLine("CREATE TRIGGER dbo.trgSetupCCMerchId_Update")
            sb.AppendLine("    ON  dbo.tblSetup")
            sb.AppendLine("    AFTER UPDATE")
            sb.AppendLine("AS BEGIN")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            sb.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb.AppendLine("")
            sb.AppendLine("   --if update(ColumnName) indicates whether the column was a part of the statment or not but doesn't indicate if the value changed or not")
            ' The second if is the body of the first, so the join against deleted runs only when
            ' CCMerchId is named in the SET clause.
            sb.AppendLine("    if update(CCMerchId)")
            sb.AppendLine("    if exists(select * from deleted d join inserted i on d.SCounter = i.SCounter where")
            ' Rows are paired by SCounter and NULL is treated as an empty string. So NULL to ''
            ' counts as no change, while NULL to 'A1' runs the procedure once, however many rows
            ' differ.
            sb.AppendLine("                IsNull(d.CCMerchId, '') <> IsNull(i.CCMerchId, '')")
            sb.AppendLine("            )")
            sb.AppendLine("        exec dbo.uspCreateJobPaymentTotalsView")
            sb.AppendLine("")
            sb.AppendLine("END;")
        End If

        Return sb.ToString
    End Function

End Class
