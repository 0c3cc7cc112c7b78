''' <summary>
''' Builds the T-SQL script for a stored procedure that syncs one dynamically named table to one
''' user, limited to rows reachable through a link table to that user's customers in
''' offline_tblCustomer. Drop_Object runs before the script text is assembled, and the returned
''' string is a header comment followed by the create statement. The procedure queues unseen row ids
''' in the matching offline_ table, returns rows whose RowVer changed, then stores the sent RowVer.
''' </summary>
Public Class uspGetUserDatabaseJobTable2
    Inherits TableBase

#Region "Constructor"

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetUserDatabaseJobTable2", pSource, pTarget)
        Me.IsProc = True
    End Sub

#End Region

#Region "Create Index - Non-Clustered"

    ''' <summary>
    ''' pCheckVerision only reaches the header comment; the rest of the procedure text is fixed.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim _sql As New System.Text.StringBuilder

        'Drop Table/Procedure if Exists
        Drop_Object()

        _sql.AppendLine("/****** Object:  StoredProcedure " & Me.TableName & "    Script Date: " & System.DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")

        _sql.AppendLine("create procedure [dbo].[uspGetUserDatabaseJobTable2] (@uid int, @tbl nvarchar(255), @idfld nvarchar(255), @lnktbl nvarchar(255), @lnkfld nvarchar(255), @fkfld nvarchar(255)) as")
        _sql.AppendLine("begin")
        _sql.AppendLine("    set nocount on;")
        _sql.AppendLine("")
        _sql.AppendLine("    declare @oltbl nvarchar(258);")
        ' The tracking table is the source name with an offline_ prefix, e.g. tblJob gives
        ' [offline_tblJob]; quotename returns NULL for input over 128 characters, which makes the
        ' concatenated @sql NULL.
        _sql.AppendLine("    set @oltbl = quotename('offline_' + @tbl);")
        _sql.AppendLine("")
        _sql.AppendLine("    declare @qtbl nvarchar(258);")
        _sql.AppendLine("    declare @qidfld nvarchar(258);")
        _sql.AppendLine("    declare @qlnktbl nvarchar(258);")
        _sql.AppendLine("    declare @qlnkfld nvarchar(258);")
        _sql.AppendLine("    declare @qfkfld nvarchar(258);")
        _sql.AppendLine("    set @qtbl = quotename(@tbl);")
        _sql.AppendLine("    set @qidfld = quotename(@idfld);")
        _sql.AppendLine("    set @qlnktbl = quotename(@lnktbl);")
        _sql.AppendLine("    set @qlnkfld = quotename(@lnkfld);")
        _sql.AppendLine("    set @qfkfld = quotename(@fkfld);")
        _sql.AppendLine("")
        _sql.AppendLine("    declare @sql nvarchar(4000);")
        _sql.AppendLine("    declare @parms nvarchar(500);")
        _sql.AppendLine("")
        _sql.AppendLine("    -- insert new values into offline table")
        _sql.AppendLine("    set @sql = N'insert into ' + @oltbl + ' (OfflineUserId, ' + @qidfld + ', RowVer)")
        _sql.AppendLine("    select @id, x.' + @qidfld + ', 0 ")
        ' Joins the source table to the link table on the foreign key, then to the user's rows in
        ' offline_tblCustomer, so only rows tied to that user's customers are queued.
        _sql.AppendLine("    from ' + @qtbl + ' as x inner join ' + @qlnktbl + ' as z on x.' + @qfkfld + ' = z.' + @qlnkfld + '")
        _sql.AppendLine("    inner join offline_tblCustomer as y on z.CustomerId = y.CustomerId and y.OfflineUserId = @id")
        _sql.AppendLine("    where x.' + @qidfld + ' not in (select ' + @qidfld + ' from ' + @oltbl + ' where OfflineUserId = @id);'")
        _sql.AppendLine("")
        _sql.AppendLine("    -- get the new and updated records to send to user")
        ' New tracking rows start at RowVer 0, so they are returned here unless the source RowVer
        ' is also 0; this select must run before the update below or no rows would differ.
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
        ' Identifiers are quoted and concatenated, while the user id, table name and id field name
        ' go in as parameters and come back as the TableName and IdFieldName columns.
        _sql.AppendLine("    execute sp_executesql @sql, @parms, @id=@uid, @tn=@tbl, @fn=@idfld;")
        _sql.AppendLine("")
        _sql.AppendLine("end")

        Return _sql.ToString
    End Function

#End Region

End Class
