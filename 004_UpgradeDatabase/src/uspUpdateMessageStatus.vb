' Builds the T-SQL for a stored procedure that writes the Sid, status, sent and updated times and
' error details onto the tblMessage row with the given Id. Create_Table_Sql calls Drop_Object and
' returns the script only from version 1.0.147; otherwise it returns an empty string.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class uspUpdateMessageStatus
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspUpdateMessageStatus", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        ' 1.0.147 Procedure to update the status of a message record
        If New Version(pCheckVerision) >= New Version("1.0.147") Then
            Drop_Object()
            sb.AppendLine("CREATE procedure dbo.uspUpdateMessageStatus (@id uniqueidentifier, @sid char(34), @status varchar(255), @sent datetime, @updated datetime, @err int, @errmsg nvarchar(4000)) as")
            sb.AppendLine("begin")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("    declare @emsg nvarchar(4000);")
            sb.AppendLine("")
            sb.AppendLine("    --This procedure will be silent and not update a record if @id doesn't exist.")
            sb.AppendLine("    --It will produce an error if invalid arguments are detected or if @sid exists in another record by virtue of the unique index.")
            sb.AppendLine("")
            ' A NULL @sid becomes '' and fails the length test. LEN ignores trailing spaces, so a
            ' 20-character value padded into char(34) measures 20 and is rejected as well.
            sb.AppendLine("    if IsNull(@id, '00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000'")
            sb.AppendLine("        or len(IsNull(@sid, '')) <> 34")
            sb.AppendLine("    begin")
            ' Severity 16 raises an error to the caller, and the -1 return stops the procedure
            ' before any row is touched.
            sb.AppendLine("        RaisError('invalid parameter values', 16, 1);")
            sb.AppendLine("        return -1;")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    --datetime parameter values are presumed to be UTC and converted to local time.")
            ' Both timestamps pass through dbo.fnUTCtoLocal before the update, so DateSent and
            ' DateUpdated store the converted values.
            sb.AppendLine("    select @sent = dbo.fnUTCtoLocal(@sent), @updated = dbo.fnUTCtoLocal(@updated)")
            sb.AppendLine("")
            sb.AppendLine("    update dbo.tblMessage")
            sb.AppendLine("    set Sid = @sid, Status = @status, DateSent = @sent, DateUpdated = @updated, ErrorCode = @err, ErrorMessage = @errmsg")
            sb.AppendLine("    where Id = @id")
            sb.AppendLine("end")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
