''' <summary>
''' Builds the T-SQL text of a stored procedure that fills a report record table from a caller-named
''' input table, and returns that text only when the checked version is 1.0.195 or later. The
''' generated procedure checks the name. It then gets the record table's name by replacing
''' tmpWORptCustom in each dynamic script, so the input table and a companion table whose name ends
''' in Record must both exist. It empties the record table, reads one row of the input for a
''' HistoryId and a BatchInvoiceId, and runs one of three INSERT...SELECT forms: posted history,
''' batch invoices or live customer jobs. UPDATE statements that follow fill in the last service
''' date, totals and payments, and the batch rows depend on their order. Any error is caught and
''' raised again with its line number added.
''' </summary>
Public Class usptmpWORptCustomGetRecord
  Inherits TableBase
  ''' <summary>
  ''' Both databases are passed by reference straight to the base constructor, together with the
  ''' object name that the generated CREATE statement also uses.
  ''' </summary>
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("usptmpWORptCustomGetRecord", pSource, pTarget)
    ' The inherited IsProc flag is set here in the constructor, so it already reads True before
    ' Create_Table_Sql or any other override runs.
    IsProc = True
  End Sub
  ''' <summary>
  ''' Returns the complete CREATE PROCEDURE text, or an empty string when pCheckVerision is below
  ''' 1.0.195. The argument must parse as a System.Version, otherwise the Version constructor throws
  ''' before any SQL is built.
  ''' </summary>
  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    ' Each AppendLine below adds one line of procedure source, so the generated text keeps the
    ' line layout shown here.
    Dim sb As New System.Text.StringBuilder

    ' System.Version compares each component as a number, not as text. For example, 1.0.94 is
    ' below 1.0.195 because 94 < 195, so no SQL is produced for it. 1.0.200 passes the check.
    If New System.Version(pCheckVerision) >= New System.Version("1.0.195") Then

      ' Drop_Object is called only inside this version-gated branch and before any text is
      ' composed, so below the threshold nothing is called and nothing is returned.
      Drop_Object()
      ' The only parameter is the input table's name, which is at most 1024 characters. The record
      ' table's name is derived from it, not passed in.
      sb.AppendLine("CREATE procedure dbo.usptmpWORptCustomGetRecord(@tmpTable nvarchar(1024)) as")
      sb.AppendLine("begin try")
      sb.AppendLine("")
      sb.AppendLine("set nocount on; ")
      ' The LIKE pattern matches any name that contains a character outside letters, digits,
      ' underscore, #, @ and $. So a name with a space, dot or bracket, such as dbo.x, is rejected
      ' with a severity 16 error that jumps to the CATCH block. A temp-table name such as #rpt1
      ' passes.
      sb.AppendLine("if @tmpTable like N'%[^0-9A-Za-z_#@$]%'")
      sb.AppendLine("	raiserror (N'Invalid table name.', 16, 1);")
      ' @historyid and @batchinvoiceid are declared without values, so they stay NULL unless one
      ' of the lookups below assigns them.
      sb.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @historyid uniqueidentifier, @batchinvoiceid uniqueidentifier")
      ' @crlf ends every dynamic fragment. It also separates tokens that would otherwise run
      ' together, for example TxnDueDate and FROM, or tc.TaxCode and WHERE, which would fuse into
      ' one invalid identifier without it.
      sb.AppendLine("select @crlf = CHAR(13) + CHAR(10)")
      sb.AppendLine("")
      sb.AppendLine("set @script = ")
      sb.AppendLine("	  N'DELETE tmpWORptCustomRecord' + @crlf")
      sb.AppendLine("")
      ' replace swaps every occurrence of tmpWORptCustom, including the one inside
      ' tmpWORptCustomRecord. With @tmpTable = #rpt1 the statement becomes DELETE #rpt1Record. The
      ' same substitution is repeated before each exec below.
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      ' The record table is emptied before any insert, so rows from an earlier run with the same
      ' table are never mixed in.
      sb.AppendLine("exec sp_executesql @script")
      sb.AppendLine("")
      sb.AppendLine("set @script = ")
      ' TOP 1 without ORDER BY reads a single arbitrary row. The mode for the whole table
      ' therefore follows whatever HistoryId that one row holds. With an empty table nothing is
      ' assigned and the value stays NULL.
      sb.AppendLine("	  N'select top 1 @historyidout = HistoryId from tmpWORptCustom' + @crlf")
      sb.AppendLine("")
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      ' The OUTPUT parameter mapping copies the inner @historyidout back into the outer
      ' @historyid, which is the only way a value read by dynamic SQL reaches the procedure's own
      ' variables.
      sb.AppendLine("exec sp_executesql @script, N'@historyidout uniqueidentifier OUTPUT', @historyidout = @historyid OUTPUT")
      sb.AppendLine("")
      sb.AppendLine("set @script = ")
      ' The same one-row check as for HistoryId, applied to BatchInvoiceId. It always runs, but it
      ' decides the branch only when no HistoryId was found.
      sb.AppendLine("	  N'select top 1 @batchinvoiceidout = BatchInvoiceId from tmpWORptCustom' + @crlf")
      sb.AppendLine("")
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      sb.AppendLine("exec sp_executesql @script, N'@batchinvoiceidout uniqueidentifier OUTPUT', @batchinvoiceidout = @batchinvoiceid OUTPUT")
      sb.AppendLine("")
      ' HistoryId takes precedence. If both ids were found, the batch branch is never reached.
      sb.AppendLine("if @historyid is not null")
      sb.AppendLine("begin")
      sb.AppendLine("	set @script = ")
      ' The INSERT column list must line up position by position with the SELECT list below, not
      ' by name. This list includes HistoryId but not BatchInvoiceId.
      sb.AppendLine("		  N'INSERT INTO tmpWORptCustomRecord' + @crlf")
      sb.AppendLine("		+ N'  (CustomerId, ParentId, CListID, CEditSequence, Converted, CConvertedCListID, ConvertedToId, CStatus, CName, CIsActive, CClass, CCompanyName, CSalutation, CFirstName, CMiddleName, ' + @crlf")
      sb.AppendLine("		+ N'  CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry, CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, CPhone, ' + @crlf")
      sb.AppendLine("		+ N'  CAltPhone, CFax, CEMail, CContact, CAltContact, CTypeRef, CTermsRef, CSalesRepRef, CPreferredSendMethod, COpenBalance, CSalesTaxCodeRef, CItemSalesTaxRef, CResaleNumber, ' + @crlf")
      sb.AppendLine("		+ N'  CAccountNumber, CCreditLimit, CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobCustPO, CJobDesc, CJobTypeRef, CJobInvoice, CJobInstructions, CMemo, ' + @crlf")
      sb.AppendLine("		+ N'  CTargetPest, CMktgAllow, MarketingId, SchedUserId, SchedDate, SchedStart, SchedEnd, SchedRecur, SchedRecurOpt1, SchedRecurOpt2, SchedRecurDesc, SchedCallAhead, SchedConfirmed, ' + @crlf")
      sb.AppendLine("		+ N'  SchedWaitingList, SchedWaitingListInst, SchedColor, CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12, JUDF1, JUDF2, JUDF3, JUDF4, JUDF5, ' + @crlf")
      sb.AppendLine("		+ N'  JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12, CCreateDateTime, CCreateUser, CJobBillType, CWebLogin, CWebPwd, RecordType, CFullName, TmTravelStart, TmTravelEnd, ' + @crlf")
      sb.AppendLine("		+ N'  TmTravelMins, TmTravelDesc, TmJobStart, TmJobEnd, TmJobMins, TmJobDesc, TmOtherStart, TmOtherEnd, TmOtherMins, TmOtherDesc, CARAccount, CAlertColor, CAlertMessage, CLocation, ' + @crlf")
      sb.AppendLine("		+ N'  CMapCode, CSignature, Deleted, CPriceLevel, SOTxnID, SOEditSequence, CLatitude, CLongitude, CCounter, CParentRefID, HistoryId, SchedUser, CMktgCampaign, JICounter, JItemRef, JItemDesc, ' + @crlf")
      sb.AppendLine("		+ N'  JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemSortOrder, JItemClass, JItemPrintOnWO, JItemGroupType, JItemGroup, JItemType, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, ' + @crlf")
      sb.AppendLine("		+ N'  JItemUDF5, JItemUDF6, JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, ckInclude, TaxRate, TaxableAmount, CustomerBalance, JSortOrder, JSchedUser, JSchedDate, ' + @crlf")
      sb.AppendLine("		+ N'  JStartTime, JEndTime, NextJobDate, LastServiceDate, CompleteDate, Subtotal, SalesTax, PaymentTotal, TxnDate, TxnDueDate)' + @crlf")
      sb.AppendLine("	set @script = @script + ")
      ' In this branch c is a tblHistory row, not a customer. Many customer and scheduling columns
      ' are filled with constants, for example CIsActive -1 and RecordType 2, instead of stored
      ' values.
      sb.AppendLine("	      N'SELECT c.CustomerId, c.ParentId, c.CListID, Null AS CEditSequence, 0 AS Converted, Null AS CConvertedCListID, Null AS ConvertedToId, Null AS CStatus, c.CName, -1 AS CIsActive, c.CClass, c.CCompanyName, c.CSalutation, c.CFirstName, ' + @crlf")
      sb.AppendLine("		+ N'  c.CMiddleName, c.CLastName, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, ' + @crlf")
      sb.AppendLine("		+ N'  c.CSPostalCode, c.CSCountry, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.CPreferredSendMethod, 0 AS COpenBalance, ' + @crlf")
      sb.AppendLine("		+ N'  c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CResaleNumber, c.CAccountNumber, c.CCreditLimit, parent.CNote, c.CJobStatus, c.CJobStartDate, c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, ' + @crlf")
      ' SchedDate keeps only the date part of ScheduledStart, while SchedStart and SchedEnd are
      ' set to 0. The actual times go to JStartTime and JEndTime further down.
      sb.AppendLine("		+ N'  c.CJobCustPO, c.CJobDesc, c.CJobTypeRef, c.CJobInvoice, c.CJobInstructions, c.CMemo, c.CTargetPest, c.CMktgAllow, Null AS MarketingId, 0 AS SchedUserId, dbo.fnDateOnly(c.ScheduledStart) AS SchedDate, 0 AS SchedStart, 0 AS SchedEnd, ' + @crlf")
      sb.AppendLine("		+ N'  c.CompleteRecur, c.CompleteRecurOpt1, c.CompleteRecurOpt2, c.CompleteRecurDesc, 0 AS SchedCallAhead, 0 AS SchedConfirmed, 0 AS SchedWaitingList, Null AS SchedWaitingListInst, 0 AS SchedColor, parent.CUDF1, ' + @crlf")
      sb.AppendLine("		+ N'  parent.CUDF2, parent.CUDF3, parent.CUDF4, parent.CUDF5, parent.CUDF6, parent.CUDF7, parent.CUDF8, parent.CUDF9, parent.CUDF10, parent.CUDF11, parent.CUDF12, c.JUDF1, c.JUDF2, ' + @crlf")
      ' Because the mapping is by position, HistoryTimestamp lands in CCreateDateTime and PostedBy
      ' lands in CCreateUser.
      sb.AppendLine("		+ N'  c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12, c.HistoryTimestamp, c.PostedBy, c.CJobBillType, Null AS CWebLogin, Null AS CWebPwd, 2 AS RecordType, ' + @crlf")
      sb.AppendLine("		+ N'  Null AS CFullName, c.TmTravelStart, c.TmTravelEnd, c.TmTravelMins, c.TmTravelDesc, c.TmJobStart, c.TmJobEnd, c.TmJobMins, c.TmJobDesc, c.TmOtherStart, c.TmOtherEnd, c.TmOtherMins, ' + @crlf")
      sb.AppendLine("		+ N'  c.TmOtherDesc, Null AS CARAccount, 0 AS CAlertColor, Null AS CAlertMessage, c.CLocation, c.CMapCode, c.CSignature, 0 AS Deleted, c.CPriceLevel, Null AS SOTxnID, Null AS SOEditSequence, 0 AS CLatitude, 0 AS CLongitude, ' + @crlf")
      ' CCounter repeats the history's CustomerId, and CParentRefID is the joined parent
      ' customer's id. HistoryId comes from the input row, which by the join equals c.HistoryId.
      sb.AppendLine("		+ N'  c.CustomerId AS CCounter, parent.CustomerId AS CParentRefID, tmp.HistoryId, c.CompleteUser AS SchedUser, c.CMktgCampaign, ji.Id AS JICounter, ji.JItemRef, ji.JItemDesc, ' + @crlf")
      sb.AppendLine("		+ N'  ji.JItemQuantity, ji.JItemRate, ji.JItemAmount, ji.JItemSalesTaxCode, ji.JItemSortOrder, ji.JItemClass, -1 AS JItemPrintOnWO, ji.JItemGroupType, ji.JItemGroup, i.ListType JItemType, ji.JItemUDF1, ji.JItemUDF2, ji.JItemUDF3, ' + @crlf")
      ' COALESCE gives a TaxRate of 0 when no tblSalesTax row matches the history's sales tax
      ' reference.
      sb.AppendLine("		+ N'  ji.JItemUDF4, ji.JItemUDF5, ji.JItemUDF6, ji.JItemUDF7, ji.JItemUDF8, ji.JItemUDF9, ji.JItemUDF10, ji.JItemUDF11, ji.JItemUDF12, tmp.Include AS ckInclude, COALESCE (tax.CItemSalesTaxPercent, ' + @crlf")
      ' CASE tc.IsTaxable WHEN 0 zeroes the amount only on an explicit 0. An unmatched tax code
      ' yields NULL, falls to ELSE, and counts as taxable. For an item amount of 50: IsTaxable 0
      ' gives 0, and IsTaxable NULL gives 50.
      sb.AppendLine("		+ N'  0) AS TaxRate, CASE tc.IsTaxable WHEN 0 THEN 0 ELSE ji.JItemAmount END AS TaxableAmount, tmp.Balance AS CustomerBalance, tmp.Sort AS JSortOrder, c.CompleteUser AS JSchedUser, ' + @crlf")
      sb.AppendLine("		+ N'  dbo.fnDateOnly(c.ScheduledStart) AS JSchedDate, dbo.fnTimeOnly(c.ScheduledStart) AS JStartTime, dbo.fnTimeOnly(c.ScheduledEnd) AS JEndTime, ' + @crlf")
      sb.AppendLine("		+ N'  vwJobNextCustomDate.MinOfCustomDate AS NextJobDate, NULL AS LastServiceDate, c.CompleteDate, c.TxnSubtotal AS Subtotal, c.TxnSalesTaxTotal AS SalesTax, 0 AS PaymentTotal, c.TxnDate, c.TxnDueDate' + @crlf")
      sb.AppendLine("	set @script = @script + ")
      ' The inner joins require a matching history row and parent customer, so input rows without
      ' them are dropped. The left join to items yields one output row per history item, or a
      ' single row with NULL item columns when there are none.
      sb.AppendLine("	      N'FROM tmpWORptCustom AS tmp INNER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblHistory AS c ON tmp.HistoryId = c.HistoryId INNER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblCustomer AS parent ON parent.CustomerId = c.ParentId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblHistoryItem AS ji ON c.HistoryId = ji.HistoryId LEFT OUTER JOIN' + @crlf")
      ' Items are matched to the item list by full name. An unmatched item keeps NULL ListType and
      ' GroupItemOrder, and a NULL GroupItemOrder passes the filter below.
      sb.AppendLine("		+ N'  tblItemList AS i ON ji.JItemRef = i.FullName LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblSalesTax AS tax ON c.CItemSalesTaxRef = tax.CItemSalesTaxRef LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  vwJobNextCustomDate ON c.CustomerId = vwJobNextCustomDate.CustomerId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblQBTaxCodes AS tc ON ji.JItemSalesTaxCode = tc.TaxCode' + @crlf")
      ' AND binds tighter than OR, so this reads as (included AND group type 'Group' or NULL AND
      ' order 0/1/NULL) OR (included AND JItemGroupPrint = -1 AND order 0/1/NULL). The doubled
      ' quotes are one escaped quote inside the dynamic literal. A history with no items passes
      ' through its NULLs, and any item with a GroupItemOrder of 2 or more is always excluded.
      sb.AppendLine("		+ N'WHERE (tmp.Include <> 0) AND (ji.JItemGroupType = ''Group'' OR ji.JItemGroupType IS NULL) AND' + @crlf")
      sb.AppendLine("		+ N'  (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null) OR' + @crlf")
      sb.AppendLine("		+ N'  (tmp.Include <> 0) AND (ji.JItemGroupPrint = - 1) AND' + @crlf")
      sb.AppendLine("		+ N'  (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null)' + @crlf")
      sb.AppendLine("end ")
      ' Batch mode is reached only when no HistoryId was found but a BatchInvoiceId was.
      sb.AppendLine("else if @batchinvoiceid is not null")
      sb.AppendLine("begin")
      sb.AppendLine("	set @script = ")
      sb.AppendLine("		  N'INSERT INTO tmpWORptCustomRecord' + @crlf")
      sb.AppendLine("		+ N'  (CustomerId, ParentId, CListID, CEditSequence, Converted, CConvertedCListID, ConvertedToId, CStatus, CName, CIsActive, CClass, CCompanyName, CSalutation, CFirstName, CMiddleName, ' + @crlf")
      sb.AppendLine("		+ N'  CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry, CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, CPhone, ' + @crlf")
      sb.AppendLine("		+ N'  CAltPhone, CFax, CEMail, CContact, CAltContact, CTypeRef, CTermsRef, CSalesRepRef, CPreferredSendMethod, COpenBalance, CSalesTaxCodeRef, CItemSalesTaxRef, CResaleNumber, ' + @crlf")
      sb.AppendLine("		+ N'  CAccountNumber, CCreditLimit, CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobCustPO, CJobDesc, CJobTypeRef, CJobInvoice, CJobInstructions, CMemo, ' + @crlf")
      sb.AppendLine("		+ N'  CTargetPest, CMktgAllow, MarketingId, SchedUserId, SchedDate, SchedStart, SchedEnd, SchedRecur, SchedRecurOpt1, SchedRecurOpt2, SchedRecurDesc, SchedCallAhead, SchedConfirmed, ' + @crlf")
      sb.AppendLine("		+ N'  SchedWaitingList, SchedWaitingListInst, SchedColor, CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12, JUDF1, JUDF2, JUDF3, JUDF4, JUDF5, ' + @crlf")
      sb.AppendLine("		+ N'  JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12, CCreateDateTime, CCreateUser, CJobBillType, CWebLogin, CWebPwd, RecordType, CFullName, TmTravelStart, TmTravelEnd, ' + @crlf")
      sb.AppendLine("		+ N'  TmTravelMins, TmTravelDesc, TmJobStart, TmJobEnd, TmJobMins, TmJobDesc, TmOtherStart, TmOtherEnd, TmOtherMins, TmOtherDesc, CARAccount, CAlertColor, CAlertMessage, CLocation, ' + @crlf")
      ' This column list adds BatchInvoiceId after HistoryId, so batch rows carry both ids. The
      ' payment updates at the end rely on that.
      sb.AppendLine("		+ N'  CMapCode, CSignature, Deleted, CPriceLevel, SOTxnID, SOEditSequence, CLatitude, CLongitude, CCounter, CParentRefID, HistoryId, BatchInvoiceId, SchedUser, CMktgCampaign, JICounter, JItemRef, JItemDesc, ' + @crlf")
      sb.AppendLine("		+ N'  JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemSortOrder, JItemClass, JItemPrintOnWO, JItemGroupType, JItemGroup, JItemType, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, ' + @crlf")
      sb.AppendLine("		+ N'  JItemUDF5, JItemUDF6, JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, ckInclude, TaxRate, TaxableAmount, CustomerBalance, JSortOrder, JSchedUser, JSchedDate, ' + @crlf")
      sb.AppendLine("		+ N'  JStartTime, JEndTime, NextJobDate, LastServiceDate, CompleteDate, Subtotal, SalesTax, PaymentTotal, TxnDate, TxnDueDate)' + @crlf")
      sb.AppendLine("	set @script = @script + ")
      ' Here j is the history record inside the batch, c is the customer on the batch invoice, and
      ' job is the history's own customer. Name and address come from c, and job fields come from
      ' j.
      sb.AppendLine("		  N'SELECT j.CustomerId, j.ParentId, j.CListID, NULL AS CEditSequence, 0 AS Converted, NULL AS CConvertedCListID, NULL AS ConvertedToId, NULL AS CStatus, c.CName, - 1 AS CIsActive, c.CClass, ' + @crlf")
      sb.AppendLine("		+ N'  c.CCompanyName, c.CSalutation, c.CFirstName, c.CMiddleName, c.CLastName, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry, c.CSAddr1, ' + @crlf")
      sb.AppendLine("		+ N'  c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef, c.CSalesRepRef, ' + @crlf")
      sb.AppendLine("		+ N'  c.CPreferredSendMethod, 0 AS COpenBalance, c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CResaleNumber, c.CAccountNumber, c.CCreditLimit, parent.CNote, j.CJobStatus, j.CJobStartDate, ' + @crlf")
      ' By position, b.TxnNumber fills the CJobInvoice column, so batch rows show the batch
      ' invoice number there.
      sb.AppendLine("		+ N'  j.CJobProjEndDate, j.CJobEndDate, j.CJobPO, j.CJobCustPO, j.CJobDesc, j.CJobTypeRef, b.TxnNumber, j.CJobInstructions, j.CMemo, j.CTargetPest, j.CMktgAllow, NULL AS MarketingId, ' + @crlf")
      sb.AppendLine("		+ N'  0 AS SchedUserId, dbo.fnDateOnly(j.ScheduledStart) AS SchedDate, 0 AS SchedStart, 0 AS SchedEnd, j.CompleteRecur, j.CompleteRecurOpt1, j.CompleteRecurOpt2, j.CompleteRecurDesc, ' + @crlf")
      sb.AppendLine("		+ N'  0 AS SchedCallAhead, 0 AS SchedConfirmed, 0 AS SchedWaitingList, NULL AS SchedWaitingListInst, 0 AS SchedColor, parent.CUDF1, parent.CUDF2, parent.CUDF3, parent.CUDF4, parent.CUDF5, ' + @crlf")
      sb.AppendLine("		+ N'  parent.CUDF6, parent.CUDF7, parent.CUDF8, parent.CUDF9, parent.CUDF10, parent.CUDF11, parent.CUDF12, j.JUDF1, j.JUDF2, j.JUDF3, j.JUDF4, j.JUDF5, j.JUDF6, j.JUDF7, j.JUDF8, j.JUDF9, ' + @crlf")
      sb.AppendLine("		+ N'  j.JUDF10, j.JUDF11, j.JUDF12, j.HistoryTimestamp, j.PostedBy, j.CJobBillType, NULL AS CWebLogin, NULL AS CWebPwd, 2 AS RecordType, job.CFullName, j.TmTravelStart, j.TmTravelEnd, ' + @crlf")
      sb.AppendLine("		+ N'  j.TmTravelMins, j.TmTravelDesc, j.TmJobStart, j.TmJobEnd, j.TmJobMins, j.TmJobDesc, j.TmOtherStart, j.TmOtherEnd, j.TmOtherMins, j.TmOtherDesc, NULL AS CARAccount, 0 AS CAlertColor, NULL ' + @crlf")
      sb.AppendLine("		+ N'  AS CAlertMessage, j.CLocation, j.CMapCode, j.CSignature, 0 AS Deleted, j.CPriceLevel, NULL AS SOTxnID, NULL AS SOEditSequence, 0 AS CLatitude, 0 AS CLongitude, j.CustomerId AS CCounter, ' + @crlf")
      sb.AppendLine("		+ N'  parent.CustomerId AS CParentRefID, j.HistoryId, tmp.BatchInvoiceId, j.CompleteUser AS SchedUser, j.CMktgCampaign, ji.Id AS JICounter, ji.JItemRef, ji.JItemDesc, ji.JItemQuantity, ji.JItemRate, ji.JItemAmount, ' + @crlf")
      sb.AppendLine("		+ N'  ji.JItemSalesTaxCode, ji.JItemSortOrder, ji.JItemClass, - 1 AS JItemPrintOnWO, ji.JItemGroupType, ji.JItemGroup, i.ListType JItemType, ji.JItemUDF1, ji.JItemUDF2, ji.JItemUDF3, ji.JItemUDF4, ji.JItemUDF5, ji.JItemUDF6, ' + @crlf")
      sb.AppendLine("		+ N'  ji.JItemUDF7, ji.JItemUDF8, ji.JItemUDF9, ji.JItemUDF10, ji.JItemUDF11, ji.JItemUDF12, tmp.Include AS ckInclude, COALESCE (tax.CItemSalesTaxPercent, 0) AS TaxRate, ' + @crlf")
      sb.AppendLine("		+ N'  CASE tc.IsTaxable WHEN 0 THEN 0 ELSE ji.JItemAmount END AS TaxableAmount, tmp.Balance AS CustomerBalance, tmp.Sort AS JSortOrder, j.CompleteUser AS JSchedUser, ' + @crlf")
      sb.AppendLine("		+ N'  dbo.fnDateOnly(j.ScheduledStart) AS JSchedDate, dbo.fnTimeOnly(j.ScheduledStart) AS JStartTime, dbo.fnTimeOnly(j.ScheduledEnd) AS JEndTime, ' + @crlf")
      ' Subtotal, sales tax and transaction dates come from the batch invoice itself. Every
      ' history row in the same batch therefore repeats the same batch totals.
      sb.AppendLine("		+ N'  vwJobNextCustomDate.MinOfCustomDate AS NextJobDate, NULL AS LastServiceDate, j.CompleteDate, b.Total AS Subtotal, b.SalesTaxAmount AS SalesTax, 0 AS PaymentTotal, b.TxnDate, b.TxnDueDate' + @crlf")
      sb.AppendLine("	set @script = @script + ")
      ' The query starts from tblBatchInvoice and goes through tblBatchInvoiceHistory, giving one
      ' row per history in the batch, times its items.
      sb.AppendLine("		  N'FROM tblBatchInvoice AS b INNER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tmpWORptCustom AS tmp ON b.BatchInvoiceId = tmp.BatchInvoiceId INNER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblBatchInvoiceHistory AS bh ON b.BatchInvoiceId = bh.BatchInvoiceId INNER JOIN' + @crlf")
      ' This nested join first pairs each parent with its histories and then joins that result to
      ' bh by HistoryId. Both steps are inner joins, so a history without a parent customer drops
      ' out.
      sb.AppendLine("		+ N'  tblCustomer AS parent INNER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblHistory AS j ON parent.CustomerId = j.ParentId ON bh.HistoryId = j.HistoryId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblCustomer AS job ON j.CustomerId = job.CustomerId LEFT OUTER JOIN' + @crlf")
      ' A left join on the batch's CustomerId. When it finds no customer, the name and address
      ' columns taken from c are NULL, but the row is kept.
      sb.AppendLine("		+ N'  tblCustomer AS c ON b.CustomerId = c.CustomerId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblHistoryItem AS ji ON j.HistoryId = ji.HistoryId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblItemList AS i ON ji.JItemRef = i.FullName LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblSalesTax AS tax ON j.CItemSalesTaxRef = tax.CItemSalesTaxRef LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  vwJobNextCustomDate ON j.CustomerId = vwJobNextCustomDate.CustomerId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblQBTaxCodes AS tc ON ji.JItemSalesTaxCode = tc.TaxCode' + @crlf")
      sb.AppendLine("		+ N'WHERE (tmp.Include <> 0) AND (ji.JItemGroupType = ''Group'' OR ji.JItemGroupType IS NULL) AND' + @crlf")
      sb.AppendLine("		+ N'  (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null) OR' + @crlf")
      sb.AppendLine("		+ N'  (tmp.Include <> 0) AND (ji.JItemGroupPrint = - 1) AND' + @crlf")
      sb.AppendLine("		+ N'  (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null)' + @crlf")
      sb.AppendLine("end ")
      ' The fallback runs when neither id was found, including when the input table is empty. It
      ' reports live customer jobs from tblCustomer.
      sb.AppendLine("else")
      sb.AppendLine("begin")
      sb.AppendLine("	set @script = ")
      sb.AppendLine("	      N'INSERT INTO tmpWORptCustomRecord' + @crlf")
      sb.AppendLine("		+ N'  (CustomerId, ParentId, CListID, CEditSequence, Converted, CConvertedCListID, ConvertedToId, CStatus, CName, CIsActive, CClass, CCompanyName, CSalutation, CFirstName, CMiddleName, ' + @crlf")
      sb.AppendLine("		+ N'  CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry, CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, CPhone, ' + @crlf")
      sb.AppendLine("		+ N'  CAltPhone, CFax, CEMail, CContact, CAltContact, CTypeRef, CTermsRef, CSalesRepRef, CPreferredSendMethod, COpenBalance, CSalesTaxCodeRef, CItemSalesTaxRef, CResaleNumber, ' + @crlf")
      sb.AppendLine("		+ N'  CAccountNumber, CCreditLimit, CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobCustPO, CJobDesc, CJobTypeRef, CJobInvoice, CJobInstructions, CMemo, ' + @crlf")
      sb.AppendLine("		+ N'  CTargetPest, CMktgAllow, MarketingId, SchedUserId, SchedDate, SchedStart, SchedEnd, SchedRecur, SchedRecurOpt1, SchedRecurOpt2, SchedRecurDesc, SchedCallAhead, SchedConfirmed, ' + @crlf")
      sb.AppendLine("		+ N'  SchedWaitingList, SchedWaitingListInst, SchedColor, CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12, JUDF1, JUDF2, JUDF3, JUDF4, JUDF5, ' + @crlf")
      sb.AppendLine("		+ N'  JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12, CCreateDateTime, CCreateUser, CJobBillType, CWebLogin, CWebPwd, RecordType, CFullName, TmTravelStart, TmTravelEnd, ' + @crlf")
      sb.AppendLine("		+ N'  TmTravelMins, TmTravelDesc, TmJobStart, TmJobEnd, TmJobMins, TmJobDesc, TmOtherStart, TmOtherEnd, TmOtherMins, TmOtherDesc, CARAccount, CAlertColor, CAlertMessage, CLocation, ' + @crlf")
      ' HistoryId and BatchInvoiceId are left out of this list, so these rows are not given those
      ' ids by this insert.
      sb.AppendLine("		+ N'  CMapCode, CSignature, Deleted, CPriceLevel, SOTxnID, SOEditSequence, CLatitude, CLongitude, CCounter, CParentRefID, SchedUser, CMktgCampaign, JICounter, JItemRef, JItemDesc, ' + @crlf")
      sb.AppendLine("		+ N'  JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemSortOrder, JItemClass, JItemPrintOnWO, JItemGroupType, JItemGroup, JItemType, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, ' + @crlf")
      sb.AppendLine("		+ N'  JItemUDF5, JItemUDF6, JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, ckInclude, TaxRate, TaxableAmount, CustomerBalance, JSortOrder, JSchedUser, JSchedDate, ' + @crlf")
      sb.AppendLine("		+ N'  JStartTime, JEndTime, NextJobDate, LastServiceDate, CompleteDate, Subtotal, SalesTax, PaymentTotal, TxnDate, TxnDueDate)' + @crlf")
      sb.AppendLine("set @script = @script + ")
      ' Unlike the history and batch forms, this form copies the stored customer and scheduling
      ' values directly instead of using constants.
      sb.AppendLine("	      N'SELECT c.CustomerId, c.ParentId, c.CListID, c.CEditSequence, c.Converted, c.CConvertedCListID, c.ConvertedToId, c.CStatus, c.CName, c.CIsActive, c.CClass, c.CCompanyName, c.CSalutation, c.CFirstName, ' + @crlf")
      sb.AppendLine("		+ N'  c.CMiddleName, c.CLastName, c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry, c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, ' + @crlf")
      sb.AppendLine("		+ N'  c.CSPostalCode, c.CSCountry, c.CPhone, c.CAltPhone, c.CFax, c.CEMail, c.CContact, c.CAltContact, c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.CPreferredSendMethod, c.COpenBalance, ' + @crlf")
      sb.AppendLine("		+ N'  c.CSalesTaxCodeRef, c.CItemSalesTaxRef, c.CResaleNumber, c.CAccountNumber, c.CCreditLimit, parent.CNote, c.CJobStatus, c.CJobStartDate, c.CJobProjEndDate, c.CJobEndDate, c.CJobPO, ' + @crlf")
      sb.AppendLine("		+ N'  c.CJobCustPO, c.CJobDesc, c.CJobTypeRef, c.CJobInvoice, c.CJobInstructions, c.CMemo, c.CTargetPest, c.CMktgAllow, c.MarketingId, c.SchedUserId, c.SchedDate, c.SchedStart, c.SchedEnd, ' + @crlf")
      sb.AppendLine("		+ N'  c.SchedRecur, c.SchedRecurOpt1, c.SchedRecurOpt2, c.SchedRecurDesc, c.SchedCallAhead, c.SchedConfirmed, c.SchedWaitingList, c.SchedWaitingListInst, c.SchedColor, parent.CUDF1, ' + @crlf")
      sb.AppendLine("		+ N'  parent.CUDF2, parent.CUDF3, parent.CUDF4, parent.CUDF5, parent.CUDF6, parent.CUDF7, parent.CUDF8, parent.CUDF9, parent.CUDF10, parent.CUDF11, parent.CUDF12, c.JUDF1, c.JUDF2, ' + @crlf")
      sb.AppendLine("		+ N'  c.JUDF3, c.JUDF4, c.JUDF5, c.JUDF6, c.JUDF7, c.JUDF8, c.JUDF9, c.JUDF10, c.JUDF11, c.JUDF12, c.CCreateDateTime, c.CCreateUser, c.CJobBillType, c.CWebLogin, c.CWebPwd, c.RecordType, ' + @crlf")
      sb.AppendLine("		+ N'  c.CFullName, c.TmTravelStart, c.TmTravelEnd, c.TmTravelMins, c.TmTravelDesc, c.TmJobStart, c.TmJobEnd, c.TmJobMins, c.TmJobDesc, c.TmOtherStart, c.TmOtherEnd, c.TmOtherMins, ' + @crlf")
      sb.AppendLine("		+ N'  c.TmOtherDesc, c.CARAccount, c.CAlertColor, c.CAlertMessage, c.CLocation, c.CMapCode, c.CSignature, c.Deleted, c.CPriceLevel, c.SOTxnID, c.SOEditSequence, c.CLatitude, c.CLongitude, ' + @crlf")
      ' SchedUser and CMktgCampaign are looked up through left joins, so an unknown user or
      ' marketing id gives NULL rather than dropping the row.
      sb.AppendLine("		+ N'  c.CustomerId AS CCounter, parent.CustomerId AS CParentRefID, tblUser.UInitial AS SchedUser, tblMarketing.MCampaign AS CMktgCampaign, ji.Id AS JICounter, ji.JItemRef, ji.JItemDesc, ' + @crlf")
      sb.AppendLine("		+ N'  ji.JItemQuantity, ji.JItemRate, ji.JItemAmount, ji.JItemSalesTaxCode, ji.JItemSortOrder, ji.JItemClass, ji.JItemPrintOnWO, ji.JItemGroupType, ji.JItemGroup, i.ListType JItemType, ji.JItemUDF1, ji.JItemUDF2, ji.JItemUDF3, ' + @crlf")
      sb.AppendLine("		+ N'  ji.JItemUDF4, ji.JItemUDF5, ji.JItemUDF6, ji.JItemUDF7, ji.JItemUDF8, ji.JItemUDF9, ji.JItemUDF10, ji.JItemUDF11, ji.JItemUDF12, tmp.Include AS ckInclude, COALESCE (tax.CItemSalesTaxPercent, ' + @crlf")
      sb.AppendLine("		+ N'  0) AS TaxRate, CASE tc.IsTaxable WHEN 0 THEN 0 ELSE ji.JItemAmount END AS TaxableAmount, tmp.Balance AS CustomerBalance, tmp.Sort AS JSortOrder, juser.UInitial AS JSchedUser, ' + @crlf")
      ' The job schedule date and times come from the input row, not from the customer. The times
      ' are passed through fnFormatTime12Hour, while the history and batch forms use fnTimeOnly.
      sb.AppendLine("		+ N'  tmp.SchedDate AS JSchedDate, dbo.fnFormatTime12Hour(tmp.SchedStart) AS JStartTime, dbo.fnFormatTime12Hour(tmp.SchedEnd) AS JEndTime, ' + @crlf")
      ' Subtotal, SalesTax and PaymentTotal start at 0 and are replaced by the updates that
      ' follow. TxnDate is today, and the due date is derived from today and the customer's terms.
      sb.AppendLine("		+ N'  vwJobNextCustomDate.MinOfCustomDate AS NextJobDate, NULL AS LastServiceDate, c.CompletedDate AS CompleteDate, 0 AS Subtotal, 0 AS SalesTax, 0 AS PaymentTotal, dbo.fnToday() AS TxnDate, dbo.fnGetDueDate(dbo.fnToday(), c.CTermsRef) AS TxnDueDate' + @crlf")
      sb.AppendLine("set @script = @script + ")
      sb.AppendLine("	      N'FROM tmpWORptCustom AS tmp INNER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblCustomer AS c ON tmp.CustomerId = c.CustomerId INNER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblCustomer AS parent ON parent.CustomerId = c.ParentId INNER JOIN' + @crlf")
      ' This join is an inner join, so an input row whose SchedUserId matches no tblUser row
      ' produces nothing.
      sb.AppendLine("		+ N'  tblUser AS juser ON tmp.SchedUserId = juser.UserId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblMarketing ON c.MarketingId = tblMarketing.MarketingId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblUser ON c.SchedUserId = tblUser.UserId LEFT OUTER JOIN' + @crlf")
      ' Job items are reached through vwIncludedJobItems and then tblJobItem by Id, rather than
      ' through tblHistoryItem as in the other forms.
      sb.AppendLine("		+ N'  vwIncludedJobItems AS iji ON c.CustomerId = iji.CustomerId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblJobItem AS ji ON iji.Id = ji.Id LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblItemList AS i ON ji.JItemRef = i.FullName LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblSalesTax AS tax ON c.CItemSalesTaxRef = tax.CItemSalesTaxRef LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  vwJobNextCustomDate ON c.CustomerId = vwJobNextCustomDate.CustomerId LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("		+ N'  tblQBTaxCodes AS tc ON ji.JItemSalesTaxCode = tc.TaxCode' + @crlf")
      sb.AppendLine("		+ N'WHERE (tmp.Include <> 0) AND (ji.JItemGroupType = ''Group'' OR ji.JItemGroupType IS NULL) AND' + @crlf")
      sb.AppendLine("		+ N'  (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null) OR' + @crlf")
      sb.AppendLine("		+ N'  (tmp.Include <> 0) AND (ji.JItemGroupPrint = - 1) AND' + @crlf")
      sb.AppendLine("		+ N'  (i.GroupItemOrder in (0, 1) Or i.GroupItemOrder is null)' + @crlf")
      sb.AppendLine("end")
      sb.AppendLine("")
      ' A single substitution and exec runs whichever branch built @script. Every branch assigns
      ' the full statement, so one exec always suffices.
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      sb.AppendLine("exec sp_executesql @script")
      sb.AppendLine("    ")
      sb.AppendLine("set @script = ")
      ' This runs for every row regardless of branch. Here the alias tmp refers to the Record
      ' table, and the table name is substituted just as before.
      sb.AppendLine("	  N'UPDATE tmpWORptCustomRecord' + @crlf")
      ' Because of the LEFT OUTER JOIN, a row whose ParentId has no match in vwLastServiceDate is
      ' set to NULL, which the insert had already left it as.
      sb.AppendLine("	+ N'SET LastServiceDate = vwLastServiceDate.MaxOfCompleteDate' + @crlf")
      sb.AppendLine("	+ N'FROM tmpWORptCustomRecord AS tmp LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("	+ N'  vwLastServiceDate ON tmp.ParentId = vwLastServiceDate.ParentId' + @crlf")
      sb.AppendLine("	")
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      sb.AppendLine("exec sp_executesql @script")
      sb.AppendLine("                      ")
      sb.AppendLine("--History invoices, batch invoices and contract invoices should already have subtotal and sales tax amount, no need to update.")
      sb.AppendLine("set @script = ")
      sb.AppendLine("	  N'UPDATE tmpWORptCustomRecord' + @crlf")
      ' Rows that pass the WHERE but have no vwJobTotals match get NULL, overwriting the 0 that
      ' the job insert wrote.
      sb.AppendLine("	+ N'SET Subtotal = vwJobTotals.Total, SalesTax = vwJobTotals.SalesTaxAmount' + @crlf")
      sb.AppendLine("	+ N'FROM tmpWORptCustomRecord AS tmp LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("	+ N'  vwJobTotals ON tmp.CustomerId = vwJobTotals.CustomerId' + @crlf")
      ' The filter selects only rows whose three ids are all NULL. History and batch rows keep the
      ' totals copied during insert.
      sb.AppendLine("	+ N'WHERE (tmp.HistoryId IS NULL) AND (tmp.BatchInvoiceId IS NULL) AND (tmp.ContractId IS NULL)' + @crlf")
      sb.AppendLine("")
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      sb.AppendLine("exec sp_executesql @script")
      sb.AppendLine("                      ")
      sb.AppendLine("--Update payment totals for jobs.")
      sb.AppendLine("set @script = ")
      sb.AppendLine("	  N'UPDATE tmpWORptCustomRecord' + @crlf")
      ' isnull turns a job without payments into 0 instead of NULL.
      sb.AppendLine("	+ N'SET PaymentTotal = isnull(vwJobPaymentTotals.PaymentTotal, 0)' + @crlf")
      sb.AppendLine("	+ N'FROM tmpWORptCustomRecord AS tmp LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("	+ N'  vwJobPaymentTotals ON tmp.CustomerId = vwJobPaymentTotals.CustomerId' + @crlf")
      sb.AppendLine("	+ N'WHERE (tmp.HistoryId IS NULL) AND (tmp.BatchInvoiceId IS NULL) AND (tmp.ContractId IS NULL)' + @crlf")
      sb.AppendLine("")
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      sb.AppendLine("exec sp_executesql @script")
      sb.AppendLine("                      ")
      sb.AppendLine("--Update payment totals for history.")
      sb.AppendLine("set @script = ")
      sb.AppendLine("	  N'UPDATE tmpWORptCustomRecord' + @crlf")
      ' This step runs for every row with a HistoryId, including batch rows, which carry
      ' j.HistoryId.
      sb.AppendLine("	+ N'SET PaymentTotal = isnull(vwHistoryPaymentTotals.PaymentTotal, 0)' + @crlf")
      sb.AppendLine("	+ N'FROM tmpWORptCustomRecord AS tmp LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("	+ N'  vwHistoryPaymentTotals ON tmp.HistoryId = vwHistoryPaymentTotals.HistoryId' + @crlf")
      sb.AppendLine("	+ N'WHERE tmp.HistoryId IS NOT NULL' + @crlf")
      sb.AppendLine("")
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      sb.AppendLine("exec sp_executesql @script")
      sb.AppendLine("                      ")
      sb.AppendLine("--Update payment totals for batch invoices.")
      sb.AppendLine("set @script = ")
      sb.AppendLine("	  N'UPDATE tmpWORptCustomRecord' + @crlf")
      ' Because this update runs last, a batch row, which has both ids, ends with the batch
      ' payment total, replacing the history total set just before. Swapping these two steps would
      ' change the result.
      sb.AppendLine("	+ N'SET PaymentTotal = isnull(vwBatchInvoicePaymentTotals.PaymentTotal, 0)' + @crlf")
      sb.AppendLine("	+ N'FROM tmpWORptCustomRecord AS tmp LEFT OUTER JOIN' + @crlf")
      sb.AppendLine("	+ N'  vwBatchInvoicePaymentTotals ON tmp.BatchInvoiceId = vwBatchInvoicePaymentTotals.BatchInvoiceId' + @crlf")
      sb.AppendLine("	+ N'WHERE tmp.BatchInvoiceId IS NOT NULL' + @crlf")
      sb.AppendLine("")
      sb.AppendLine("set @script = replace(@script, N'tmpWORptCustom', @tmpTable)")
      sb.AppendLine("exec sp_executesql @script")
      sb.AppendLine("                      ")
      ' Every failure lands here, including the invalid-name raiserror and errors inside the
      ' dynamic scripts.
      sb.AppendLine("end try begin catch")
      sb.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
      ' ERROR_LINE is cast to at most five characters and added to the message, so the raised text
      ' names the failing line along with the original message.
      sb.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
      ' The error is raised again with the original severity and state, so callers see the same
      ' severity level and the procedure does not end silently.
      sb.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
      sb.AppendLine("end catch")

    End If

    ' Returns the built procedure text, which is empty when the version check failed.
    Return sb.ToString
  End Function

End Class
