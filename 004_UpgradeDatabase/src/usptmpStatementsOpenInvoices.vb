Public Class usptmpStatementsOpenInvoices
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpStatementsOpenInvoices", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sSql As New System.Text.StringBuilder
        ' For instance "1.0.169" passes while "1.0.160" returns an empty string. A malformed
        ' version string throws.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.168") Then
            ' The drop happens only on the path that builds the script.
            Me.Drop_Object()
            sSql.AppendLine("CREATE procedure [dbo].[usptmpStatementsOpenInvoices](@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @docreate bit output) as")
            sSql.AppendLine("begin try")
            sSql.AppendLine("")
            sSql.AppendLine("--Assures tmpStatementsOpenInvoices<WSX> exists and is empty.  ")
            sSql.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            sSql.AppendLine("set nocount on; ")
            sSql.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256)")
            ' @workstation = N'B' gives tmpStatementsOpenInvoicesB. Replacing Ver1 with a new
            ' literal makes every older copy fail the marker check and be rebuilt.
            sSql.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver1', @tmpTable = N'tmpStatementsOpenInvoices' + @workstation")
            sSql.AppendLine("")
            sSql.AppendLine("if object_id(@tmpTable) is null")
            sSql.AppendLine("    select @docreate = 1")
            sSql.AppendLine("else begin")
            ' COL_LENGTH returns NULL for a missing column or table, and IsNull maps that NULL to
            ' a rebuild.
            sSql.AppendLine("    select @hasfield = case when COL_LENGTH(N'dbo.' + QUOTENAME(@tmpTable), @field) IS NOT NULL then 1 else 0 end")
            sSql.AppendLine("    if IsNull(@hasfield, 0) = 1")
            sSql.AppendLine("        select @docreate = 0")
            sSql.AppendLine("    else begin")
            ' QUOTENAME turns the derived name into one bracketed identifier for the dynamic DROP.
            sSql.AppendLine("        select @script = N'drop table ' + QUOTENAME(@tmpTable)")
            sSql.AppendLine("        exec sp_executesql @script")
            sSql.AppendLine("        select @docreate = 1")
            sSql.AppendLine("    end")
            sSql.AppendLine("end")
            sSql.AppendLine("")
            sSql.AppendLine("if @docreate = 1")
            sSql.AppendLine("begin")
            sSql.AppendLine("    set @script = ")
            sSql.AppendLine("      N'CREATE TABLE dbo.[tmpStatementsOpenInvoices](' + @crlf")
            ' Id defaults to newid(), so inserts may leave it out.
            sSql.AppendLine("    + N'Id uniqueidentifier NOT NULL CONSTRAINT [DF_tmpStatementsOpenInvoices_Id] DEFAULT (newid()),' + @crlf")
            sSql.AppendLine("    + N'CustomerId uniqueidentifier NULL,' + @crlf")
            sSql.AppendLine("    + N'ParentId uniqueidentifier NULL,' + @crlf")
            sSql.AppendLine("    + N'CFullName nvarchar(4000) NULL,' + @crlf")
            sSql.AppendLine("    + N'RowType nvarchar(50) NULL,' + @crlf")
            sSql.AppendLine("    + N'TxnType nvarchar(50) NULL,' + @crlf")
            ' TxnDate, DueDate and Aging are nullable, while OpenBalance is NOT NULL with a
            ' default of 0, so sums over open balances never meet a NULL value.
            sSql.AppendLine("    + N'TxnDate datetime NULL,' + @crlf")
            sSql.AppendLine("    + N'RefNumber nvarchar(50) NULL,' + @crlf")
            sSql.AppendLine("    + N'DueDate datetime NULL,' + @crlf")
            sSql.AppendLine("    + N'Aging int NULL,' + @crlf")
            sSql.AppendLine("    + N'OpenBalance decimal(18, 2) NOT NULL CONSTRAINT [DF_tmpStatementsOpenInvoices_OpenBalance] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            sSql.AppendLine("    + @field + N' bit NULL,' + @crlf")
            sSql.AppendLine("    + N'CONSTRAINT [PK_tmpStatementsOpenInvoices] PRIMARY KEY CLUSTERED (Id ASC) ' + @crlf")
            sSql.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            sSql.AppendLine("    + N') ON [PRIMARY];' + @crlf")
            sSql.AppendLine("")
            ' Each occurrence of the prefix is replaced, so
            ' DF_tmpStatementsOpenInvoices_OpenBalance becomes
            ' DF_tmpStatementsOpenInvoicesB_OpenBalance for workstation B and constraint names
            ' stay unique. Doubled ']' keeps the name valid inside the brackets.
            sSql.AppendLine("    set @script = replace(@script, N'tmpStatementsOpenInvoices', replace(@tmpTable, N']', N']]'))")
            sSql.AppendLine("    exec sp_executesql @script")
            sSql.AppendLine("end else begin")
            ' When the layout is current, the rows are deleted rather than the table recreated, so
            ' the caller always starts from an empty table.
            sSql.AppendLine("    select @script = N'delete ' + QUOTENAME(@tmpTable)")
            sSql.AppendLine("    exec sp_executesql @script")
            sSql.AppendLine("end")
            sSql.AppendLine("")
            sSql.AppendLine("end try begin catch")
            sSql.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' The message is raised again with ' Line n' appended, with the original severity and
            ' state kept.
            sSql.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sSql.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sSql.AppendLine("end catch")
        End If
        Return sSql.ToString
    End Function
End Class
