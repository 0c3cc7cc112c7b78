' Builds the CREATE TRIGGER text for dbo.trgTimestamps_InsertUpdate on dbo.tblTimeStamps. The
' trigger rejects an insert or update if any affected row has more than one of CustomerId,
' CustomDateId and HistoryId set. The text is returned, after Drop_Object, for version 1.0.133 or
' later, and an empty string otherwise.
Imports SSSettings.Settings
Imports System.Version
Public Class trgTimestamps_InsertUpdate
    Inherits TableBase

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.133") Then
            Drop_Object()

            sb.AppendLine("Create TRIGGER dbo.trgTimestamps_InsertUpdate")
            sb.AppendLine("    ON  dbo.tblTimeStamps")
            sb.AppendLine("    For INSERT, UPDATE")
            sb.AppendLine("AS ")
            sb.AppendLine("BEGIN")
            sb.AppendLine("    --More than one of CustomerId, CustomDateId and HistoryId at the same time is not allowed.  Some times are allowed to have none of them.")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("    declare @cnt int")
            sb.AppendLine("    declare @id uniqueidentifier")
            sb.AppendLine("    declare @t table(id uniqueidentifier)")
            sb.AppendLine("")
            ' The affected Ids are copied into a table variable and consumed one per pass. Each
            ' pass takes a remaining id, removes it from @t, and checks that row in inserted.
            sb.AppendLine("    insert @t(id) select Id from inserted")
            sb.AppendLine("    while exists(select * from @t)")
            sb.AppendLine("    begin")
            sb.AppendLine("        select top 1 @id = id from @t")
            sb.AppendLine("        delete @t where id = @id")
            sb.AppendLine("")
            ' Each non-null key adds 1. CustomerId and HistoryId both set gives 2 and fails; one
            ' key gives 1 and none gives 0, and both of those pass.
            sb.AppendLine("        select @cnt = ")
            sb.AppendLine("            (case when CustomerId is null then 0 else 1 end)")
            sb.AppendLine("            + (case when CustomDateId is null then 0 else 1 end)")
            sb.AppendLine("            + (case when HistoryId is null then 0 else 1 end)")
            sb.AppendLine("        from inserted where Id = @id")
            sb.AppendLine("")
            sb.AppendLine("        if @cnt > 1")
            sb.AppendLine("        begin")
            ' Rollback undoes the whole transaction, including rows of the same statement that
            ' passed. Return stops the loop at the first bad row.
            sb.AppendLine("            RAISERROR (N'Invalid combination of CustomerId/CustomDateId/HistoryId values.', 14, 1)")
            sb.AppendLine("            Rollback")
            sb.AppendLine("            return")
            sb.AppendLine("        end")
            sb.AppendLine("    end")
            sb.AppendLine("END")

        End If

        Return sb.ToString
    End Function

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgTimestamps_InsertUpdate", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
End Class
