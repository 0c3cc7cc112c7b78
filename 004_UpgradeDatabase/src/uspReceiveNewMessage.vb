''' <summary>
''' Builds the T-SQL for a procedure that stores an incoming message in dbo.tblMessage with
''' Direction 1. It uses the same phone formatting, argument checks, duplicate skipping and UTC
''' conversion as uspReceiveDeviceSentMessage. It also carries the latest DispositionChangedBy for
''' the same number onto the new row.
''' </summary>
Public Class uspReceiveNewMessage
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("uspReceiveNewMessage", pSource, pTarget)

        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim pStr As New System.Text.StringBuilder

        Select Case New Version(pCheckVerision)
            ' Version 1.0.147 and later get the script; earlier versions get an empty string.
            Case >= New Version("1.0.147")

                Drop_Object()

                pStr.AppendLine("CREATE procedure dbo.uspReceiveNewMessage (@id uniqueidentifier, @sid char(34), @status varchar(255), @phone char(15), @sent datetime, @updated datetime, @body nvarchar(4000)) as")
                pStr.AppendLine("begin")
                pStr.AppendLine("    set nocount on;")
                pStr.AppendLine("    declare @lastdisp int;")
                pStr.AppendLine("    declare @ph char(14);")
                pStr.AppendLine("")
                pStr.AppendLine("    --This procedure will be silent and not update a record if @id already exists or if @sid already exists.")
                pStr.AppendLine("    --It is not designed to log an error if @id or @sid already exist.")
                pStr.AppendLine("    --It will produce an error if invalid arguments are detected.")
                pStr.AppendLine("")
                pStr.AppendLine("    --@phone is expected to always be in E.164 format with a US country code: +11234567890 and this procedure will translate it to our mask: (123) 456-7890")
                pStr.AppendLine("    set @ph = dbo.fnSmsPhoneFormat(@phone, 0)")
                pStr.AppendLine("")
                ' Rejects a null or empty Id, a Sid that is not exactly 34 characters, or a
                ' formatted phone whose length is not 14. Each of these raises a severity 16 error
                ' and returns -1.
                pStr.AppendLine("    if IsNull(@id, '00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000'")
                pStr.AppendLine("        or len(IsNull(@sid, '')) <> 34 or len(IsNull(@ph, '')) <> 14")
                pStr.AppendLine("    begin")
                pStr.AppendLine("        RaisError('invalid parameter values', 16, 1);")
                pStr.AppendLine("        return -1;")
                pStr.AppendLine("    end")
                pStr.AppendLine("")
                ' An existing Id or Sid ends the call with -1 and no error, so only the return
                ' value shows that the message was skipped.
                pStr.AppendLine("    if exists(select * from dbo.tblMessage where Id = @id) return -1;")
                pStr.AppendLine("    if exists(select * from dbo.tblMessage where Sid = @sid) return -1;")
                pStr.AppendLine("")
                pStr.AppendLine("    --datetime parameter values are presumed to be UTC and converted to local time.")
                pStr.AppendLine("    select @sent = dbo.fnUTCtoLocal(@sent), @updated = dbo.fnUTCtoLocal(@updated)")
                ' Takes DispositionChangedBy from the most recently updated Direction 1 message
                ' for this number that has one. It runs before the insert, so the new row cannot
                ' match, and @lastdisp stays null when no such message exists.
                pStr.AppendLine("    select top 1 @lastdisp = DispositionChangedBy from dbo.tblMessage where Direction = 1 and SMSNumber = @ph and DispositionChangedBy is not null order by DateUpdated desc")
                pStr.AppendLine("")
                ' Reviewed, ErrorCode and ErrorMessage are not supplied here, so they take
                ' whatever the table gives omitted columns.
                pStr.AppendLine("    insert dbo.tblMessage(Id,  Sid,  Body,  Direction, DateSent, DateUpdated, SMSNumber, Status,  DispositionChangedBy)")
                pStr.AppendLine("    values               (@id, @sid, @body, 1,         @sent,    @updated,    @ph,       @status, @lastdisp)")
                pStr.AppendLine("end")

        End Select

        Return pStr.ToString
    End Function

End Class
