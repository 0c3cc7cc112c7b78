' Returns the script for a logging trigger on tblQboKeysEx, or an empty string below version
' 1.0.207. The trigger first checks how far the trace date in USysInfo is from today and disables
' itself when that gap is over seven days. It then builds one message from the operation and
' connection details, adds token dates, lengths and MD5 hashes when new rows exist, and writes the
' message to tblEventLog.
Imports SSSQL.Database

Public Class trgQboKeysEx
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgQboKeysEx", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        If New System.Version(pCheckVerision) >= New System.Version("1.0.207") Then
            Drop_Object()
            sb.AppendLine("create trigger dbo.trgQboKeysEx on dbo.tblQboKeysEx after insert, update, delete as")
            ' The outer try wraps the whole body, and its empty catch drops any error it catches,
            ' so a logging failure is not re-raised to the statement that changed tblQboKeysEx.
            sb.AppendLine("begin try")
            sb.AppendLine("set nocount on;")
            sb.AppendLine("")
            sb.AppendLine("--This trigger should normally be disabled and only enabled by application code when specified logging is desired.")
            sb.AppendLine("--Automatically disable if enabled for more than seven days.")
            ' If USysInfo has no row or QboTraceDate is NULL, @age stays NULL, both comparisons
            ' are unknown and the trigger keeps running. A trace date set 10 days ago gives 10 and
            ' disables the trigger.
            sb.AppendLine("declare @age int; select @age = datediff(day, QboTraceDate, getdate()) from USysInfo;")
            sb.AppendLine("if @age > 7 or @age < -7 begin ;disable trigger trgQboKeysEx on dbo.tblQboKeysEx; return; end")
            sb.AppendLine("")
            sb.AppendLine("--Insert/delete/update statements that don't insert/delete/update any records because of criteria still fire the triggers.  ")
            sb.AppendLine("--Exit this trigger if no records were actually inserted/deleted/updated.")
            sb.AppendLine("if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb.AppendLine("")
            sb.AppendLine("declare @addr nvarchar(4000), @host nvarchar(4000), @app nvarchar(4000), @user nvarchar(4000), @sess nvarchar(50);")
            sb.AppendLine("declare @null nvarchar(10); select @null = N'n/a'; declare @op nvarchar(10);")
            sb.AppendLine("")
            ' Each lookup has its own try, so one failure leaves only that value NULL. The IsNull
            ' pass below turns each NULL into n/a, because with the default
            ' CONCAT_NULL_YIELDS_NULL setting a single NULL would make the whole message NULL.
            sb.AppendLine("begin try select @addr = cast(CONNECTIONPROPERTY('client_net_address') as nvarchar(4000)); end try begin catch end catch")
            sb.AppendLine("begin try select @host = HOST_NAME(); end try begin catch end catch")
            sb.AppendLine("begin try select @app = APP_NAME(); end try begin catch end catch")
            sb.AppendLine("begin try select @user = SUSER_SNAME(); end try begin catch end catch")
            sb.AppendLine("begin try select @sess = cast(@@SPID as nvarchar(50)); end try begin catch end catch")
            sb.AppendLine("")
            sb.AppendLine("select @addr = IsNull(@addr, @null), @host = IsNull(@host, @null), @app = IsNull(@app, @null), @user = IsNull(@user, @null), @sess = IsNull(@sess, @null);")
            sb.AppendLine("")
            ' No inserted rows means a delete, no deleted rows means an insert, and both present
            ' means an update; the case with neither already returned above.
            sb.AppendLine("if not exists(select * from inserted) select @op = N'delete'")
            sb.AppendLine("else if not exists(select * from deleted) select @op = N'insert'")
            sb.AppendLine("else select @op = N'update';")
            sb.AppendLine("")
            sb.AppendLine("declare @msg nvarchar(max);")
            sb.AppendLine("select @msg = N'QboToken: trgQboKeysEx: ' + @op + N', ' + @host + N', ' + @app + N', ' + @user + N', ' + @addr + N', ' + @sess;")
            sb.AppendLine("")
            sb.AppendLine("--Normally the only operations are expected to be updates and only for one record.  Capture some key data only when inserted exists.")
            sb.AppendLine("declare @atdate nvarchar(50), @rtdate nvarchar(50), @athash nvarchar(50), @rthash nvarchar(50), @atlen nvarchar(50), @rtlen nvarchar(50);")
            sb.AppendLine("if exists(select * from inserted)")
            sb.AppendLine("begin begin try")
            ' Style 12 gives yymmdd and style 108 gives hh:mi:ss. The hashbytes result converted
            ' with style 2 is 32 hex digits with no 0x prefix, and datalength counts bytes, not
            ' characters. If several rows are inserted, the variables end up holding the values of
            ' one of them.
            sb.AppendLine("select @atdate = convert(nvarchar(6), i.ATutcDate, 12) + ' ' + convert(nvarchar(8), i.ATutcDate, 108)")
            sb.AppendLine(", @rtdate = convert(nvarchar(6), i.RTutcDate, 12) + ' ' + convert(nvarchar(8), i.RTutcDate, 108)")
            sb.AppendLine(", @athash = convert(nvarchar(32), hashbytes('MD5', i.AccessToken), 2)")
            sb.AppendLine(", @rthash = convert(nvarchar(32), hashbytes('MD5', i.RefreshToken), 2)")
            sb.AppendLine(", @atlen = cast(datalength(i.AccessToken) as nvarchar(50))")
            sb.AppendLine(", @rtlen = cast(datalength(i.RefreshToken) as nvarchar(50))")
            sb.AppendLine("from inserted i;")
            sb.AppendLine("end try begin catch end catch")
            sb.AppendLine("")
            sb.AppendLine("select @atdate = IsNull(@atdate, @null), @rtdate = IsNull(@rtdate, @null), @athash = IsNull(@athash, @null), @rthash = IsNull(@rthash, @null), @atlen = IsNull(@atlen, @null), @rtlen = IsNull(@rtlen, @null);")
            sb.AppendLine("select @msg = @msg + N', ' + @atdate + N', ' + @atlen + N', ' + @athash + N', ' + @rtdate + N', ' + @rtlen + N', ' + @rthash;")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("begin try insert dbo.tblEventLog (LogEntry) values (@msg); end try begin catch end catch")
            sb.AppendLine("end try begin catch end catch")
        End If
        Return sb.ToString
    End Function

End Class
