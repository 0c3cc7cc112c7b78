Public Class usptmpManageInvoicesGetRecord
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpManageInvoicesGetRecord", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder()
        ' Uses the same 1.0.190 gate as usptmpManageInvoices, which prepares the table this
        ' procedure fills.
        If New Version(pCheckVerision) >= New Version("1.0.190") Then
            Drop_Object()
            ' @dayspastdue and both date bounds default to null, and a null adds no condition;
            ' @status and @withemailonly have no defaults and must be passed.
            sb.AppendLine("CREATE procedure [dbo].[usptmpManageInvoicesGetRecord] (@tmpTable nvarchar(1024), @status smallint, @withemailonly smallint, @dayspastdue smallint = null, @txndatestart datetime = null, @txndateend datetime = null)")
            sb.AppendLine("as")
            sb.AppendLine("begin try")
            sb.AppendLine("")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("    ")
            sb.AppendLine("    declare @script nvarchar(max), @crlf nvarchar(2), @where nvarchar(500)")
            sb.AppendLine("	select @crlf = CHAR(13) + CHAR(10)")
            sb.AppendLine("	")
            sb.AppendLine("	--@status = 1 - Open invoices - any invoices with a balance that are not pending or not found.")
            sb.AppendLine("	--@status = 2 - Overdue invoices - any invoices with a balance that have an aging of greater than zero that are not pending or not found.")
            sb.AppendLine("	--@status = 3 - Paid invoices - any invoices with a balance of zero that are not pending or not found.")
            sb.AppendLine("	--@status = 4 - All invoices - all invoice.")
            ' Each fragment begins with AND because it is appended after the fixed WHERE
            ' conditions; @status 4 adds no condition.
            sb.AppendLine("	if @status = 1 ")
            sb.AppendLine("		set @where = 'AND TxnBalanceRemaining > 0 AND TxnIsPending = 0 AND TxnNotFound = 0 '")
            sb.AppendLine("	else if @status = 2")
            ' Overdue compares the due date with dbo.fnDateOnly(GETDATE()): due yesterday gives
            ' DATEDIFF 1 and qualifies, while due today gives 0 and does not.
            sb.AppendLine("		set @where = 'AND TxnBalanceRemaining > 0 AND DATEDIFF(DAY, TxnDueDate, dbo.fnDateOnly(GETDATE())) > 0 AND TxnIsPending = 0 AND TxnNotFound = 0 '")
            sb.AppendLine("	else if @status = 3 ")
            sb.AppendLine("		set @where = 'AND TxnBalanceRemaining = 0 AND TxnIsPending = 0 AND TxnNotFound = 0 '")
            sb.AppendLine("	else if @status = 4 ")
            sb.AppendLine("		set @where = ''")
            sb.AppendLine("		")
            sb.AppendLine("	--with email only")
            sb.AppendLine("	if @withemailonly <> 0 ")
            ' The doubled quotes become c.CEMail <> '' in the built SQL, so null and empty emails
            ' are both excluded; c is the tblCustomer alias in every INSERT.
            sb.AppendLine("		set @where = @where + 'AND c.CEMail IS NOT NULL AND c.CEMail <> '''' '")
            sb.AppendLine("	--@dayspastdue")
            sb.AppendLine("	")
            sb.AppendLine("	if @dayspastdue is not null ")
            ' Uses >= where status 2 uses >, so @dayspastdue 30 keeps invoices due 30 or more days
            ' back, and 0 also keeps those due today. The value is cast into the text, so
            ' sp_executesql gets no parameters.
            sb.AppendLine("		set @where = @where + 'AND DATEDIFF(DAY, TxnDueDate, dbo.fnDateOnly(GETDATE())) >= ' + CAST(@dayspastdue AS nvarchar(50))")
            sb.AppendLine("	")
            sb.AppendLine("	--transaction date filter")
            sb.AppendLine("	if @txndatestart is not null begin")
            ' @txndateend is only read when @txndatestart is given. BETWEEN includes both bounds.
            ' Without @txndateend only the start bound applies.
            sb.AppendLine("		set @where = @where + 'AND (TxnDate ' + ISNULL('between ''' + CAST(@txndatestart AS nvarchar(50)) + ''' and ''' + CAST(@txndateend AS nvarchar(50)) + '''', '>= ''' + CAST(@txndatestart AS nvarchar(50)) + '''') + ') '")
            sb.AppendLine("	end")
            sb.AppendLine("	")
            sb.AppendLine("	set @script = ")
            ' Empties the table first, so the three inserts below rebuild its contents on every
            ' call.
            sb.AppendLine("		  N'DELETE FROM tmpManageInvoices'")
            sb.AppendLine("")
            ' Replace swaps every occurrence of the literal name, so with @tmpTable
            ' 'tmpManageInvoicesWS1' the statement becomes DELETE FROM [tmpManageInvoicesWS1].
            sb.AppendLine("	set @script = replace(@script, N'tmpManageInvoices', quotename(@tmpTable))")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("		  N'INSERT INTO tmpManageInvoices ( RecordId, TableName, CustomerId, CFullName, CEMail, TxnId, TxnType, ' + @crlf")
            sb.AppendLine("		+ N'	TxnNumber, TxnDate, TxnDueDate, TxnTotal, TxnBalanceRemaining, TxnIsPending, TxnNotFound, Aging ) ' + @crlf")
            sb.AppendLine("		+ N'SELECT i.HistoryId AS RecordId, ''tblHistory'' AS TableName, i.CustomerId, c.CFullName, c.CEMail, i.TxnId, i.TxnType, ' + @crlf")
            ' tblHistory supplies TxnNumber from CJobInvoice and TxnTotal as subtotal plus sales
            ' tax. Aging is the day count from the due date to dbo.fnDateOnly(GETDATE()): due ten
            ' days ago gives 10, and due in five days gives -5.
            sb.AppendLine("		+ N'	i.CJobInvoice, i.TxnDate, i.TxnDueDate, i.TxnSubtotal + i.TxnSalesTaxTotal, i.TxnBalanceRemaining, i.TxnIsPending, i.TxnNotFound, DATEDIFF(DAY, i.TxnDueDate, dbo.fnDateOnly(GETDATE())) ' + @crlf")
            sb.AppendLine("		+ N'FROM tblHistory AS i INNER JOIN tblCustomer AS c ON i.CustomerId = c.CustomerId ' + @crlf")
            ' The fixed conditions come first and @where is appended after them. Include and Ver2
            ' are not in the column list, so they take the column default or null.
            sb.AppendLine("		+ N'WHERE (i.TxnType = ''Invoice'') AND (i.TxnId IS NOT NULL) AND (i.TxnId <> '''') AND (c.Deleted = 0) ' + @where + ';' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpManageInvoices', quotename(@tmpTable))")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("	")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("		  N'INSERT INTO tmpManageInvoices ( RecordId, TableName, CustomerId, CFullName, CEMail, TxnId, TxnType, ' + @crlf")
            sb.AppendLine("		+ N'	TxnNumber, TxnDate, TxnDueDate, TxnTotal, TxnBalanceRemaining, TxnIsPending, TxnNotFound, Aging ) ' + @crlf")
            sb.AppendLine("		+ N'SELECT i.BatchInvoiceId AS RecordId, ''tblBatchInvoice'' AS TableName, i.CustomerId, c.CFullName, c.CEMail, i.TxnId, i.TxnType, ' + @crlf")
            ' tblBatchInvoice rows keep their own TxnNumber and take TxnTotal directly from
            ' TotalWithTax instead of adding tax.
            sb.AppendLine("		+ N'	i.TxnNumber, i.TxnDate, i.TxnDueDate, i.TotalWithTax, i.TxnBalanceRemaining, i.TxnIsPending, i.TxnNotFound, DATEDIFF(DAY, i.TxnDueDate, dbo.fnDateOnly(GETDATE())) ' + @crlf")
            sb.AppendLine("		+ N'FROM tblBatchInvoice AS i INNER JOIN tblCustomer AS c ON i.CustomerId = c.CustomerId ' + @crlf")
            sb.AppendLine("		+ N'WHERE (i.TxnType = ''Invoice'') AND (i.TxnId IS NOT NULL) AND (i.TxnId <> '''') AND (c.Deleted = 0) ' + @where + ';' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpManageInvoices', quotename(@tmpTable))")
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("	")
            sb.AppendLine("    set @script = ")
            sb.AppendLine("		  N'INSERT INTO tmpManageInvoices ( RecordId, TableName, CustomerId, CFullName, CEMail, TxnId, TxnType, ' + @crlf")
            sb.AppendLine("		+ N'	TxnNumber, TxnDate, TxnDueDate, TxnTotal, TxnBalanceRemaining, TxnIsPending, TxnNotFound, Aging ) ' + @crlf")
            sb.AppendLine("		+ N'SELECT i.Id AS RecordId, ''tblContractHistory'' AS TableName, i.CustomerId, c.CFullName, c.CEMail, i.TxnId, i.TxnType, ' + @crlf")
            ' tblContractHistory computes TxnTotal as subtotal plus tax, like tblHistory, and
            ' supplies RecordId from its Id column.
            sb.AppendLine("		+ N'	i.TxnNumber, i.TxnDate, i.TxnDueDate, i.TxnSubtotal + i.TxnSalesTaxTotal, i.TxnBalanceRemaining, i.TxnIsPending, i.TxnNotFound, DATEDIFF(DAY, i.TxnDueDate, dbo.fnDateOnly(GETDATE())) ' + @crlf")
            sb.AppendLine("		+ N'FROM tblContractHistory AS i INNER JOIN tblCustomer AS c ON i.CustomerId = c.CustomerId ' + @crlf")
            sb.AppendLine("		+ N'WHERE (i.TxnType = ''Invoice'') AND (i.TxnId IS NOT NULL) AND (i.TxnId <> '''') AND (c.Deleted = 0) ' + @where + ';' + @crlf")
            sb.AppendLine("	set @script = replace(@script, N'tmpManageInvoices', quotename(@tmpTable))")
            ' The same @where fragment applies to all three sources, so they are filtered the same
            ' way.
            sb.AppendLine("	exec sp_executesql @script")
            sb.AppendLine("")
            sb.AppendLine("end try begin catch")
            ' Any failure in the delete or in an insert is re-raised with its original severity
            ' and state and ' Line n' added to the message.
            sb.AppendLine("	declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            sb.AppendLine("	select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sb.AppendLine("	raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sb.AppendLine("end catch")
        End If
        Return sb.ToString
    End Function

End Class
