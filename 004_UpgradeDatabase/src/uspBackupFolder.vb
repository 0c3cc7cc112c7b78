''' <summary>
''' Generates the create script for a parameterless stored procedure that returns the server's host
''' name and the instance's default backup folder, read from the registry. There is no version
''' check, so Create_Table_Sql always calls Drop_Object and returns the full script.
''' </summary>
Public Class uspBackupFolder
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspBackupFolder", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim createSQL As New System.Text.StringBuilder

        Drop_Object()

        createSQL.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
        createSQL.AppendLine("CREATE PROCEDURE dbo.uspBackupFolder")
        createSQL.AppendLine("AS")
        createSQL.AppendLine("BEGIN")
        createSQL.AppendLine("")
        createSQL.AppendLine("    SET NOCOUNT ON;")
        createSQL.AppendLine("")
        createSQL.AppendLine("    -- get the instance name")
        createSQL.AppendLine("    declare @instName nvarchar(255)")
        createSQL.AppendLine("    declare @serverName nvarchar(255)")
        createSQL.AppendLine("    declare @pos int")
        ' For 'HOST\SQLEXPRESS', @pos is 5. substring(..., 0, 5) yields 'HOST', because position 0
        ' counts toward the length, and the instance becomes 'SQLEXPRESS' (up to 50 characters).
        createSQL.AppendLine("    set @pos = charindex('\',@@servername)")
        createSQL.AppendLine("    if(@pos > 0)")
        createSQL.AppendLine("        select @serverName = substring(@@servername, 0, @pos), @instName = substring(@@servername, @pos + 1 ,50)")
        createSQL.AppendLine("    else")
        ' A server name without a backslash is a default instance, whose registered instance name
        ' is MSSQLSERVER.
        createSQL.AppendLine("    select @serverName = @@servername, @instName = 'MSSQLSERVER'")
        createSQL.AppendLine("")
        createSQL.AppendLine("    -- get the instance number")
        createSQL.AppendLine("    declare @instNumber nvarchar(255)")
        ' The first registry read maps the instance name to its instance id. That id names the
        ' registry branch holding the instance's settings.
        createSQL.AppendLine("    exec master..xp_regread @rootkey='HKEY_LOCAL_MACHINE',")
        createSQL.AppendLine("        @key='SOFTWARE\Microsoft\Microsoft SQL Server\Instance Names\SQL',")
        createSQL.AppendLine("        @value_name=@instName,")
        createSQL.AppendLine("        @instNumber=@instNumber output")
        createSQL.AppendLine("")
        createSQL.AppendLine("    -- get the backup directory")
        createSQL.AppendLine("    declare @backupDirectory nvarchar(255)")
        createSQL.AppendLine("    declare @keyName nvarchar(512)")
        ' If @instNumber is null, default null concatenation makes @keyName null as well.
        createSQL.AppendLine("    select @keyName = 'SOFTWARE\Microsoft\Microsoft SQL Server\' + @instNumber + '\MSSQLServer'")
        createSQL.AppendLine("")
        createSQL.AppendLine("    exec master..xp_regread @rootkey='HKEY_LOCAL_MACHINE',")
        createSQL.AppendLine("        @key=@keyName,")
        createSQL.AppendLine("        @value_name='BackupDirectory',")
        createSQL.AppendLine("        @backupDirectory=@backupDirectory OUTPUT")
        createSQL.AppendLine("")
        createSQL.AppendLine("    -- return the server name and backup folder")
        ' The result is a single row with two columns.
        createSQL.AppendLine("    select @serverName as ServerName, @backupDirectory as BackupFolder")
        createSQL.AppendLine("")
        createSQL.AppendLine("END")
        Return createSQL.ToString()
    End Function
End Class
