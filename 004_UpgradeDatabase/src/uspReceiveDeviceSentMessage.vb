''' <summary>
''' Builds the T-SQL for a procedure that writes one message row with Direction 0 into
''' dbo.tblMessage. The script formats the phone number, validates the arguments and silently skips
''' duplicates. It then converts both timestamps from UTC and stores the message with its status,
''' error code and error text.
''' </summary>
Public Class uspReceiveDeviceSentMessage
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("uspReceiveDeviceSentMessage", pSource, pTarget)

        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim pStr As New System.Text.StringBuilder

        Select Case New Version(pCheckVerision)
            ' From 1.0.147 the object is dropped and its script returned; earlier versions get an
            ' empty string.
            Case >= New Version("1.0.147")

                Drop_Object()

                pStr.AppendLine("CREATE procedure dbo.uspReceiveDeviceSentMessage (@id uniqueidentifier, @sid char(34), @status varchar(255), @phone char(15), @sent datetime, @updated datetime, @body nvarchar(4000), @err int, @errmsg nvarchar(4000)) as")
                pStr.AppendLine("begin")
                pStr.AppendLine("    set nocount on;")
                pStr.AppendLine("    declare @emsg nvarchar(4000);")
                pStr.AppendLine("    declare @ph char(15);")
                pStr.AppendLine("")
                pStr.AppendLine("    --This procedure will be silent and not update a record if @id already exists or if @sid already exists.")
                pStr.AppendLine("    --It is not designed to log an error if @id or @sid already exist.")
                pStr.AppendLine("    --It will produce an error if invalid arguments are detected.")
                pStr.AppendLine("")
                pStr.AppendLine("    --@phone is expected to always be in E.164 format with a US country code: +11234567890 and this procedure will translate it to our mask: (123) 456-7890")
                pStr.AppendLine("    set @ph = dbo.fnSmsPhoneFormat(@phone, 0)")
                pStr.AppendLine("")
                ' A null or empty Id, a Sid that is not exactly 34 characters, or a formatted
                ' phone that is not 14 characters raises a severity 16 error and returns -1.
                ' Because len ignores trailing spaces, the char(15) @ph passes when the formatted
                ' number fills 14 characters.
                pStr.AppendLine("    if IsNull(@id, '00000000-0000-0000-0000-000000000000') = '00000000-0000-0000-0000-000000000000'")
                pStr.AppendLine("        or len(IsNull(@sid, '')) <> 34 or len(IsNull(@ph, '')) <> 14")
                pStr.AppendLine("    begin")
                pStr.AppendLine("        RaisError('invalid parameter values', 16, 1);")
                pStr.AppendLine("        return -1;")
                pStr.AppendLine("    end")
                pStr.AppendLine("")
                ' An Id or Sid that already exists returns -1 without an error, so only the return
                ' value tells a skip from an insert, which returns the default 0.
                pStr.AppendLine("    if exists(select * from dbo.tblMessage where Id = @id) return -1;")
                pStr.AppendLine("    if exists(select * from dbo.tblMessage where Sid = @sid) return -1;")
                pStr.AppendLine("")
                pStr.AppendLine("    --datetime parameter values are presumed to be UTC and converted to local time.")
                pStr.AppendLine("    select @sent = dbo.fnUTCtoLocal(@sent), @updated = dbo.fnUTCtoLocal(@updated)")
                pStr.AppendLine("")
                pStr.AppendLine("    --Reviewed = 1 for UI purposes.")
                ' Direction is fixed at 0 and Reviewed at 1. ErrorCode and ErrorMessage take @err
                ' and @errmsg unchanged.
                pStr.AppendLine("    insert dbo.tblMessage(Id,  Sid,  Body,  Direction, Reviewed, DateSent, DateUpdated, SMSNumber, Status,  ErrorCode, ErrorMessage)")
                pStr.AppendLine("    values               (@id, @sid, @body, 0,         1,        @sent,    @updated,    @ph,       @status, @err,      @errmsg)")
                pStr.AppendLine("end")

        End Select

        Return pStr.ToString
    End Function

End Class
