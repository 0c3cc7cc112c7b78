''' <summary>
''' Builds the T-SQL that creates three stored procedures for per-workstation statement scratch
''' tables. Each class passes its procedure name and both databases to TableBase and flags itself as
''' a procedure. Its Create_Table_Sql calls Drop_Object and returns CREATE procedure text only when
''' the version passed is at least 1.0.161; otherwise it returns an empty string. Two procedures
''' make sure a table named from a base name plus the workstation exists with the current structure
''' and is empty, using a Ver1 marker column to choose between emptying and rebuilding it. The third
''' fills the customers table with up to five generations of the customer tree, so that table must
''' exist first.
''' </summary>
Public Class usptmpStatements
    Inherits TableBase
    ''' <summary>
    ''' Hands the procedure name and the source and target databases to TableBase, then sets IsProc
    ''' so the object is handled as a stored procedure rather than a table.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpStatements", pSource, pTarget)
        Me.IsProc = True
    End Sub
    ''' <summary>
    ''' Returns the full procedure script, or an empty string when pCheckVerision is below 1.0.161.
    ''' A string that System.Version cannot parse, such as an empty one, throws before anything is
    ''' dropped or built.
    ''' </summary>
    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        'Make the Create Table statement version agnostic for the purposes of comparing current structure to desired structure
        '   so that passing pCheckVersion allows one Create statement for all versions and we can check for specific breaks in structure by Version numbers
        Dim sb As New System.Text.StringBuilder
        Dim version_modified As String = "1.0.161"
        ' System.Version compares each component as a number, not as text. For "1.0.99", 99 is
        ' less than 161, so no script is built, although a plain string comparison would rank it
        ' higher. For "1.0.161" or "1.1.0", the script is built.
        If New System.Version(pCheckVerision) >= New System.Version(version_modified) Then
            ' Runs before the text is built because CREATE procedure errors when an object with
            ' that name already exists. On the lower-version path it is never called.
            Drop_Object()
            ' @workstation only supplies a name suffix. @tmpTable returns the bare table name the
            ' caller should use next. @docreate returns 1 when the table was built new and 0 when
            ' an existing table was emptied.
            sb.AppendLine("CREATE procedure [dbo].[usptmpStatements](@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @docreate bit output) as")
            sb.AppendLine("begin try")
            sb.AppendLine("")
            sb.AppendLine("--Assures tmpStatementsCustomers<WSX> exists and is empty.  ")
            sb.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            sb.AppendLine("set nocount on; ")
            sb.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256), @obj nvarchar(1024)")
            ' With @workstation 'WS7', @tmpTable becomes tmpStatementsWS7. @field names the marker
            ' column whose presence shows that the table has the structure below.
            sb.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver1', @tmpTable = N'tmpStatements' + @workstation")
            ' COL_LENGTH needs a schema-qualified name. QUOTENAME brackets it and doubles any ] in
            ' the workstation part, so unusual suffixes still form one identifier.
            sb.AppendLine("select @obj = N'dbo.' + QUOTENAME(@tmpTable)")
            sb.AppendLine("")
            ' A null object_id means there is nothing to inspect, so the table is simply created.
            sb.AppendLine("if object_id(@tmpTable) is null")
            sb.AppendLine("    select @docreate = 1")
            sb.AppendLine("else begin")
            ' COL_LENGTH returns NULL for a missing column. The case expression turns that into 0
            ' or 1, and sp_executesql passes it back through the @res OUTPUT parameter into
            ' @hasfield.
            sb.AppendLine("    select @script = N'select @res = case when COL_LENGTH(@obj, @col) IS NOT NULL then 1 else 0 end'")
            sb.AppendLine("    exec sp_executesql @script, N'@obj nvarchar(1024), @col nvarchar(256), @res bit OUTPUT', @obj = @obj, @col = @field, @res = @hasfield OUTPUT")
            ' IsNull makes a null result count as a missing marker. A missing marker sends the
            ' table down the drop-and-rebuild path, not the reuse path.
            sb.AppendLine("    if IsNull(@hasfield, 0) = 1")
            sb.AppendLine("        select @docreate = 0")
            sb.AppendLine("    else begin")
            ' A table without the marker has an older layout, so it is dropped and recreated. Its
            ' rows are lost, which is acceptable because the table only holds scratch data.
            sb.AppendLine("        select @script = N'drop table ' + QUOTENAME(@tmpTable)")
            sb.AppendLine("        exec sp_executesql @script")
            sb.AppendLine("        select @docreate = 1")
            sb.AppendLine("    end")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("if @docreate = 1")
            sb.AppendLine("begin")
            sb.AppendLine("    set @script = ")
            ' The name inside the brackets is a placeholder. The replace after the column list
            ' swaps it, and every constraint name containing it, for the workstation table name.
            sb.AppendLine("      N'CREATE TABLE dbo.[tmpStatements](' + @crlf")
            sb.AppendLine("    + N'Id uniqueidentifier NOT NULL CONSTRAINT [DF_tmpStatements_Id] DEFAULT (newid()),' + @crlf")
            sb.AppendLine("    + N'SortOrder int NULL,' + @crlf")
            sb.AppendLine("    + N'StatementDate datetime NULL,' + @crlf")
            sb.AppendLine("    + N'CompanyAddress nvarchar(4000) NULL,' + @crlf")
            sb.AppendLine("    + N'CustomerId uniqueidentifier NULL,' + @crlf")
            sb.AppendLine("    + N'TopCustomerId uniqueidentifier NULL,' + @crlf")
            sb.AppendLine("    + N'TopCustomerName nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CListID nvarchar(50) NULL,' + @crlf")
            sb.AppendLine("    + N'CName nvarchar(50) NULL,' + @crlf")
            sb.AppendLine("    + N'CFullName nvarchar(4000) NULL,' + @crlf")
            sb.AppendLine("    + N'DisplayName nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBAddr1 nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBAddr2 nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBAddr3 nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBAddr4 nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBCity nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBState nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBPostalCode nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'QBTransactionId uniqueidentifier NULL,' + @crlf")
            sb.AppendLine("    + N'QBTransactionLineId uniqueidentifier NULL,' + @crlf")
            sb.AppendLine("    + N'TxnType nvarchar(25) NULL,' + @crlf")
            sb.AppendLine("    + N'TimeCreated datetime NULL,' + @crlf")
            sb.AppendLine("    + N'TxnDate datetime NULL,' + @crlf")
            sb.AppendLine("    + N'DueDate datetime NULL,' + @crlf")
            sb.AppendLine("    + N'TxnDesc nvarchar(max) NULL,' + @crlf")
            sb.AppendLine("    + N'TxnAmount decimal(18, 2) NULL,' + @crlf")
            sb.AppendLine("    + N'Balance decimal(18, 2) NULL,' + @crlf")
            sb.AppendLine("    + N'TxnSortOrder int NOT NULL CONSTRAINT [DF_tmpStatements_TxnSortOrder] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'ItemSortOrder decimal(18, 1) NOT NULL CONSTRAINT [DF_tmpStatements_ItemSortOrder] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'DaysPastDue int NULL,' + @crlf")
            sb.AppendLine("    + N'CurrentDue decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatements_CurrentDue] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'DaysPastDue1To30 decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatements_DaysPastDue1To30] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'DaysPastDue31To60 decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatements_DaysPastDue31To60] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'DaysPastDue61To90 decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatements_DaysPastDue61To90] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'DaysPastDueOver90 decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatements_DaysPastDueOver90] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'AmountDue decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatements_AmountDue] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            ' The marker column is named from @field, so a table built here passes the COL_LENGTH
            ' check on the next call and is then only emptied.
            sb.AppendLine("    + @field + N' bit NULL,' + @crlf")
            sb.AppendLine("    + N'CONSTRAINT [PK_tmpStatements] PRIMARY KEY CLUSTERED (Id ASC) ' + @crlf")
            sb.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            sb.AppendLine("    + N') ON [PRIMARY];' + @crlf")
            sb.AppendLine("")
            ' Every occurrence is replaced, so DF_tmpStatements_Id becomes DF_tmpStatementsWS7_Id,
            ' keeping constraint names unique across workstations. The ] characters are doubled
            ' because the name lands inside [ ], which QUOTENAME cannot be used for here.
            sb.AppendLine("    set @script = replace(@script, N'tmpStatements', replace(@tmpTable, N']', N']]'))")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("end else begin")
            ' A table that already has the right structure is kept and only its rows are deleted,
            ' so the caller always gets an empty table.
            sb.AppendLine("    select @script = N'delete ' + QUOTENAME(@tmpTable)")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("end")
            sb.AppendLine("")
            ' Any failure, including one inside the dynamic SQL, is raised again to the caller.
            sb.AppendLine("end try begin catch")
            sb.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' The line number is appended to the message because the original context is otherwise
            ' lost. The cast to nvarchar(5) covers line numbers up to 99999.
            sb.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sb.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sb.AppendLine("end catch")
        End If
        ' Empty when the version check failed. On that path Drop_Object was not called either.
        Return sb.ToString
    End Function

End Class

Public Class usptmpStatementsCustomersGetRecord
    Inherits TableBase
    ''' <summary>
    ''' Same setup as the other classes: the name goes to TableBase and IsProc marks the object as a
    ''' stored procedure.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpStatementsCustomersGetRecord", pSource, pTarget)
        Me.IsProc = True
    End Sub
    ''' <summary>
    ''' Builds the fill procedure under the same 1.0.161 gate and Drop_Object call, returning an
    ''' empty string below that version.
    ''' </summary>
    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        'Make the Create Table statement version agnostic for the purposes of comparing current structure to desired structure
        '   so that passing pCheckVersion allows one Create statement for all versions and we can check for specific breaks in structure by Version numbers
        Dim sb As New System.Text.StringBuilder
        Dim version_modified As String = "1.0.161"
        If New System.Version(pCheckVerision) >= New System.Version(version_modified) Then
            Drop_Object()
            ' @tmpTable takes the bare name returned by usptmpStatementsCustomers. @activeonly
            ' selects whether inactive customers are included.
            sb.AppendLine("CREATE procedure [dbo].[usptmpStatementsCustomersGetRecord] (@tmpTable nvarchar(1024), @activeonly smallint)")
            sb.AppendLine("as")
            sb.AppendLine("begin try")
            sb.AppendLine("")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("    ")
            sb.AppendLine("    declare @script nvarchar(max), @crlf nvarchar(2)")
            ' The name is bracketed once here, so each later replace inserts a quoted identifier.
            ' For example, tmpStatementsCustomersWS7 becomes [tmpStatementsCustomersWS7].
            sb.AppendLine("	select @crlf = CHAR(13) + CHAR(10), @tmpTable = QUOTENAME(@tmpTable)")
            sb.AppendLine("	")
            sb.AppendLine("	set @script = ")
            ' Clears any earlier rows first. This matters because CustomerId is the table's
            ' primary key, and reinserting a customer would fail.
            sb.AppendLine("		  N'DELETE FROM tmpStatementsCustomers'")
            sb.AppendLine("")
            sb.AppendLine("	set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("    set @script = ")
            ' Round 1 loads only top-level records (RecordType 0) that are not deleted or pending,
            ' each tagged RoundNum 1 with its CName as RecordName.
            sb.AppendLine("		  N'insert into tmpStatementsCustomers ( CustomerId, ParentId, CIsActive, RoundNum, RecordName ) ' + @crlf")
            sb.AppendLine("		+ N'SELECT c.CustomerId, c.ParentId, ' + @crlf")
            sb.AppendLine("		+ N'	c.CIsActive, 1, c.CName ' + @crlf")
            sb.AppendLine("		+ N'FROM tblCustomer as c ' + @crlf")
            sb.AppendLine("		+ N'WHERE c.RecordType = 0 and c.Deleted = 0 and c.PendingForQB = 0 ' + @crlf")
            ' The @activeonly value is turned into text and spliced into the script. When it is 0,
            ' the test becomes CIsActive = CIsActive, which is true for every non-null value. For
            ' any other value, only rows with CIsActive = -1 pass.
            sb.AppendLine("		+ N'	   and c.CIsActive = (case ' + convert(nvarchar(5), @activeonly) + ' when 0 then c.CIsActive else -1 end);' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            ' Each of the four passes inserts the children of the rows added in the previous pass.
            ' Pass 1 adds round 2, and pass 4 adds round 5, so the tree is loaded at most five
            ' generations deep.
            sb.AppendLine("    declare @loop int")
            sb.AppendLine("    set @loop = 1")
            sb.AppendLine("")
            sb.AppendLine("    while @loop < 5 begin")
            sb.AppendLine("")
            sb.AppendLine("		set @script = ")
            sb.AppendLine("			N'insert into tmpStatementsCustomers ( CustomerId, ParentId, CIsActive, RoundNum, RecordName ) ' + @crlf")
            sb.AppendLine("		  + N'SELECT c.CustomerId, c.ParentId, ' + @crlf")
            ' The text ' + 1' ends up in the SQL itself, so on pass 2 the server evaluates 2 + 1
            ' and stores RoundNum 3.
            sb.AppendLine("		  + N'    c.CIsActive, ' + convert(nvarchar(5), @loop) + ' + 1, c.CName ' + @crlf")
            sb.AppendLine("		  + N'FROM tblCustomer as c LEFT JOIN vwJobTotals as v ON c.CustomerId = v.CustomerId ' + @crlf")
            ' Joining the table to itself finds the parents. The RoundNum filter below limits
            ' matches to parents from the previous pass only.
            sb.AppendLine("		  + N'    inner join tmpStatementsCustomers as t on c.ParentId = t.CustomerId ' + @crlf")
            ' Later rounds do not filter on RecordType, so children of any record type are loaded
            ' beneath their parents.
            sb.AppendLine("		  + N'WHERE c.Deleted = 0 and c.PendingForQB = 0 and t.RoundNum = ' + convert(nvarchar(5), @loop) + ' ' + @crlf")
            sb.AppendLine("		  + N'       and c.CIsActive = (case ' + convert(nvarchar(5), @activeonly) + ' when 0 then c.CIsActive else -1 end)' + @crlf")
            sb.AppendLine("		set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("		exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("        set @loop = @loop + 1")
            sb.AppendLine("        ")
            sb.AppendLine("    end;")
            sb.AppendLine("")
            ' The level updates must run in round order because each one copies values the
            ' previous update wrote into the parent rows.
            sb.AppendLine("    --Update Level1")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("		  N';WITH CTE AS ' + @crlf")
            sb.AppendLine("		+ N'( ' + @crlf")
            sb.AppendLine("		+ N'SELECT CustomerId, ParentId, ' + @crlf")
            ' Numbers siblings 1, 2, 3, … by RecordName within each ParentId. Top-level rows
            ' usually share a null ParentId, and nulls form a single partition. For example, rows
            ' named A, B and C get Level1 values 1, 2 and 3.
            sb.AppendLine("		+ N'	row_number()over(partition by ParentId order by RecordName) as x ' + @crlf")
            sb.AppendLine("		+ N'FROM tmpStatementsCustomers ' + @crlf")
            sb.AppendLine("		+ N'WHERE RoundNum = 1 ' + @crlf")
            sb.AppendLine("		+ N') ' + @crlf")
            sb.AppendLine("		+ N'UPDATE tmpStatementsCustomers ' + @crlf")
            sb.AppendLine("		+ N'SET Level1 = s.x ' + @crlf")
            sb.AppendLine("		+ N'FROM CTE AS s INNER JOIN tmpStatementsCustomers AS c ON c.CustomerId = s.CustomerId' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            ' Each child inherits its parent's Level1 and takes its own position as Level2. If
            ' parent B has Level1 2 and children X and Y, they become (2,1) and (2,2).
            sb.AppendLine("    --Update Level2")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("		  N';WITH CTE AS ' + @crlf")
            sb.AppendLine("		+ N'( ' + @crlf")
            sb.AppendLine("		+ N'SELECT CustomerId, ParentId, ' + @crlf")
            sb.AppendLine("		+ N'	row_number()over(partition by ParentId order by RecordName) as x ' + @crlf")
            sb.AppendLine("		+ N'FROM tmpStatementsCustomers ' + @crlf")
            sb.AppendLine("		+ N'WHERE RoundNum = 2 ' + @crlf")
            sb.AppendLine("		+ N') ' + @crlf")
            sb.AppendLine("		+ N'UPDATE c ' + @crlf")
            sb.AppendLine("		+ N'SET Level1 = p.Level1, Level2 = s.x ' + @crlf")
            sb.AppendLine("		+ N'FROM CTE AS s INNER JOIN tmpStatementsCustomers AS c ON c.CustomerId = s.CustomerId ' + @crlf")
            sb.AppendLine("		+ N'	LEFT JOIN tmpStatementsCustomers AS p ON s.ParentId = p.CustomerId' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("    --Update Level3")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("		  N';WITH CTE AS ' + @crlf")
            sb.AppendLine("		+ N'( ' + @crlf")
            sb.AppendLine("		+ N'SELECT CustomerId, ParentId, ' + @crlf")
            sb.AppendLine("		+ N'	row_number()over(partition by ParentId order by RecordName) as x ' + @crlf")
            sb.AppendLine("		+ N'FROM tmpStatementsCustomers ' + @crlf")
            sb.AppendLine("		+ N'WHERE RoundNum = 3 ' + @crlf")
            sb.AppendLine("		+ N') ' + @crlf")
            sb.AppendLine("		+ N'UPDATE c ' + @crlf")
            ' Copies the parent's first two levels and adds the child's own position. A round-3
            ' row under (2,1) becomes (2,1,n).
            sb.AppendLine("		+ N'SET Level1 = p.Level1, Level2 = p.Level2, Level3 = s.x ' + @crlf")
            sb.AppendLine("		+ N'FROM CTE AS s INNER JOIN tmpStatementsCustomers AS c ON c.CustomerId = s.CustomerId ' + @crlf")
            sb.AppendLine("		+ N'	LEFT JOIN tmpStatementsCustomers AS p ON s.ParentId = p.CustomerId' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("    --Update Level4")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("		  N';WITH CTE AS ' + @crlf")
            sb.AppendLine("		+ N'( ' + @crlf")
            sb.AppendLine("		+ N'SELECT CustomerId, ParentId, ' + @crlf")
            sb.AppendLine("		+ N'	row_number()over(partition by ParentId order by RecordName) as x ' + @crlf")
            sb.AppendLine("		+ N'FROM tmpStatementsCustomers ' + @crlf")
            sb.AppendLine("		+ N'WHERE RoundNum = 4 ' + @crlf")
            sb.AppendLine("		+ N') ' + @crlf")
            sb.AppendLine("		+ N'UPDATE c ' + @crlf")
            ' Same pattern one generation deeper. Levels a row never reaches keep their default of
            ' 0, so the path read left to right can be used for sorting.
            sb.AppendLine("		+ N'SET Level1 = p.Level1, Level2 = p.Level2, Level3 = p.Level3, Level4 = s.x ' + @crlf")
            sb.AppendLine("		+ N'FROM CTE AS s INNER JOIN tmpStatementsCustomers AS c ON c.CustomerId = s.CustomerId ' + @crlf")
            sb.AppendLine("		+ N'	LEFT JOIN tmpStatementsCustomers AS p ON s.ParentId = p.CustomerId ' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("    --Update Level5")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("		  N';WITH CTE AS ' + @crlf")
            sb.AppendLine("		+ N'( ' + @crlf")
            sb.AppendLine("		+ N'SELECT CustomerId, ParentId, ' + @crlf")
            sb.AppendLine("		+ N'	row_number()over(partition by ParentId order by RecordName) as x ' + @crlf")
            sb.AppendLine("		+ N'FROM tmpStatementsCustomers ' + @crlf")
            sb.AppendLine("		+ N'WHERE RoundNum = 5 ' + @crlf")
            sb.AppendLine("		+ N') ' + @crlf")
            sb.AppendLine("		+ N'UPDATE c ' + @crlf")
            ' The last generation loaded takes all four of its parent's levels and sets Level5
            ' from its own sibling position.
            sb.AppendLine("		+ N'SET Level1 = p.Level1, Level2 = p.Level2, Level3 = p.Level3, Level4 = p.Level4, Level5 = s.x ' + @crlf")
            sb.AppendLine("		+ N'FROM CTE AS s INNER JOIN tmpStatementsCustomers AS c ON c.CustomerId = s.CustomerId ' + @crlf")
            sb.AppendLine("		+ N'	LEFT JOIN tmpStatementsCustomers AS p ON s.ParentId = p.CustomerId ' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            ' After the tree is built, copies contact, balance and address details from
            ' tblCustomer onto every row loaded in any round.
            sb.AppendLine("	set @script = ")
            sb.AppendLine("		  N'update t ' + @crlf")
            sb.AppendLine("		+ N'set CFullName = c.CFullName, CTypeRef = c.CTypeRef, COpenBalance = c.COpenBalance, ' + @crlf")
            sb.AppendLine("		+ N'	CPreferredSendMethod = c.CPreferredSendMethod, CEMail = c.CEMail, ' + @crlf")
            sb.AppendLine("		+ N'    CBAddr1 = c.CBAddr1, CBAddr2 = c.CBAddr2, CBAddr3 = c.CBAddr3, CBAddr4 = c.CBAddr4, ' + @crlf")
            sb.AppendLine("		+ N'    CBCity = c.CBCity, CBState = c.CBState, CBPostalCode = c.CBPostalCode, ' + @crlf")
            sb.AppendLine("		+ N'    RecordType = c.RecordType, ' + @crlf")
            ' Quotes are doubled because this text sits inside an N'' literal in the procedure.
            ' RecordType values 0, 1 and 2 map to names, and any other value becomes Undefined.
            sb.AppendLine("		+ N'    RecordTypeText = case when c.RecordType = 0 then ''Customer'' ' + @crlf")
            sb.AppendLine("		+ N'						  when c.RecordType = 1 then ''Location'' ' + @crlf")
            sb.AppendLine("		+ N'						  when c.RecordType = 2 then ''Job'' ' + @crlf")
            sb.AppendLine("		+ N'						  else ' + @crlf")
            sb.AppendLine("		+ N'						  ''Undefined'' ' + @crlf")
            sb.AppendLine("		+ N'					 end ' + @crlf")
            sb.AppendLine("		+ N'from tmpStatementsCustomers as t inner join tblCustomer as c on t.CustomerId = c.CustomerId' + @crlf")
            sb.AppendLine("")
            sb.AppendLine("	set @script = replace(@script, N'tmpStatementsCustomers', @tmpTable)")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            ' Rethrows the failure with its severity and state, adding the line number as the
            ' other procedures do.
            sb.AppendLine("end try begin catch")
            sb.AppendLine("	declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            sb.AppendLine("	select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sb.AppendLine("	raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sb.AppendLine("end catch")
        End If
        ' Empty when the version check failed, otherwise the complete CREATE procedure text.
        Return sb.ToString
    End Function

End Class

Public Class usptmpStatementsCustomers
    Inherits TableBase
    ''' <summary>
    ''' Hands the procedure name and both databases to TableBase and marks the object as a
    ''' procedure.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpStatementsCustomers", pSource, pTarget)
        Me.IsProc = True
    End Sub
    ''' <summary>
    ''' Same structure as the statements table builder, but for the customer tree table. It returns
    ''' an empty string below 1.0.161.
    ''' </summary>
    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        'Make the Create Table statement version agnostic for the purposes of comparing current structure to desired structure
        '   so that passing pCheckVersion allows one Create statement for all versions and we can check for specific breaks in structure by Version numbers
        Dim sb As New System.Text.StringBuilder
        Dim version_modified As String = "1.0.161"
        If New System.Version(pCheckVerision) >= New System.Version(version_modified) Then
            Drop_Object()
            sb.AppendLine("CREATE procedure [dbo].[usptmpStatementsCustomers](@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @docreate bit output) as")
            sb.AppendLine("begin try")
            sb.AppendLine("")
            sb.AppendLine("--Assures tmpStatementsCustomers<WSX> exists and is empty.  ")
            sb.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            sb.AppendLine("set nocount on; ")
            sb.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256), @obj nvarchar(1024)")
            ' With @workstation 'WS7', the name becomes tmpStatementsCustomersWS7. This is the
            ' bare name the fill procedure later brackets itself.
            sb.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver1', @tmpTable = N'tmpStatementsCustomers' + @workstation")
            sb.AppendLine("select @obj = N'dbo.' + QUOTENAME(@tmpTable)")
            sb.AppendLine("")
            sb.AppendLine("if object_id(@tmpTable) is null")
            sb.AppendLine("    select @docreate = 1")
            sb.AppendLine("else begin")
            sb.AppendLine("    select @script = N'select @res = case when COL_LENGTH(@obj, @col) IS NOT NULL then 1 else 0 end'")
            ' Checks for the marker column through sp_executesql's OUTPUT parameter. A null or 0
            ' result leads to a drop and rebuild.
            sb.AppendLine("    exec sp_executesql @script, N'@obj nvarchar(1024), @col nvarchar(256), @res bit OUTPUT', @obj = @obj, @col = @field, @res = @hasfield OUTPUT")
            sb.AppendLine("    if IsNull(@hasfield, 0) = 1")
            sb.AppendLine("        select @docreate = 0")
            sb.AppendLine("    else begin")
            ' Only a table that lacks the marker is dropped. Raising the marker from Ver1 forces
            ' every workstation table to be rebuilt on its next call.
            sb.AppendLine("        select @script = N'drop table ' + QUOTENAME(@tmpTable)")
            sb.AppendLine("        exec sp_executesql @script")
            sb.AppendLine("        select @docreate = 1")
            sb.AppendLine("    end")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("if @docreate = 1")
            sb.AppendLine("begin")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("      N'CREATE TABLE dbo.[tmpStatementsCustomers](' + @crlf")
            ' CustomerId is the clustered primary key, so each customer can appear only once per
            ' workstation table. The fill procedure empties the table before loading it for this
            ' reason.
            sb.AppendLine("    + N'CustomerId uniqueidentifier NOT NULL,' + @crlf")
            sb.AppendLine("    + N'ParentId uniqueidentifier NULL,' + @crlf")
            sb.AppendLine("    + N'CIsActive smallint NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_CIsActive] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'RoundNum int NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_RoundNum] DEFAULT (0),' + @crlf")
            ' The five Level columns default to 0. Rows that sit higher in the tree keep 0 in
            ' their deeper levels after the fill procedure's updates.
            sb.AppendLine("    + N'Level1 int NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_Level1] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'Level2 int NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_Level2] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'Level3 int NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_Level3] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'Level4 int NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_Level4] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'Level5 int NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_Level5] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'RecordName nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CFullName nvarchar(4000) NULL,' + @crlf")
            sb.AppendLine("    + N'CTypeRef nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'COpenBalance decimal(18, 4) NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_COpenBalance] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'CPreferredSendMethod nvarchar(6) NULL,' + @crlf")
            sb.AppendLine("    + N'CEMail nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBAddr1 nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBAddr2 nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBAddr3 nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBAddr4 nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBCity nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBState nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'CBPostalCode nvarchar(30) NULL,' + @crlf")
            sb.AppendLine("    + N'RecordType tinyint NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_RecordType] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'RecordTypeText nvarchar(25) NULL,' + @crlf")
            sb.AppendLine("    + N'[Include] smallint NOT NULL CONSTRAINT [DF_tmpStatementsCustomers_Include] DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            ' The marker column is added under the name held in @field, matching what COL_LENGTH
            ' checks for.
            sb.AppendLine("    + @field + N' bit NULL,' + @crlf")
            sb.AppendLine("    + N'CONSTRAINT [PK_tmpStatementsCustomers] PRIMARY KEY CLUSTERED (CustomerId ASC) ' + @crlf")
            sb.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            sb.AppendLine("    + N') ON [PRIMARY];' + @crlf")
            sb.AppendLine("")
            ' The replace renames both the table and every DF_ and PK_ constraint for this
            ' workstation. Doubling ] keeps the bracketed name valid.
            sb.AppendLine("    set @script = replace(@script, N'tmpStatementsCustomers', replace(@tmpTable, N']', N']]'))")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("end else begin")
            ' A table with the current structure is only emptied, so it returns with @docreate 0.
            sb.AppendLine("    select @script = N'delete ' + QUOTENAME(@tmpTable)")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("end try begin catch")
            ' Rethrows any failure with the error line appended, using the original severity and
            ' state.
            sb.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            sb.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sb.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sb.AppendLine("end catch")
        End If
        ' Empty when the version is below 1.0.161, otherwise the procedure script.
        Return sb.ToString
    End Function

End Class
