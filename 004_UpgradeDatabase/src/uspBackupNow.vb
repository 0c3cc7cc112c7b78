' Generates a stored procedure that backs up the current database to the SQL Server instance's
' default backup directory under a timestamped file name. The procedure derives the instance name
' from @@servername and reads the instance's registry key and BackupDirectory value with
' xp_regread. It then builds the file name from the current time and runs BACKUP DATABASE.
' Create_Table_Sql emits this only at or above version 1.0.132, calling Drop_Object first.
Imports System.Text
Public Class uspBackupNow
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As UpgradeDatabase.Database)
        MyBase.New("uspBackupNow", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim pSql As New StringBuilder()
        If New Version(pCheckVerision) >= New Version("1.0.132") Then
            Drop_Object()
            pSql.AppendLine("/****** Object:  StoredProcedure " + TableName + "    Script Date: " + DateAndTime.Now.ToString + "   Version: " + pCheckVerision + " ******/")
            pSql.AppendLine("create procedure dbo.uspBackupNow as")
            pSql.AppendLine("set nocount on;")
            pSql.AppendLine("declare @pos int")
            pSql.AppendLine("declare @instName nvarchar(255), @keyName nvarchar(512), @instNumber nvarchar(255), @path nvarchar(2048)")
            pSql.AppendLine("")
            ' A named instance appears in @@servername as server\instance, so the text after the
            ' backslash, up to 50 characters, is the instance name. With no backslash, the default
            ' instance name is used.
            pSql.AppendLine("set @pos = charindex('\', @@servername)")
            pSql.AppendLine("if(@pos > 0)")
            pSql.AppendLine("    select @instName = substring(@@servername, @pos + 1, 50)")
            pSql.AppendLine("else")
            pSql.AppendLine("    select @instName = 'MSSQLSERVER'")
            pSql.AppendLine("")
            ' The first read maps the instance name to its registry instance id. That id is then
            ' used to build the key holding BackupDirectory.
            pSql.AppendLine("exec master..xp_regread @rootkey='HKEY_LOCAL_MACHINE', @key = 'SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL', @value_name = @instName, @instNumber = @instNumber output")
            pSql.AppendLine("select @keyName = 'SOFTWARE\Microsoft\Microsoft SQL Server\' + @instNumber + '\MSSQLServer'")
            pSql.AppendLine("exec master..xp_regread @rootkey='HKEY_LOCAL_MACHINE', @key = @keyName, @value_name = 'BackupDirectory', @backupDirectory = @path OUTPUT")
            pSql.AppendLine("")
            pSql.AppendLine("declare @time datetime")
            pSql.AppendLine("declare @year nvarchar(4), @month nvarchar(2), @day nvarchar(2), @hour nvarchar(2), @minute nvarchar(2), @second nvarchar(2), @filename nvarchar(2048)")
            pSql.AppendLine("")
            pSql.AppendLine("select @time = getdate()")
            pSql.AppendLine("select @year   = convert(nvarchar(4), datepart(yy, @time))")
            pSql.AppendLine("select @month  = convert(nvarchar(2), datepart(mm, @time))")
            pSql.AppendLine("select @day    = convert(nvarchar(2), datepart(dd, @time))")
            pSql.AppendLine("select @hour   = convert(nvarchar(2), datepart(hh, @time))")
            pSql.AppendLine("select @minute = convert(nvarchar(2), datepart(mi, @time))")
            pSql.AppendLine("select @second = convert(nvarchar(2), datepart(ss, @time))")
            pSql.AppendLine("")
            ' Pads each part to two digits. A month of 3 converts to '3' with len 1, so one '0' is
            ' prepended to give '03', while a two-digit value gets no padding. The four-digit year
            ' is left as is.
            pSql.AppendLine("select @month = replicate('0', 2 - len(@month)) + @month")
            pSql.AppendLine("select @day = replicate('0', 2 - len(@day)) + @day")
            pSql.AppendLine("select @hour = replicate('0', 2 - len(@hour)) + @hour")
            pSql.AppendLine("select @minute = replicate('0', 2 - len(@minute)) + @minute")
            pSql.AppendLine("select @second = replicate('0', 2 - len(@second)) + @second")
            pSql.AppendLine("")
            pSql.AppendLine("--the file name format is following the implementation in mdlRibbonFunctions.onBackupDb")
            ' Spaces in the database name become underscores, and the hour from datepart(hh) runs
            ' 0 to 23. For a database named "Main Data", the file name begins Main_Data_ followed
            ' by year-month-day_hour.minute.second.bak.
            pSql.AppendLine("select @filename = @path + '\' + replace(db_name(), ' ', '_') + '_' + @year + '-' + @month + '-' + @day + '_' + @hour + '.' + @minute + '.' + @second + '.bak' ")
            pSql.AppendLine("")
            pSql.AppendLine("--backup database does not accept a function as a parameter")
            pSql.AppendLine("declare  @origdbname nvarchar(2048)")
            pSql.AppendLine("select @origdbname = db_name()")
            pSql.AppendLine("backup database @origdbname to disk = @filename")

        End If
        Return pSql.ToString()
    End Function
End Class
