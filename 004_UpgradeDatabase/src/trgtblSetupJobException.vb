' Emits the CREATE TRIGGER text for dbo.trgtblSetupJobException on dbo.tblSetupJobException. The
' trigger calls dbo.uspiFleetLogSetupChange with 15 once for each insert, update or delete
' statement that affected at least one row. Create_Table_Sql produces it, after Drop_Object, only
' for version 1.0.143 or later; earlier versions get an empty string.
Imports SSSettings.Settings
Imports System.Version
Public Class trgtblSetupJobException
    Inherits TableBase

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.143") Then
            Drop_Object()

            sb.AppendLine("create trigger dbo.trgtblSetupJobException ")
            sb.AppendLine("on dbo.tblSetupJobException ")
            sb.AppendLine("for insert, update, delete ")
            sb.AppendLine("as ")
            sb.AppendLine("begin ")
            sb.AppendLine("    set nocount on; ")
            sb.AppendLine("")
            sb.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            sb.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb.AppendLine("")
            ' No columns are compared, so an update that rewrites identical values is still logged
            ' once.
            sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 15 ")
            sb.AppendLine("end")

        End If

        Return sb.ToString
    End Function

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgtblSetupJobException", pSource, pTarget)
        Me.IsTrigger = True

    End Sub

End Class
