Public Class usptmpStatementsARAgingSummary
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpStatementsARAgingSummary", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sSql As New System.Text.StringBuilder
        ' For example, "1.0.168" and "1.0.170" pass and "1.0.167" returns an empty string. An
        ' unparsable version string throws.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.168") Then
            ' The drop runs only when the script will actually be produced.
            Me.Drop_Object()
            sSql.AppendLine("CREATE procedure [dbo].[usptmpStatementsARAgingSummary](@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @docreate bit output) as")
            sSql.AppendLine("begin try")
            sSql.AppendLine("")
            sSql.AppendLine("--Assures tmpStatementsARAgingSummary<WSX> exists and is empty.  ")
            sSql.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            sSql.AppendLine("set nocount on; ")
            sSql.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256)")
            ' For @workstation = N'A' the table becomes tmpStatementsARAgingSummaryA. A NULL
            ' workstation makes @tmpTable NULL, so object_id is NULL and the CREATE script itself
            ' ends up NULL.
            sSql.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver1', @tmpTable = N'tmpStatementsARAgingSummary' + @workstation")
            sSql.AppendLine("")
            sSql.AppendLine("if object_id(@tmpTable) is null")
            sSql.AppendLine("    select @docreate = 1")
            sSql.AppendLine("else begin")
            ' A NULL COL_LENGTH, meaning a missing column or table, is treated the same as an
            ' out-of-date layout.
            sSql.AppendLine("    select @hasfield = case when COL_LENGTH(N'dbo.' + QUOTENAME(@tmpTable), @field) IS NOT NULL then 1 else 0 end")
            sSql.AppendLine("    if IsNull(@hasfield, 0) = 1")
            sSql.AppendLine("        select @docreate = 0")
            sSql.AppendLine("    else begin")
            ' QUOTENAME wraps the derived name so the dynamic DROP names exactly one object.
            sSql.AppendLine("        select @script = N'drop table ' + QUOTENAME(@tmpTable)")
            sSql.AppendLine("        exec sp_executesql @script")
            sSql.AppendLine("        select @docreate = 1")
            sSql.AppendLine("    end")
            sSql.AppendLine("end")
            sSql.AppendLine("")
            sSql.AppendLine("if @docreate = 1")
            sSql.AppendLine("begin")
            sSql.AppendLine("    set @script = ")
            sSql.AppendLine("      N'CREATE TABLE dbo.[tmpStatementsARAgingSummary](' + @crlf")
            ' Id defaults to newid(), so inserts may omit it and still satisfy the clustered
            ' primary key.
            sSql.AppendLine("    + N'Id uniqueidentifier NOT NULL CONSTRAINT [DF_tmpStatementsARAgingSummary_Id] DEFAULT (newid()),' + @crlf")
            sSql.AppendLine("    + N'CustomerId uniqueidentifier NULL,' + @crlf")
            sSql.AppendLine("    + N'ParentId uniqueidentifier NULL,' + @crlf")
            sSql.AppendLine("    + N'CFullName nvarchar(4000) NULL,' + @crlf")
            sSql.AppendLine("    + N'CName nvarchar(255) NULL,' + @crlf")
            sSql.AppendLine("    + N'RowType nvarchar(50) NULL,' + @crlf")
            ' The five aging buckets and AmountDue are NOT NULL with a default of 0, so a row
            ' inserted without them sums as zero, not NULL.
            sSql.AppendLine("    + N'CurrentDue decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatementsARAgingSummary_CurrentDue] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'DaysPastDue1To30 decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatementsARAgingSummary_DaysPastDue1To30] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'DaysPastDue31To60 decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatementsARAgingSummary_DaysPastDue31To60] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'DaysPastDue61To90 decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatementsARAgingSummary_DaysPastDue61To90] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'DaysPastDueOver90 decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatementsARAgingSummary_DaysPastDueOver90] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'AmountDue decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatementsARAgingSummary_AmountDue] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            ' The Ver1 marker is written from @field, so a newly created table passes the presence
            ' check on the next call.
            sSql.AppendLine("    + @field + N' bit NULL,' + @crlf")
            sSql.AppendLine("    + N'CONSTRAINT [PK_tmpStatementsARAgingSummary] PRIMARY KEY CLUSTERED (Id ASC) ' + @crlf")
            sSql.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            sSql.AppendLine("    + N') ON [PRIMARY];' + @crlf")
            sSql.AppendLine("")
            ' All occurrences of the prefix are replaced, including the DF_ and PK_ constraint
            ' names. For workstation A this gives PK_tmpStatementsARAgingSummaryA, which keeps
            ' constraint names unique per table. Doubling ']' keeps the name valid inside
            ' brackets.
            sSql.AppendLine("    set @script = replace(@script, N'tmpStatementsARAgingSummary', replace(@tmpTable, N']', N']]'))")
            sSql.AppendLine("    exec sp_executesql @script")
            sSql.AppendLine("end else begin")
            ' An existing current table is emptied with a plain DELETE rather than recreated, so
            ' its structure and constraints stay as they are.
            sSql.AppendLine("    select @script = N'delete ' + QUOTENAME(@tmpTable)")
            sSql.AppendLine("    exec sp_executesql @script")
            sSql.AppendLine("end")
            sSql.AppendLine("")
            sSql.AppendLine("end try begin catch")
            sSql.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' The error is raised again with the original severity and state, and the failing line
            ' number is appended to the message.
            sSql.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sSql.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sSql.AppendLine("end catch")
        End If
        Return sSql.ToString
    End Function
End Class
