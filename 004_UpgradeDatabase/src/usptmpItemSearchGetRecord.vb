''' <summary>
''' Builds the script for a stored procedure that refreshes a caller-named item search table and
''' resets its per-search columns. Create_Table_Sql drops the existing procedure and returns the
''' script only when the checked version is at least 1.0.191. The script quotes the supplied table
''' name and rebuilds the rows from tblItemList and tblQBNames when the table is empty or older than
''' the last list sync. It then clears Selected and Site, and for job or group searches fills Site
''' from the customer's scheduled user. Every statement against the table is dynamic SQL whose
''' placeholder name is swapped for the quoted one.
''' </summary>
Public Class usptmpItemSearchGetRecord
    Inherits TableBase

    ''' <summary>
    ''' Passes the procedure name and both databases to the base class, then flags the object as a
    ''' procedure.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpItemSearchGetRecord", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        ' Below 1.0.191, compared numerically by Version, nothing is dropped or appended.
        If New Version(pCheckVerision) >= New Version("1.0.191") Then
            Drop_Object()
            ' @customerid defaults to null, and it is only read for JobItem and Group searches.
            sb.AppendLine("CREATE procedure [dbo].[usptmpItemSearchGetRecord](@tmpTable nvarchar(1024), @searchType nvarchar(50), @customerid uniqueidentifier = null) as")
            sb.AppendLine("begin try")
            sb.AppendLine("")
            sb.AppendLine("set nocount on; ")
            sb.AppendLine("declare @script nvarchar(max), @param nvarchar(255), @crlf nvarchar(2)")
            sb.AppendLine("declare @qblistslastsynced datetime")
            sb.AppendLine("declare @itemsearchtimestamp datetime")
            sb.AppendLine("declare @qbadvancedinventory smallint")
            sb.AppendLine("declare @qbmode smallint")
            sb.AppendLine("declare @usersite nvarchar(50)")
            sb.AppendLine("declare @tbl nvarchar(max)")
            sb.AppendLine("")
            sb.AppendLine("select @crlf = CHAR(13) + CHAR(10)")
            sb.AppendLine("")
            sb.AppendLine("--Quote each part of the table name so it is used only as an object name.")
            ' Each part is quoted separately and rebuilt right to left: 'db.dbo.tmpX' becomes
            ' [db].[dbo].[tmpX], and 'db..tmpX' keeps its empty schema as [db]..[tmpX]. A name
            ' parsename cannot split, such as one with five parts, gives null and raises the
            ' error, which the catch block re-raises.
            sb.AppendLine("set @tbl = quotename(parsename(@tmpTable, 1))")
            sb.AppendLine("if @tbl is null raiserror(N'Invalid table name.', 16, 1)")
            sb.AppendLine("if coalesce(parsename(@tmpTable, 2), parsename(@tmpTable, 3), parsename(@tmpTable, 4)) is not null set @tbl = coalesce(quotename(parsename(@tmpTable, 2)), N'') + N'.' + @tbl")
            sb.AppendLine("if coalesce(parsename(@tmpTable, 3), parsename(@tmpTable, 4)) is not null set @tbl = coalesce(quotename(parsename(@tmpTable, 3)), N'') + N'.' + @tbl")
            sb.AppendLine("if parsename(@tmpTable, 4) is not null set @tbl = quotename(parsename(@tmpTable, 4)) + N'.' + @tbl")
            sb.AppendLine("")
            sb.AppendLine("select top 1 @qblistslastsynced = QBListsLastSynced from USysInfo")
            sb.AppendLine("")
            sb.AppendLine("set @script = ")
            sb.AppendLine("      N'select top 1 @timestamp = ItemSearchTimestamp from tmpItemSearch order by ItemSearchTimestamp' + @crlf")
            sb.AppendLine("set @param = N'@timestamp datetime output'")
            sb.AppendLine("")
            ' Every script is written against the placeholder tmpItemSearch and then has that text
            ' replaced by the quoted name, so the replacement must follow each assignment of
            ' @script.
            sb.AppendLine("set @script = replace(@script, N'tmpItemSearch', @tbl)")
            ' Ordering ascending makes the output the oldest row's timestamp, and an empty table
            ' leaves @itemsearchtimestamp null.
            sb.AppendLine("exec sp_executesql @script, @param, @timestamp = @itemsearchtimestamp output")
            sb.AppendLine("")
            sb.AppendLine("--When item search timestamp is less than the qb list last synced date and time, reinsert item search records.")
            ' For example, lists synced at 10:00 with the oldest row stamped 09:00 trigger a
            ' rebuild, while an oldest row stamped 11:00 keeps the existing rows.
            sb.AppendLine("if @qblistslastsynced is null or @itemsearchtimestamp is null or @qblistslastsynced > @itemsearchtimestamp")
            sb.AppendLine("begin")
            sb.AppendLine("    set @script = ")
            ' All rows are removed before the three inserts below, so afterwards the table holds
            ' only rows from this rebuild.
            sb.AppendLine("          N'DELETE tmpItemSearch' + @crlf")
            sb.AppendLine("")
            sb.AppendLine("    set @script = replace(@script, N'tmpItemSearch', @tbl)")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("    --Insert all items except for group items")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("          N'INSERT INTO tmpItemSearch' + @crlf")
            sb.AppendLine("        + N'  (Id, FullName, [Name], [Desc], Price, TableName, ListType, [Type], ManufacturerPartNumber, PreferredVendor)' + @crlf")
            sb.AppendLine("    set @script = @script + ")
            ' Doubled quotes inside the N'' literal become single quotes in the generated SQL, so
            ' TableName receives the text tblItemList, which marks where each row came from.
            sb.AppendLine("          N'SELECT Id, FullName, dbo.fnIndentChildName(FullName), [Desc], Price, ''tblItemList'', ListType, dbo.fnItemTypeToString(ListType) AS [Type], ManufacturerPartNumber, PreferredVendor ' + @crlf")
            sb.AppendLine("    set @script = @script + ")
            sb.AppendLine("          N'FROM tblItemList ' + @crlf")
            sb.AppendLine("        + N'WHERE ListType <> 4' + @crlf")
            sb.AppendLine("")
            sb.AppendLine("    set @script = replace(@script, N'tmpItemSearch', @tbl)")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("    --Insert group items")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("          N'INSERT INTO tmpItemSearch' + @crlf")
            sb.AppendLine("        + N'  (Id, FullName, [Name], [Desc], Price, TableName, ListType, [Type])' + @crlf")
            sb.AppendLine("    set @script = @script + ")
            sb.AppendLine("          N'SELECT Id, FullName, FullName, [Desc], Price, ''tblItemList'', ListType, dbo.fnItemTypeToString(ListType) AS [Type] ' + @crlf")
            sb.AppendLine("    set @script = @script + ")
            sb.AppendLine("          N'FROM tblItemList ' + @crlf")
            ' Group items (type 4) skip the indented name and the part and vendor columns, and
            ' only rows with GroupItemOrder = 1 are taken.
            sb.AppendLine("        + N'WHERE ListType = 4 AND GroupItemOrder = 1 ' + @crlf")
            sb.AppendLine("")
            sb.AppendLine("    set @script = replace(@script, N'tmpItemSearch', @tbl)")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("    --Insert vendor")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("          N'INSERT INTO tmpItemSearch' + @crlf")
            sb.AppendLine("        + N'  (Id, FullName, [Name], [Desc], Price, TableName, ListType, [Type])' + @crlf")
            sb.AppendLine("    set @script = @script + ")
            ' Vendors get an empty description, a zero price and the literal type Vendor, and
            ' their NameType fills ListType.
            sb.AppendLine("          N'SELECT Id, QBName, QBName, '''' AS Description, 0 AS Price, ''tblQBNames'', NameType, ''Vendor'' AS [Type] ' + @crlf")
            sb.AppendLine("    set @script = @script + ")
            sb.AppendLine("          N'FROM tblQBNames ' + @crlf")
            sb.AppendLine("        + N'WHERE NameType = 1 ' + @crlf")
            sb.AppendLine("")
            sb.AppendLine("    set @script = replace(@script, N'tmpItemSearch', @tbl)")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("--Reset selected field")
            ' These resets run on every call, rebuilt or not, so rows left with Selected = -1 by
            ' an earlier search start at 0.
            sb.AppendLine("set @script = N'UPDATE tmpItemSearch SET Selected = 0 WHERE Selected = -1'")
            sb.AppendLine("")
            sb.AppendLine("set @script = replace(@script, N'tmpItemSearch', @tbl)")
            sb.AppendLine("exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("--Reset site field")
            ' Site is cleared for all rows, so only the job or group branch below can leave a
            ' value in it.
            sb.AppendLine("set @script = N'UPDATE tmpItemSearch SET Site = Null WHERE Site is not null'")
            sb.AppendLine("")
            sb.AppendLine("set @script = replace(@script, N'tmpItemSearch', @tbl)")
            sb.AppendLine("exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("--Default site from user inventory site default when searching by job item or group item")
            ' Any other @searchType, or a null one, skips this branch and leaves Site null
            ' everywhere.
            sb.AppendLine("if @searchType = 'JobItem' or @searchType = 'Group' ")
            sb.AppendLine("begin")
            sb.AppendLine("    select top 1 @qbadvancedinventory = QBAdvancedInventory from tblSetup")
            sb.AppendLine("    select top 1 @qbmode = qb_mode from USysInfo")
            sb.AppendLine("")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("          N'select @site = QBInventorySite from tblCustomer as c left join tblUser as u on c.SchedUserId = u.UserId where c.CustomerId = @custid'")
            sb.AppendLine("    set @param = N'@custid uniqueidentifier, @site nvarchar(50) output'")
            ' The left join keeps the customer row when it has no scheduled user, which gives a
            ' null site. A null or unknown @customerid matches no row and leaves @usersite null.
            sb.AppendLine("    exec sp_executesql @script, @param, @custid = @customerid, @site = @usersite output")
            sb.AppendLine("")
            sb.AppendLine("    --Inventory, inventory assembly and group item should defaulted with the user inventory site")
            ' Null and empty sites are treated alike, and both skip the update.
            sb.AppendLine("    if coalesce(@usersite, '') <> '' ")
            sb.AppendLine("    begin")
            sb.AppendLine("        set @script = ")
            ' Only tblItemList rows of list types 1, 6 and 4 get the site, so vendor rows and
            ' other item types keep Site null.
            sb.AppendLine("              N'update tmpItemSearch set Site = @site where TableName = ''tblItemList'' and (ListType = 1 or ListType = 6 or ListType = 4)'")
            sb.AppendLine("        set @param = N'@site nvarchar(50)'")
            sb.AppendLine("        set @script = replace(@script, N'tmpItemSearch', @tbl)")
            sb.AppendLine("        exec sp_executesql @script, @param, @site = @usersite")
            sb.AppendLine("    end ")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("end try begin catch")
            sb.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            sb.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sb.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sb.AppendLine("end catch")
        End If

        Return sb.ToString

    End Function
End Class
