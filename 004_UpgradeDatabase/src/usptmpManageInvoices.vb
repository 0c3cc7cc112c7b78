Public Class usptmpManageInvoices
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpManageInvoices", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder()
        ' Shares the 1.0.190 gate with usptmpManageInvoicesGetRecord, which fills the table this
        ' procedure prepares.
        If New Version(pCheckVerision) >= New Version("1.0.190") Then
            Drop_Object()
            sb.AppendLine("CREATE procedure [dbo].[usptmpManageInvoices](@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @docreate bit output) as")
            sb.AppendLine("begin try")
            sb.AppendLine("")
            sb.AppendLine("--Assures tmpManageInvoices<WSX> exists and is empty.  ")
            sb.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            sb.AppendLine("set nocount on; ")
            sb.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256)")
            ' For @workstation 'WS1' the table is tmpManageInvoicesWS1, and quotename turns it
            ' into [tmpManageInvoicesWS1] wherever it is spliced into dynamic SQL.
            sb.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver2', @tmpTable = N'tmpManageInvoices' + @workstation")
            sb.AppendLine("")
            ' A table that does not exist goes straight to creation, with no drop.
            sb.AppendLine("if object_id(quotename(@tmpTable)) is null")
            sb.AppendLine("    select @docreate = 1")
            sb.AppendLine("else begin")
            ' COL_LENGTH returns null for an absent column, so @hasfield is 1 only when the marker
            ' column exists.
            sb.AppendLine("    select @hasfield = case when COL_LENGTH(N'dbo.' + quotename(@tmpTable), @field) IS NOT NULL then 1 else 0 end")
            sb.AppendLine("    if IsNull(@hasfield, 0) = 1")
            sb.AppendLine("        select @docreate = 0")
            sb.AppendLine("    else begin")
            ' A table without the marker column has an older layout, so it is dropped and then
            ' rebuilt by the create branch below.
            sb.AppendLine("        select @script = N'drop table ' + quotename(@tmpTable)")
            sb.AppendLine("        exec sp_executesql @script")
            sb.AppendLine("        select @docreate = 1")
            sb.AppendLine("    end")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("if @docreate = 1")
            sb.AppendLine("begin")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("      N'CREATE TABLE dbo.' + quotename(@tmpTable) + N'(' + @crlf")
            sb.AppendLine("    + N'RecordId uniqueidentifier NOT NULL,' + @crlf")
            sb.AppendLine("    + N'TableName nvarchar(50) NULL,' + @crlf")
            sb.AppendLine("    + N'CustomerId uniqueidentifier NOT NULL,' + @crlf")
            sb.AppendLine("    + N'CFullName nvarchar(4000) NULL,' + @crlf")
            sb.AppendLine("    + N'CEMail nvarchar(255) NULL,' + @crlf")
            sb.AppendLine("    + N'TxnId nvarchar(50) NULL,' + @crlf")
            sb.AppendLine("    + N'TxnType nvarchar(50) NULL,' + @crlf")
            sb.AppendLine("    + N'TxnNumber nvarchar(50) NULL,' + @crlf")
            sb.AppendLine("    + N'TxnDate datetime NULL,' + @crlf")
            sb.AppendLine("    + N'TxnDueDate datetime NULL,' + @crlf")
            sb.AppendLine("    + N'TxnTotal decimal(18,4) NULL,' + @crlf")
            sb.AppendLine("    + N'TxnBalanceRemaining decimal(18,4) NULL,' + @crlf")
            ' Default and primary-key constraint names include the table name, for example
            ' DF_tmpManageInvoicesWS1_TxnIsPending. Constraint names must be unique within a
            ' schema, so each workstation's table needs its own.
            sb.AppendLine("    + N'TxnIsPending smallint NOT NULL CONSTRAINT ' + quotename(N'DF_' + @tmpTable + N'_TxnIsPending') + N' DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'TxnNotFound smallint NOT NULL CONSTRAINT ' + quotename(N'DF_' + @tmpTable + N'_TxnNotFound') + N' DEFAULT (0),' + @crlf")
            sb.AppendLine("    + N'Aging int NULL,' + @crlf")
            sb.AppendLine("    + N'[Include] smallint NOT NULL CONSTRAINT ' + quotename(N'DF_' + @tmpTable + N'_Include') + N' DEFAULT (0),' + @crlf")
            ' RowVer is a timestamp (rowversion) column that SQL Server fills automatically on
            ' every insert and update.
            sb.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            ' The marker column takes its name from @field, so changing @field causes each
            ' existing workstation table to be dropped and recreated once, on its next call.
            sb.AppendLine("    + @field + N' bit NULL,' + @crlf")
            sb.AppendLine("    + N'CONSTRAINT ' + quotename(N'PK_' + @tmpTable) + N' PRIMARY KEY CLUSTERED (RecordId ASC) ' + @crlf")
            sb.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            sb.AppendLine("    + N') ON [PRIMARY];' + @crlf")
            sb.AppendLine("")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("end else begin")
            ' A table already in the current layout is emptied rather than dropped, and @docreate
            ' stays 0 so the caller knows it was reused.
            sb.AppendLine("    select @script = N'delete ' + quotename(@tmpTable)")
            sb.AppendLine("    exec sp_executesql @script")
            sb.AppendLine("end")
            sb.AppendLine("")
            sb.AppendLine("end try begin catch")
            ' Errors from any step, including the dynamic statements, are re-raised with their
            ' severity and state and the failing line appended.
            sb.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            sb.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sb.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sb.AppendLine("end catch")
        End If
        Return sb.ToString
    End Function

End Class
