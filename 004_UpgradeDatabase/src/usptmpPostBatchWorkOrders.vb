Public Class usptmpPostBatchWorkOrders
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpPostBatchWorkOrders", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Dim checkVer As New Version(pCheckVerision)

        If checkVer >= New Version("1.0.185") Then
            Drop_Object()
            strSql.AppendLine("CREATE procedure [dbo].[usptmpPostBatchWorkOrders](@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @docreate bit output) as")
            strSql.AppendLine("begin try")
            strSql.AppendLine("")
            strSql.AppendLine("--Assures tmpPostBatchWorkOrders<WSX> exists and is empty.  ")
            strSql.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            strSql.AppendLine("set nocount on; ")
            strSql.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256)")
            ' @tmpTable is also an output to the caller; for example @workstation 'WS1' yields
            ' tmpPostBatchWorkOrdersWS1. @field names the marker column, which is both probed for
            ' and created.
            strSql.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver4', @tmpTable = N'tmpPostBatchWorkOrders' + @workstation")
            strSql.AppendLine("")
            ' quotename brackets the name so workstation text with spaces or symbols still
            ' resolves. A missing table goes straight to creation with @docreate = 1.
            strSql.AppendLine("if object_id(quotename(@tmpTable)) is null")
            strSql.AppendLine("    select @docreate = 1")
            strSql.AppendLine("else begin")
            ' COL_LENGTH runs inside sp_executesql so the table name can be a variable. It returns
            ' NULL for a missing column, the CASE turns that into 0, and the result comes back
            ' through the OUTPUT parameter @res.
            strSql.AppendLine("    select @script = N'select @res = case when COL_LENGTH(N''dbo.'' + quotename(@tbl), @fld) IS NOT NULL then 1 else 0 end'")
            strSql.AppendLine("    exec sp_executesql @script, N'@res bit OUTPUT, @tbl nvarchar(1024), @fld nvarchar(256)', @res = @hasfield OUTPUT, @tbl = @tmpTable, @fld = @field")
            ' IsNull treats an unset @hasfield as 0. A table lacking the current marker column
            ' counts as outdated and is dropped and rebuilt rather than altered.
            strSql.AppendLine("    if IsNull(@hasfield, 0) = 1")
            strSql.AppendLine("        select @docreate = 0")
            strSql.AppendLine("    else begin")
            strSql.AppendLine("        select @script = N'drop table ' + quotename(@tmpTable)")
            strSql.AppendLine("        exec sp_executesql @script")
            strSql.AppendLine("        select @docreate = 1")
            strSql.AppendLine("    end")
            strSql.AppendLine("end")
            strSql.AppendLine("")
            strSql.AppendLine("if @docreate = 1")
            strSql.AppendLine("begin")
            strSql.AppendLine("    set @script = ")
            ' The script is written against the base name and renamed afterwards. This way the
            ' table, every default constraint, the primary key and the index all receive
            ' workstation-specific names.
            strSql.AppendLine("      N'CREATE TABLE dbo.[tmpPostBatchWorkOrders](' + @crlf")
            strSql.AppendLine("    + N'Id int IDENTITY(1,1) NOT NULL,' + @crlf")
            strSql.AppendLine("    + N'[Include] smallint NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_Include] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'CustomerId uniqueidentifier NOT NULL,' + @crlf")
            strSql.AppendLine("    + N'BatchInvoiceId uniqueidentifier NULL,' + @crlf")
            strSql.AppendLine("    + N'CFullName nvarchar(4000) NULL,' + @crlf")
            strSql.AppendLine("    + N'CPreferredSendMethod nvarchar(50) NULL,' + @crlf")
            strSql.AppendLine("    + N'FirstJob datetime NULL,' + @crlf")
            strSql.AppendLine("    + N'LastJob datetime NULL,' + @crlf")
            strSql.AppendLine("    + N'CJobBillType int NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_CJobBillType] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'TotalWithTax decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_TotalWithTax] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'Total decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_Total] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'CountOf int NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_CountOf] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'TaxableAmount decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_TaxableAmount] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'NonTaxableAmount decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_NonTaxableAmount] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'SalesTaxPercent decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_SalesTaxPercent] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'SalesTaxAmount decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_SalesTaxAmount] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'TaxableDiscountPortion decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_TaxableDiscountPortion] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'NonTaxableDiscountPortion decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_NonTaxableDiscountPortion] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'TaxableGross decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_TaxableGross] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'NonTaxableGross decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_NonTaxableGross] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'CJobTypeRef nvarchar(255) NULL,' + @crlf")
            strSql.AppendLine("    + N'Recurrence nvarchar(255) NULL,' + @crlf")
            strSql.AppendLine("    + N'PaymentTotal decimal(38, 4) NOT NULL CONSTRAINT [DF_tmpPostBatchWorkOrders_PaymentTotal] DEFAULT (0),' + @crlf")
            strSql.AppendLine("    + N'TxnNumber nvarchar(50) NULL,' + @crlf")
            strSql.AppendLine("    + N'TxnDate datetime NULL,' + @crlf")
            strSql.AppendLine("    + N'CEMail nvarchar(255) NULL,' + @crlf")
            ' RowVer is a timestamp (rowversion) column that the server sets on every insert and
            ' update.
            strSql.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            ' The marker column takes its name from @field, so the column the probe looks for is
            ' exactly the one created here.
            strSql.AppendLine("    + @field + N' bit NULL,' + @crlf")
            strSql.AppendLine("    + N'CONSTRAINT [PK_tmpPostBatchWorkOrders] PRIMARY KEY CLUSTERED (Id ASC) ' + @crlf")
            strSql.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            strSql.AppendLine("    + N') ON [PRIMARY]' + @crlf")
            strSql.AppendLine("    + N'CREATE NONCLUSTERED INDEX [IX_tmpPostBatchWorkOrders_CustomerId] ON dbo.[tmpPostBatchWorkOrders] (CustomerId ASC) ON [PRIMARY];' + @crlf")
            strSql.AppendLine("")
            ' Every occurrence of the base name, including inside the DF_, PK_ and IX_ names,
            ' becomes @tmpTable. Doubling ] keeps the bracketed identifiers valid: WS]1 becomes
            ' [tmpPostBatchWorkOrdersWS]]1]. Because constraint and index names then differ per
            ' workstation, tables for several workstations can coexist in one schema.
            strSql.AppendLine("    set @script = replace(@script, N'tmpPostBatchWorkOrders', replace(@tmpTable, N']', N']]'))")
            strSql.AppendLine("    exec sp_executesql @script")
            strSql.AppendLine("end else begin")
            ' A current table keeps its schema and is emptied with DELETE. DELETE does not reseed
            ' the identity, so Id values continue from where they were rather than restarting at
            ' 1.
            strSql.AppendLine("    select @script = N'delete ' + quotename(@tmpTable)")
            strSql.AppendLine("    exec sp_executesql @script")
            strSql.AppendLine("end")
            strSql.AppendLine("")
            ' The catch raises the error again with RAISERROR, keeping the original severity and
            ' state and appending the failing line number to the message. Callers therefore
            ' receive the failure instead of a silent stop.
            strSql.AppendLine("end try begin catch")
            strSql.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            strSql.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            strSql.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            strSql.AppendLine("end catch")

        End If

        Return strSql.ToString
    End Function

End Class
