Imports SSSettings.Settings
Imports System.Version
''' <summary>
''' Logs setup change 19 for any insert, update or delete on tblSetupUDFFormatType, with no column
''' filter. Statements that touch no rows are skipped.
''' </summary>
Public Class trgSetupUDFFormatType
    Inherits TableBase

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' For example "1.0.154" fails this test and yields no script, and "1.0.200" passes, since
        ' each version part is compared as a number.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.155") Then
            Drop_Object()
            sb.AppendLine("create trigger dbo.trgSetupUDFFormatType on dbo.tblSetupUDFFormatType")
            sb.AppendLine("after insert, update, delete as")
            sb.AppendLine("set nocount on;")
            sb.AppendLine("--Insert/delete/update statements that don't insert/delete/update any records still fire the trigger.")
            sb.AppendLine("--Exit the trigger if no records were actually inserted/deleted/updated.")
            ' The inserted and deleted pseudo-tables hold the rows the statement added and
            ' removed; an update fills both.
            sb.AppendLine("if (select count(*) from inserted) = 0 and (select count(*) from deleted) = 0 return;")
            ' One call per statement, not per row; each of the three triggers passes a different
            ' number (18, 19, 20).
            sb.AppendLine("exec dbo.uspiFleetLogSetupChange 19;")
        End If

        ' Empty when the version is below 1.0.155.
        Return sb.ToString
    End Function

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' The name given to the base class matches the trigger name used in the create script
        ' above.
        MyBase.New("trgSetupUDFFormatType", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
End Class
