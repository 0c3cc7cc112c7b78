''' <summary>
''' Builds the T-SQL script for a stored procedure that syncs all rows of one dynamically named
''' table to one user, with no link-table or customer filter. Drop_Object runs before the script is
''' assembled. Inside the procedure one sp_executesql batch adds tracking rows for ids the user
''' lacks, returns rows whose RowVer differs from the tracked value, then copies the current RowVer
''' into the tracking table.
''' </summary>
Public Class uspGetUserDatabaseSetupTable
    Inherits TableBase

#Region "Constructor"

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetUserDatabaseSetupTable", pSource, pTarget)
        Me.IsProc = True
    End Sub

#End Region

#Region "Create Index - Non-Clustered"

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim _sql As New System.Text.StringBuilder

        'Drop Table/Procedure if Exists
        Drop_Object()

        _sql.AppendLine("/****** Object:  StoredProcedure " & Me.TableName & "    Script Date: " & System.DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")

        _sql.AppendLine("create procedure [dbo].[uspGetUserDatabaseSetupTable] (@uid int, @tbl nvarchar(255), @idfld nvarchar(255)) as")
        _sql.AppendLine("begin")
        _sql.AppendLine("    set nocount on;")
        _sql.AppendLine("")
        _sql.AppendLine("    declare @oltbl nvarchar(258);")
        ' For example, @tbl = tblSetup gives [offline_tblSetup]; the prefix means names over 120
        ' characters make quotename return NULL.
        _sql.AppendLine("    set @oltbl = quotename('offline_' + @tbl);")
        _sql.AppendLine("")
        _sql.AppendLine("    declare @qtbl nvarchar(258);")
        _sql.AppendLine("    declare @qidfld nvarchar(258);")
        _sql.AppendLine("    set @qtbl = quotename(@tbl);")
        _sql.AppendLine("    set @qidfld = quotename(@idfld);")
        _sql.AppendLine("")
        _sql.AppendLine("    declare @sql nvarchar(4000);")
        _sql.AppendLine("    declare @parms nvarchar(500);")
        _sql.AppendLine("")
        _sql.AppendLine("    -- insert new values into offline table")
        _sql.AppendLine("    set @sql = N'insert into ' + @oltbl + ' (OfflineUserId, ' + @qidfld + ', RowVer)")
        ' Each source id not yet tracked for this user gets a row with RowVer 0, so re-running
        ' only adds ids that appeared since the last call.
        _sql.AppendLine("    select @id, ' + @qidfld + ', 0 from ' + @qtbl + '")
        _sql.AppendLine("    where ' + @qidfld + ' not in (select ' + @qidfld + ' from ' + @oltbl + ' where OfflineUserId = @id);'")
        _sql.AppendLine("")
        _sql.AppendLine("    -- get the new and updated records to send to user")
        ' Rows just inserted at RowVer 0 are returned here, so a first call sends the whole table;
        ' the update after it makes a repeat call return only changed rows.
        _sql.AppendLine("    set @sql = @sql + N'select @tn as TableName, @fn as IdFieldName, x.* ")
        _sql.AppendLine("    from ' + @qtbl + ' as x inner join ' + @oltbl + ' as y on x.' + @qidfld + ' = y.' + @qidfld + '")
        _sql.AppendLine("    where y.OfflineUserId = @id and x.RowVer <> y.RowVer;'")
        _sql.AppendLine("")
        _sql.AppendLine("    -- update RowVer to current value to indicate it has been sent")
        _sql.AppendLine("    set @sql = @sql + N'update ' + @oltbl + ' set RowVer = x.RowVer ")
        _sql.AppendLine("    from ' + @qtbl + ' as x inner join ' + @oltbl + ' as y on x.' + @qidfld + ' = y.' + @qidfld + '")
        _sql.AppendLine("    where y.OfflineUserId = @id and x.RowVer <> y.RowVer;';")
        _sql.AppendLine("")
        _sql.AppendLine("    -- parameter list")
        _sql.AppendLine("    set @parms = N'@id int, @tn nvarchar(255), @fn nvarchar(255)';")
        _sql.AppendLine("")
        _sql.AppendLine("    -- execute the sql statement")
        ' @tn and @fn are echoed as literal columns so the caller can tell which table and key
        ' each result set belongs to.
        _sql.AppendLine("    execute sp_executesql @sql, @parms, @id=@uid, @tn=@tbl, @fn=@idfld;")
        _sql.AppendLine("")
        _sql.AppendLine("end")

        Return _sql.ToString
    End Function

#End Region

End Class
