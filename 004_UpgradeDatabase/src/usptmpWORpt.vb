Public Class usptmpWORpt
    Inherits TableBase

    ''' <summary>
    ''' Passes the fixed object name "usptmpWORpt" and the source and target databases through to
    ''' TableBase.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpWORpt", pSource, pTarget)
        ' Flagged as a procedure, because the text this class produces is a CREATE procedure
        ' rather than a table definition.
        IsProc = True
    End Sub

    ''' <summary>
    ''' Returns the full CREATE procedure script for versions from 1.0.195 on. For any lower version
    ''' it returns an empty string and calls nothing.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        ' Each AppendLine ends a line of the procedure body with a newline, so the generated T-SQL
        ' keeps one statement fragment per line.
        Dim iSB As New Text.StringBuilder

        ' Version compares each component as a number. For example, "1.0.96" is lower than
        ' "1.0.195" because 96 < 195, even though a plain string compare would rank it higher. A
        ' malformed version string makes the Version constructor throw.
        If New Version(pCheckVerision) >= New Version("1.0.195") Then
            ' Drop_Object is invoked before the CREATE text is built, and only on this branch.
            Drop_Object()
            ' Besides @workstation, every parameter is an output. The caller gets back the three
            ' derived object names and the flags that record whether the table and views were
            ' created this run.
            iSB.AppendLine("CREATE procedure dbo.usptmpWORpt(@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @tmpView nvarchar(1024) output, @tmpViewSummary nvarchar(1024) output, @docreate bit output, @doView bit output, @doViewSummary bit output) as")
            ' The whole body runs inside TRY so that an error from any dynamic statement lands in
            ' the CATCH block at the end and is re-raised with its line number.
            iSB.AppendLine("begin try")
            iSB.AppendLine("")
            iSB.AppendLine("--Assures tmpWORpt<WSX> exists and is empty.  Manages tmpWORpt<WSX>View and tmpWORpt<WSX>ViewSummary in parallel with the temp table.")
            iSB.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            iSB.AppendLine("--By definition, whatever happens regarding the @tmpTable create/recreate will happen to @tmpView and @tmpViewSummary in parallel along with some existence checking to promote stability.")
            ' Suppresses row-count messages from the many dynamic statements, so callers see only
            ' the output parameters.
            iSB.AppendLine("set nocount on; ")
            iSB.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256), @objName nvarchar(1100)")
            ' The names are formed by plain concatenation. For @workstation = 'A1' this gives
            ' tmpWORptA1, tmpWORptA1View and tmpWORptA1ViewSummary; the later views add suffixes,
            ' such as tmpWORptA1ViewTblHistory. @field is the marker column name that the created
            ' table carries.
            iSB.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver23', @tmpTable = N'tmpWORpt' + @workstation, @tmpView = N'tmpWORpt' + @workstation + N'View', @tmpViewSummary = N'tmpWORpt' + @workstation + N'ViewSummary'")
            iSB.AppendLine("")
            ' With no table at all, creation is the only option; the column check below is reached
            ' only when the table exists.
            iSB.AppendLine("if object_id(@tmpTable) is null")
            iSB.AppendLine("    select @docreate = 1")
            iSB.AppendLine("else begin")
            ' COL_LENGTH returns NULL when the column is absent, so the CASE turns its result into
            ' a 1 or 0 flag for the marker column. The object name is bracket-quoted under dbo.
            iSB.AppendLine("    select @objName = N'dbo.' + quotename(@tmpTable), @script = N'select @res = case when COL_LENGTH(@obj, @col) IS NOT NULL then 1 else 0 end'")
            ' The table name and column name go in as parameters and the flag comes back through
            ' @res into @hasfield.
            iSB.AppendLine("    exec sp_executesql @script, N'@obj nvarchar(1100), @col nvarchar(256), @res bit OUTPUT', @obj = @objName, @col = @field, @res = @hasfield OUTPUT")
            ' IsNull treats an unset flag as "column missing". An existing table that lacks the
            ' current marker column therefore falls to the drop-and-recreate branch.
            iSB.AppendLine("    if IsNull(@hasfield, 0) = 1")
            iSB.AppendLine("        select @docreate = 0")
            iSB.AppendLine("    else begin")
            ' An existing table without the marker is dropped so the CREATE below can rebuild it
            ' with the current columns.
            iSB.AppendLine("        select @script = N'drop table ' + quotename(@tmpTable)")
            iSB.AppendLine("        exec sp_executesql @script")
            iSB.AppendLine("        select @docreate = 1")
            iSB.AppendLine("    end")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            ' The CREATE text is written against the literal name tmpWORpt and renamed afterwards,
            ' so a single template serves every workstation.
            iSB.AppendLine("if @docreate = 1")
            iSB.AppendLine("begin")
            iSB.AppendLine("    set @script = ")
            iSB.AppendLine("      N'CREATE TABLE dbo.[tmpWORpt](' + @crlf")
            iSB.AppendLine("    + N'Id uniqueidentifier NOT NULL CONSTRAINT [DF_tmpWORpt_Id] DEFAULT (newid()),' + @crlf")
            iSB.AppendLine("    + N'CustomerId uniqueidentifier NOT NULL,' + @crlf")
            ' Include defaults to -1, and every view below keeps only rows where Include <> 0. A
            ' row is therefore reported unless it is explicitly set to 0.
            iSB.AppendLine("    + N'[Include] smallint NOT NULL CONSTRAINT [DF_tmpWORpt_Include] DEFAULT (-1),' + @crlf")
            iSB.AppendLine("    + N'Src smallint NOT NULL CONSTRAINT [DF_tmpWORpt_Source] DEFAULT (0),' + @crlf")
            iSB.AppendLine("    + N'Balance decimal(18, 4) NOT NULL CONSTRAINT [DF_tmpWORpt_Balance] DEFAULT (0),' + @crlf")
            iSB.AppendLine("    + N'SchedUserId int NOT NULL CONSTRAINT [DF_tmpWORpt_SchedUserId] DEFAULT (0),' + @crlf")
            iSB.AppendLine("    + N'SchedDate datetime NULL,' + @crlf")
            iSB.AppendLine("    + N'SchedStart smallint NOT NULL CONSTRAINT [DF_tmpWORpt_SchedStart] DEFAULT (0),' + @crlf")
            iSB.AppendLine("    + N'SchedEnd smallint NOT NULL CONSTRAINT [DF_tmpWORpt_SchedEnd] DEFAULT (0),' + @crlf")
            iSB.AppendLine("    + N'Sort smallint NOT NULL CONSTRAINT [DF_tmpWORpt_Sort] DEFAULT (0),' + @crlf")
            iSB.AppendLine("    + N'RecordId uniqueidentifier NULL,' + @crlf")
            iSB.AppendLine("    + N'HistoryId uniqueidentifier NULL,' + @crlf")
            iSB.AppendLine("    + N'BatchInvoiceId uniqueidentifier NULL,' + @crlf")
            iSB.AppendLine("    + N'ContractId uniqueidentifier NULL,' + @crlf")
            iSB.AppendLine("    + N'ReminderEmailed smallint NOT NULL CONSTRAINT [DF_tmpWORpt_ReminderEmailed] DEFAULT (0),' + @crlf")
            iSB.AppendLine("    + N'ReminderMessaged smallint NOT NULL CONSTRAINT [DF_tmpWORpt_ReminderMessaged] DEFAULT (0),' + @crlf")
            iSB.AppendLine("    + N'SchedJobReminderEmailDate datetime NULL,' + @crlf")
            iSB.AppendLine("    + N'SchedJobReminderMessageDate datetime NULL,' + @crlf")
            iSB.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            ' The marker column is named from @field (currently Ver23). Its presence is exactly
            ' what the COL_LENGTH check above looks for on the next call.
            iSB.AppendLine("    + @field + N' bit NULL,' + @crlf")
            iSB.AppendLine("    + N'CONSTRAINT [PK_tmpWORpt] PRIMARY KEY CLUSTERED (Id ASC) ' + @crlf")
            iSB.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            iSB.AppendLine("    + N') ON [PRIMARY]' + @crlf")
            ' The index and foreign key are added in the same batch as the CREATE. The foreign key
            ' requires every CustomerId placed in this table to exist in tblCustomer.
            iSB.AppendLine("    + N'CREATE NONCLUSTERED INDEX [IX_tmpWORpt_CustomerId] ON dbo.[tmpWORpt] (CustomerId ASC) ON [PRIMARY];' + @crlf")
            iSB.AppendLine("    + N'ALTER TABLE dbo.[tmpWORpt] WITH CHECK ADD CONSTRAINT [FK_tmpWORpt_tblCustomer] FOREIGN KEY(CustomerId)' + @crlf")
            iSB.AppendLine("    + N'REFERENCES dbo.tblCustomer (CustomerId);' + @crlf")
            iSB.AppendLine("    + N'ALTER TABLE dbo.[tmpWORpt] CHECK CONSTRAINT [FK_tmpWORpt_tblCustomer];' + @crlf")
            iSB.AppendLine("")
            ' Every occurrence of tmpWORpt is replaced, including inside constraint and index
            ' names. For workstation A1, [DF_tmpWORpt_Id] becomes [DF_tmpWORptA1_Id], so each
            ' workstation's table gets its own constraint names. Each ']' in the name is doubled
            ' first because every occurrence sits inside square brackets.
            iSB.AppendLine("    set @script = replace(@script, N'tmpWORpt', replace(@tmpTable, N']', N']]'))")
            iSB.AppendLine("    exec sp_executesql @script")
            iSB.AppendLine("end else begin")
            ' When the marker column is present, the table keeps its structure and only its rows
            ' are cleared. The caller always starts from an empty table.
            iSB.AppendLine("    select @script = N'delete ' + quotename(@tmpTable)")
            iSB.AppendLine("    exec sp_executesql @script")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            iSB.AppendLine("--If the view doesn't exist, create it.  If it does exist, drop and create it if we just created/recreated the tmp table for any reason.")
            ' Views are rebuilt only when the table was created on this call. When the table was
            ' merely emptied, an existing view stays as it is.
            iSB.AppendLine("if object_id(@tmpView) is null")
            iSB.AppendLine("    select @doView = 1")
            iSB.AppendLine("else begin")
            iSB.AppendLine("    if @docreate = 1")
            iSB.AppendLine("    begin")
            iSB.AppendLine("        select @script = N'drop view ' + quotename(@tmpView)")
            iSB.AppendLine("        exec sp_executesql @script")
            iSB.AppendLine("        select @doView = 1")
            iSB.AppendLine("    end else")
            iSB.AppendLine("        select @doView = 0")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            iSB.AppendLine("if @doView = 1")
            iSB.AppendLine("begin")
            iSB.AppendLine("    set @script = ")
            ' The view name goes through quotename, unlike the table template above, which uses
            ' literal replacement.
            iSB.AppendLine("      N'CREATE VIEW dbo.' + quotename(@tmpView) + ' AS' + @crlf")
            iSB.AppendLine("    + N'SELECT c.CustomerId, c.ParentId, c.CustomerLink, c.ParentLink, c.CName, c.CClass, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode' + @crlf")
            iSB.AppendLine("    + N', c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CSEMail, c.CContact, c.CAltContact' + @crlf")
            ' TxnDate is today's date from dbo.fnToday, and the due date comes from
            ' dbo.fnGetDueDate applied to today and the customer's terms.
            iSB.AppendLine("    + N', c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.CItemSalesTaxRef, c.CJobDesc, c.CJobTypeRef, c.CJobInvoice, dbo.fnToday() TxnDate, dbo.fnGetDueDate(dbo.fnToday(), c.CTermsRef) TxnDueDate, c.CJobInstructions' + @crlf")
            iSB.AppendLine("    + N', c.CTargetPest, c.SchedStart, c.SchedCallAhead, c.SchedConfirmed, c.CJobCustPO' + @crlf")
            iSB.AppendLine("    + N', j.Id JICounter' + @crlf")
            iSB.AppendLine("    + N', j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemGroupType' + @crlf")
            iSB.AppendLine("    + N', j.ListType JItemType' + @crlf")
            iSB.AppendLine("    + N', dbo.fnFormatTime12Hour(c.SchedStart) StartTime' + @crlf")
            iSB.AppendLine("    + N', dbo.fnFormatTime12Hour(c.SchedEnd) EndTime' + @crlf")
            iSB.AppendLine("    + N', IsNull(t.CItemSalesTaxPercent, 0) TaxRate' + @crlf")
            ' When the tax code has no match in tblQBTaxCodes, IsTaxable is NULL and the CASE
            ' falls through to ELSE, so the item amount is counted as taxable. Only an explicit 0
            ' zeroes it.
            iSB.AppendLine("    + N', case tc.IsTaxable when 0 then 0 else j.JItemAmount end TaxableAmount' + @crlf")
            ' The customer balance comes from the scratch table row itself, rounded to cents,
            ' rather than from tblCustomer.
            iSB.AppendLine("    + N', round(w.Balance, 2) CustomerBalance' + @crlf")
            iSB.AppendLine("    + N', t.CItemTaxRate1, t.CItemTaxRate2, t.CItemTaxPiggy' + @crlf")
            iSB.AppendLine("    + N', u.UInitial JSchedUser' + @crlf")
            iSB.AppendLine("    + N', dbo.fnFormatTime12Hour(w.SchedStart) JStartTime' + @crlf")
            iSB.AppendLine("    + N', dbo.fnFormatTime12Hour(w.SchedEnd) JEndTime' + @crlf")
            iSB.AppendLine("    + N', w.SchedStart JSchedStart --added for report sorting' + @crlf")
            iSB.AppendLine("    + N', w.SchedDate JSchedDate' + @crlf")
            iSB.AppendLine("    + N', w.Id [Counter]' + @crlf")
            iSB.AppendLine("    + N', j.JItemSortOrder' + @crlf")
            iSB.AppendLine("    + N', w.Sort JSortOrder' + @crlf")
            iSB.AppendLine("    + N', m.MCampaign CMktgCampaign' + @crlf")
            iSB.AppendLine("    + N', CONVERT(decimal(18, 2), round(jt.Total, 2)) Subtotal' + @crlf")
            iSB.AppendLine("    + N', CONVERT(decimal(18, 2), round(jt.SalesTaxAmount, 2)) SalesTax' + @crlf")
            iSB.AppendLine("    + N', CONVERT(decimal(18, 2), round(pt.PaymentTotal, 2)) PaymentTotal' + @crlf")
            iSB.AppendLine("    + N', w.RecordId' + @crlf")
            iSB.AppendLine("    + N', w.HistoryId' + @crlf")
            ' Scratch rows are inner-joined to tblCustomer, and job items are LEFT-joined. A
            ' customer with three qualifying items yields three rows, and a customer with none
            ' still yields one row with NULL item columns.
            iSB.AppendLine("    + N'FROM dbo.' + quotename(@tmpTable) + ' w JOIN dbo.tblCustomer c ON w.CustomerId = c.CustomerId' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.tblUser u ON w.SchedUserId = u.UserId' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN (SELECT ji.Id, ji.CustomerID, ji.JItemRef, ji.JItemDesc, ji.JItemQuantity, ji.JItemRate, ji.JItemAmount, ji.JItemSalesTaxCode, ji.JItemGroupType, ji.JItemSortOrder, i.ListType' + @crlf")
            iSB.AppendLine("    + N'           FROM dbo.tblJobItem ji LEFT JOIN dbo.tblItemList i ON ji.JItemRef = i.FullName' + @crlf")
            ' A job item is kept only when JItemPrintOnWO is NULL or -1, it is a group header or
            ' its group print flag is -1, and its list entry's GroupItemOrder is 0, 1 or NULL. For
            ' example, an item with group type 'Item' and JItemGroupPrint 0 is left out.
            iSB.AppendLine("    + N'           WHERE IsNull(ji.JItemPrintOnWO, -1) = -1 And (IsNull(ji.JItemGroupType, ''Group'') = ''Group'' or ji.JItemGroupPrint = -1) And (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null)) j ON c.CustomerID = j.CustomerID' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.tblSalesTax t ON c.CItemSalesTaxRef = t.CItemSalesTaxRef' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.tblMarketing m ON c.MarketingId = m.MarketingId' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.tblQBTaxCodes tc ON j.JItemSalesTaxCode = tc.TaxCode' + @crlf")
            ' Totals are joined per customer. When vwJobPaymentTotals has no row for a customer,
            ' PaymentTotal here stays NULL.
            iSB.AppendLine("    + N'LEFT JOIN dbo.vwJobTotals jt ON c.CustomerId = jt.CustomerId' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.vwJobPaymentTotals pt ON c.CustomerId = pt.CustomerId' + @crlf")
            iSB.AppendLine("    + N'WHERE w.[Include] <> 0' + @crlf")
            iSB.AppendLine("")
            iSB.AppendLine("    exec sp_executesql @script")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            iSB.AppendLine("--If the view doesn't exist, create it.  If it does exist, drop and create it if we just created/recreated the tmp table for any reason.")
            ' Same rebuild rule as the main view, applied to the history-based variant, whose name
            ' adds the TblHistory suffix.
            iSB.AppendLine("if object_id(@tmpView + 'TblHistory') is null")
            iSB.AppendLine("    select @doView = 1")
            iSB.AppendLine("else begin")
            iSB.AppendLine("    if @docreate = 1")
            iSB.AppendLine("    begin")
            iSB.AppendLine("        select @script = N'drop view ' + quotename(@tmpView + 'TblHistory')")
            iSB.AppendLine("        exec sp_executesql @script")
            iSB.AppendLine("        select @doView = 1")
            iSB.AppendLine("    end else")
            iSB.AppendLine("        select @doView = 0")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            ' @doView is reused for each view. After the procedure finishes, the output value
            ' reflects only the last view checked with it.
            iSB.AppendLine("if @doView = 1")
            iSB.AppendLine("begin")
            iSB.AppendLine("    set @script = ")
            iSB.AppendLine("      N'CREATE VIEW dbo.' + quotename(@tmpView + 'TblHistory') + ' AS' + @crlf")
            ' Link columns are computed from the IDs with dbo.fnAccessGuidStr here, instead of
            ' being read from stored columns as in the customer view.
            iSB.AppendLine("    + N'SELECT c.CustomerId, c.ParentId, dbo.fnAccessGuidStr(c.CustomerId) CustomerLink, dbo.fnAccessGuidStr(c.ParentId) ParentLink, c.CName, c.CClass, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode' + @crlf")
            iSB.AppendLine("    + N', c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CSEMail, c.CContact, c.CAltContact' + @crlf")
            iSB.AppendLine("    + N', c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.CItemSalesTaxRef, c.CJobDesc, c.CJobTypeRef, c.CJobInvoice, c.TxnDate, c.TxnDueDate, c.CJobInstructions' + @crlf")
            ' The schedule start, call-ahead and confirmed columns are constant 0 in this variant,
            ' so the column list still lines up with the customer-based view.
            iSB.AppendLine("    + N', c.CTargetPest, 0 SchedStart, 0 SchedCallAhead, 0 SchedConfirmed, c.CJobCustPO' + @crlf")
            iSB.AppendLine("    + N', j.Id JICounter' + @crlf")
            iSB.AppendLine("    + N', j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemGroupType' + @crlf")
            iSB.AppendLine("    + N', j.ListType JItemType' + @crlf")
            iSB.AppendLine("    + N', c.ScheduledStart StartTime' + @crlf")
            iSB.AppendLine("    + N', c.ScheduledEnd EndTime' + @crlf")
            iSB.AppendLine("    + N', IsNull(t.CItemSalesTaxPercent, 0) TaxRate' + @crlf")
            iSB.AppendLine("    + N', case tc.IsTaxable when 0 then 0 else j.JItemAmount end TaxableAmount' + @crlf")
            iSB.AppendLine("    + N', round(w.Balance, 2) CustomerBalance' + @crlf")
            iSB.AppendLine("    + N', t.CItemTaxRate1, t.CItemTaxRate2, t.CItemTaxPiggy' + @crlf")
            iSB.AppendLine("    + N', c.CompleteUser JSchedUser' + @crlf")
            iSB.AppendLine("    + N', c.ScheduledStart JStartTime' + @crlf")
            iSB.AppendLine("    + N', c.ScheduledEnd JEndTime' + @crlf")
            iSB.AppendLine("    + N', w.SchedStart JSchedStart --added for report sorting' + @crlf")
            iSB.AppendLine("    + N', dbo.fnDateOnly(c.ScheduledStart) JSchedDate' + @crlf")
            iSB.AppendLine("    + N', w.Id [Counter]' + @crlf")
            iSB.AppendLine("    + N', j.JItemSortOrder' + @crlf")
            iSB.AppendLine("    + N', w.Sort JSortOrder' + @crlf")
            iSB.AppendLine("    + N', c.CMktgCampaign' + @crlf")
            iSB.AppendLine("    + N', CONVERT(decimal(18, 2), round(c.TxnSubtotal, 2)) Subtotal' + @crlf")
            iSB.AppendLine("    + N', CONVERT(decimal(18, 2), round(c.TxnSalesTaxTotal, 2)) SalesTax' + @crlf")
            iSB.AppendLine("    + N', CONVERT(decimal(18, 2), COALESCE(p.PaymentTotal, 0)) PaymentTotal' + @crlf")
            iSB.AppendLine("    + N', w.RecordId' + @crlf")
            iSB.AppendLine("    + N', c.HistoryId' + @crlf")
            ' Here RecordId in the scratch table is matched to tblHistory.HistoryId. Only rows
            ' whose RecordId holds a history ID appear in this view.
            iSB.AppendLine("    + N'FROM dbo.' + quotename(@tmpTable) + ' w JOIN dbo.tblHistory c ON w.RecordId = c.HistoryId' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN (SELECT ji.Id, ji.HistoryId, ji.JItemRef, ji.JItemDesc, ji.JItemQuantity, ji.JItemRate, ji.JItemAmount, ji.JItemSalesTaxCode, ji.JItemGroupType, ji.JItemSortOrder, i.ListType' + @crlf")
            iSB.AppendLine("    + N'           FROM dbo.tblHistoryItem ji LEFT JOIN dbo.tblItemList i ON ji.JItemRef = i.FullName' + @crlf")
            ' This filter matches the customer view's item filter except that it has no
            ' JItemPrintOnWO test.
            iSB.AppendLine("    + N'           WHERE (IsNull(ji.JItemGroupType, ''Group'') = ''Group'' or ji.JItemGroupPrint = -1) And (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null)) j ON c.HistoryId = j.HistoryId' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.tblSalesTax t ON c.CItemSalesTaxRef = t.CItemSalesTaxRef' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.tblQBTaxCodes tc ON j.JItemSalesTaxCode = tc.TaxCode' + @crlf")
            ' COALESCE below turns a missing payment row into 0.00, unlike the customer view,
            ' which leaves PaymentTotal NULL.
            iSB.AppendLine("    + N'LEFT JOIN vwHistoryPaymentTotals p ON c.HistoryId = p.HistoryId' + @crlf")
            iSB.AppendLine("    + N'WHERE w.[Include] <> 0' + @crlf")
            iSB.AppendLine("")
            iSB.AppendLine("    exec sp_executesql @script")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            iSB.AppendLine("--If the view doesn't exist, create it.  If it does exist, drop and create it if we just created/recreated the tmp table for any reason.")
            ' Same rebuild rule again, for the batch-invoice variant with the TblBatchInvoice
            ' suffix.
            iSB.AppendLine("if object_id(@tmpView + 'TblBatchInvoice') is null")
            iSB.AppendLine("    select @doView = 1")
            iSB.AppendLine("else begin")
            iSB.AppendLine("    if @docreate = 1")
            iSB.AppendLine("    begin")
            iSB.AppendLine("        select @script = N'drop view ' + quotename(@tmpView + 'TblBatchInvoice')")
            iSB.AppendLine("        exec sp_executesql @script")
            iSB.AppendLine("        select @doView = 1")
            iSB.AppendLine("    end else")
            iSB.AppendLine("        select @doView = 0")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            iSB.AppendLine("if @doView = 1")
            iSB.AppendLine("begin")
            iSB.AppendLine("    set @script = ")
            iSB.AppendLine("      N'CREATE VIEW dbo.' + quotename(@tmpView + 'TblBatchInvoice') + ' AS' + @crlf")
            ' JobFullName comes from the customer attached to each history record (alias hj). The
            ' other customer columns come from the scratch row's own CustomerId.
            iSB.AppendLine("    + N'SELECT c.CustomerId, c.ParentId, dbo.fnAccessGuidStr(c.CustomerId) AS CustomerLink, dbo.fnAccessGuidStr(c.ParentId) AS ParentLink, c.CName, hj.CFullName AS JobFullName, c.CClass, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity,' + @crlf")
            iSB.AppendLine("    + N'      c.CBState, c.CBPostalCode, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CSEMail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef,' + @crlf")
            iSB.AppendLine("    + N'      c.CSalesRepRef, c.CItemSalesTaxRef, h.CJobDesc, h.CJobTypeRef, b.TxnNumber CJobInvoice, b.TxnDate, b.TxnDueDate, h.CJobInstructions, h.CTargetPest, 0 AS SchedStart, 0 AS SchedCallAhead, 0 AS SchedConfirmed, h.CJobCustPO,' + @crlf")
            iSB.AppendLine("    + N'      j.Id AS JICounter, j.JItemRef, j.JItemDesc, j.JItemQuantity, j.JItemRate, j.JItemAmount, j.JItemSalesTaxCode, j.JItemGroupType, j.ListType JItemType, h.ScheduledStart AS StartTime, h.ScheduledEnd AS EndTime,' + @crlf")
            iSB.AppendLine("    + N'      ISNULL(t.CItemSalesTaxPercent, 0) AS TaxRate, CASE tc.IsTaxable WHEN 0 THEN 0 ELSE j.JItemAmount END AS TaxableAmount, ROUND(w.Balance, 2) AS CustomerBalance, t.CItemTaxRate1, ' + @crlf")
            iSB.AppendLine("    + N'      t.CItemTaxRate2, t.CItemTaxPiggy, h.CompleteUser AS JSchedUser, h.ScheduledStart AS JStartTime, h.ScheduledEnd AS JEndTime, h.ScheduledStart AS JSchedStart,' + @crlf")
            iSB.AppendLine("    + N'      dbo.fnDateOnly(h.ScheduledStart) AS JSchedDate, h.CompleteDate, w.Id AS Counter, j.JItemSortOrder, w.Sort AS JSortOrder, h.CMktgCampaign, CONVERT(decimal(18, 2), ROUND(b.Total, 2)) AS Subtotal, CONVERT(decimal(18, 2), ROUND(b.SalesTaxAmount, 2))' + @crlf")
            iSB.AppendLine("    + N'      AS SalesTax, CONVERT(decimal(18, 2), COALESCE (p.PaymentTotal, 0)) AS PaymentTotal, w.RecordId, h.HistoryId, b.BatchInvoiceId' + @crlf")
            iSB.AppendLine("    + N'FROM dbo.' + quotename(@tmpTable) + ' w INNER JOIN' + @crlf")
            iSB.AppendLine("    + N'      tblCustomer AS c ON w.CustomerId = c.CustomerId INNER JOIN' + @crlf")
            ' The inner joins require a BatchInvoiceId in the scratch row and at least one linked
            ' history record. Each linked history record (and each of its qualifying items)
            ' produces its own output row.
            iSB.AppendLine("    + N'      tblBatchInvoice AS b ON w.BatchInvoiceId = b.BatchInvoiceId INNER JOIN' + @crlf")
            iSB.AppendLine("    + N'      tblBatchInvoiceHistory AS bh ON b.BatchInvoiceId = bh.BatchInvoiceId INNER JOIN' + @crlf")
            iSB.AppendLine("    + N'      tblHistory AS h ON bh.HistoryId = h.HistoryId LEFT OUTER JOIN' + @crlf")
            iSB.AppendLine("    + N'      tblCustomer AS hj ON h.CustomerId = hj.CustomerId LEFT OUTER JOIN' + @crlf")
            iSB.AppendLine("    + N'          (SELECT ji.Id, ji.HistoryId, ji.JItemRef, ji.JItemDesc, ji.JItemQuantity, ji.JItemRate, ji.JItemAmount, ji.JItemSalesTaxCode, ji.JItemGroupType, ji.JItemSortOrder, i.ListType' + @crlf")
            iSB.AppendLine("    + N'           FROM dbo.tblHistoryItem ji LEFT JOIN dbo.tblItemList i ON ji.JItemRef = i.FullName' + @crlf")
            iSB.AppendLine("    + N'           WHERE (IsNull(ji.JItemGroupType, ''Group'') = ''Group'' Or ji.JItemGroupPrint = -1) And (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null)) AS j ON h.HistoryId = j.HistoryId LEFT OUTER JOIN' + @crlf")
            ' The tax rate is looked up from the history record's tax reference, not from the
            ' customer's.
            iSB.AppendLine("    + N'      tblSalesTax AS t ON h.CItemSalesTaxRef = t.CItemSalesTaxRef LEFT OUTER JOIN' + @crlf")
            iSB.AppendLine("    + N'      tblQBTaxCodes AS tc ON j.JItemSalesTaxCode = tc.TaxCode LEFT OUTER JOIN' + @crlf")
            iSB.AppendLine("    + N'      vwBatchInvoicePaymentTotals AS p ON b.BatchInvoiceId = p.BatchInvoiceId' + @crlf")
            iSB.AppendLine("    + N'WHERE (w.Include <> 0)' + @crlf")
            iSB.AppendLine("")
            iSB.AppendLine("    exec sp_executesql @script")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            iSB.AppendLine("--Likewise for @tmpViewSummary")
            ' The summary view follows the same rule, keyed on @docreate and tracked in its own
            ' output flag.
            iSB.AppendLine("if object_id(@tmpViewSummary) is null")
            iSB.AppendLine("    select @doViewSummary = 1")
            iSB.AppendLine("else begin")
            iSB.AppendLine("    if @docreate = 1")
            iSB.AppendLine("    begin")
            iSB.AppendLine("        select @script = N'drop view ' + quotename(@tmpViewSummary)")
            iSB.AppendLine("        exec sp_executesql @script")
            iSB.AppendLine("        select @doViewSummary = 1")
            iSB.AppendLine("    end else")
            iSB.AppendLine("        select @doViewSummary = 0")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            iSB.AppendLine("if @doViewSummary = 1")
            iSB.AppendLine("begin")
            iSB.AppendLine("    set @script = ")
            iSB.AppendLine("      N'CREATE VIEW dbo.' + quotename(@tmpViewSummary) + ' AS' + @crlf")
            iSB.AppendLine("    + N'SELECT v.CustomerId, v.CName, v.SchedCallAhead, v.SchedConfirmed, v.CJobTypeRef, v.CSAddr1, v.CSAddr2, v.CSAddr3, v.CSCity, v.CSState, v.CSPostalCode, v.CContact, v.CPhone, v.CAltContact, v.CAltPhone, v.MinOfCustomDate' + @crlf")
            iSB.AppendLine("    + N', round(v.SumOfJItemAmount, 2) SumOfAmount' + @crlf")
            iSB.AppendLine("    + N', c.CJobInstructions' + @crlf")
            iSB.AppendLine("    + N', w.SchedUserId JSchedUserId, w.Balance CustomerBalance, w.SchedDate JSchedDate, w.Sort JSortOrder, w.Id WOID' + @crlf")
            ' Start and end are stored as minutes and turned into times on that base date. For
            ' example, SchedStart 510 becomes 1899-12-30 08:30.
            iSB.AppendLine("    + N', dateadd(minute, w.SchedStart, cast(''1899-12-30'' as datetime)) JStartTime --minutes as integer converted to datetime on the Access day zero date' + @crlf")
            iSB.AppendLine("    + N', dateadd(minute, w.SchedEnd, cast(''1899-12-30'' as datetime)) JEndTime' + @crlf")
            iSB.AppendLine("    + N', u.UInitial JSchedUser' + @crlf")
            iSB.AppendLine("    + N', round(jt.Total, 2) Subtotal' + @crlf")
            ' Sales tax here is computed as the taxable amount times the stored percent, rounded
            ' to two places, rather than read as a stored tax amount.
            iSB.AppendLine("    + N', round(jt.TaxableAmount * jt.SalesTaxPercent, 2) SalesTax' + @crlf")
            iSB.AppendLine("    + N'FROM dbo.' + quotename(@tmpTable) + ' w JOIN dbo.tblCustomer c ON w.CustomerId = c.CustomerId' + @crlf")
            ' vwWorkOrderSummary is LEFT-joined, so a scratch row with no summary row still
            ' appears, with NULL summary columns.
            iSB.AppendLine("    + N'LEFT JOIN dbo.vwWorkOrderSummary v ON c.CustomerId = v.CustomerId' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.tblUser u ON w.SchedUserId = u.UserId' + @crlf")
            iSB.AppendLine("    + N'LEFT JOIN dbo.vwJobTotals jt ON w.CustomerId = jt.CustomerId ' + @crlf")
            iSB.AppendLine("    + N'WHERE w.Include <> 0' + @crlf")
            iSB.AppendLine("")
            iSB.AppendLine("    exec sp_executesql @script")
            iSB.AppendLine("end")
            iSB.AppendLine("")
            iSB.AppendLine("end try begin catch")
            iSB.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' ERROR_LINE is appended to the message so the failing line survives the re-raise.
            ' Severity and state are passed through unchanged.
            iSB.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            iSB.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            iSB.AppendLine("end catch")
        End If

        ' Empty when the version check failed, because nothing was appended.
        Return iSB.ToString

    End Function

End Class
