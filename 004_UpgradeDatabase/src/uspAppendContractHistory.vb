' Generates the stored procedure that snapshots one contract into the history tables after a
' transaction is posted. The procedure first creates one new header id and writes a header row
' that combines contract, customer and transaction fields. It then copies the printable contract
' items with rate and amount scaled to one billing period, and prepends a descriptive block to the
' first item. Finally it remaps group links to the new item ids, copies equipment and job links,
' and returns the header id. Create_Table_Sql emits this only at or above version 1.0.196, calling
' Drop_Object first.
Imports System.Text
Public Class uspAppendContractHistory
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As UpgradeDatabase.Database)
        MyBase.New("uspAppendContractHistory", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim pSql As New StringBuilder()
        If New Version(pCheckVerision) >= New Version("1.0.196") Then
            Drop_Object()
            ' The banner line records TableName, the generation time and the checked version as a
            ' SQL comment, and has no effect on execution.
            pSql.AppendLine("/****** Object:  StoredProcedure " + TableName + "    Script Date: " + DateTime.Now.ToString + "   Version: " + pCheckVerision + " ******/")
            pSql.AppendLine("create procedure [dbo].[uspAppendContractHistory]")
            pSql.AppendLine("(")
            pSql.AppendLine("    @contid uniqueidentifier,")
            pSql.AppendLine("    @postedby nvarchar(50),")
            pSql.AppendLine("    @txnid nvarchar(50),")
            pSql.AppendLine("    @txntype nvarchar(50),")
            pSql.AppendLine("    @txnnumber nvarchar(50),")
            pSql.AppendLine("    @txndate datetime,")
            pSql.AppendLine("    @txnduedate datetime,")
            pSql.AppendLine("    @txnsubtotal decimal(18, 4),")
            pSql.AppendLine("    @txnsalestaxtotal decimal(18, 4),")
            pSql.AppendLine("    @includebillingcycle smallint,")
            pSql.AppendLine("    @includejobs smallint")
            pSql.AppendLine(")")
            pSql.AppendLine("as")
            pSql.AppendLine("begin")
            pSql.AppendLine("")
            pSql.AppendLine("    set nocount on;")
            pSql.AppendLine("")
            pSql.AppendLine("    -- contract history header id")
            pSql.AppendLine("    declare @conthistid uniqueidentifier")
            ' This single id ties the header to every item, equipment and job row inserted below,
            ' and it is the value returned at the end.
            pSql.AppendLine("    set @conthistid = newid()")
            pSql.AppendLine("    ")
            pSql.AppendLine("    -- append contract history ")
            pSql.AppendLine("    INSERT INTO tblContractHistory")
            pSql.AppendLine("      (Id, ContractId, CustomerId, ContractName, ContractType, InceptionDate, ContractExpiry, WarrantyExpiry, LastRenewed, [Status], ")
            pSql.AppendLine("       MonthsBetweenBills, ContractLengthMonths, ContractAmount, MinAmountForInvoice, LastInvoice, RenewalAmount, ")
            pSql.AppendLine("       EarlyDiscount, Notes, Salesperson, QBLineItem, ContractPO, ")
            pSql.AppendLine("       CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, ")
            pSql.AppendLine("       CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, ")
            pSql.AppendLine("       CClass, CTermsRef, CPreferredSendMethod, CSalesTaxCodeRef, CItemSalesTaxRef, ")
            pSql.AppendLine("       TxnId, TxnType, TxnNumber, TxnDate, TxnDueDate, TxnSubtotal, TxnSalesTaxTotal, CreatedBy)")
            pSql.AppendLine("    SELECT @conthistid, s.Id, s.CustomerId, s.ContractName, s.ContractType, s.InceptionDate, s.ContractExpiry, s.WarrantyExpiry, s.LastRenewed, [Status], ")
            pSql.AppendLine("       s.MonthsBetweenBills, s.ContractLengthMonths, s.ContractAmount, s.MinAmountForInvoice, s.LastInvoice, s.RenewalAmount, ")
            pSql.AppendLine("       s.EarlyDiscount, s.Notes, s.Salesperson, s.QBLineItem, s.ContractPO, ")
            pSql.AppendLine("       c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, ")
            pSql.AppendLine("       c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, ")
            pSql.AppendLine("       c.CClass, c.CTermsRef, c.CPreferredSendMethod, c.CSalesTaxCodeRef, c.CItemSalesTaxRef, ")
            pSql.AppendLine("       @txnid, @txntype, @txnnumber, @txndate, @txnduedate, @txnsubtotal, @txnsalestaxtotal, @postedby")
            ' Because of the inner join, a contract whose CustomerId has no customer row yields no
            ' header row, while the child inserts below still run with @conthistid.
            pSql.AppendLine("    FROM tblContract AS s INNER JOIN tblCustomer AS c ON c.CustomerId = s.CustomerId")
            pSql.AppendLine("    WHERE Id = @contid;")
            pSql.AppendLine("    ")
            pSql.AppendLine("    -- get length of months and months between bills to calculate rate")
            pSql.AppendLine("    declare @lengthmonths decimal(18, 4)")
            pSql.AppendLine("    declare @monthsbetweenbills decimal(18, 4)")
            ' Both values are converted to decimal so that @lengthmonths / @monthsbetweenbills is
            ' not integer division. For example, a 12-month contract billed every 3 months gives 4
            ' periods, so an item rate of 400 becomes 100 per bill. A MonthsBetweenBills of 0
            ' makes that division raise a divide-by-zero error.
            pSql.AppendLine("    SELECT @lengthmonths = CONVERT(decimal(18, 4), ContractLengthMonths), @monthsbetweenbills = CONVERT(decimal(18, 4), MonthsBetweenBills) FROM tblContract WHERE Id = @contid;")
            pSql.AppendLine("    ")
            pSql.AppendLine("    -- get rate scale")
            pSql.AppendLine("    declare @ratescale decimal(21, 7)")
            pSql.AppendLine("    declare @qbmode smallint")
            pSql.AppendLine("    SELECT TOP 1 @qbmode = qb_mode FROM USysInfo;")
            ' Rates round to 0.00001 when qb_mode is 0 and to 0.0000001 otherwise, while amounts
            ' always round to 0.01.
            pSql.AppendLine("    if @qbmode = 0")
            pSql.AppendLine("    	set @ratescale = .00001")
            pSql.AppendLine("    else")
            pSql.AppendLine("    	set @ratescale = .0000001")
            pSql.AppendLine("    ")
            pSql.AppendLine("    -- append contract history items")
            pSql.AppendLine("    INSERT INTO tblContractHistoryItem")
            pSql.AppendLine("      (ContractHistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, ")
            pSql.AppendLine("       JItemSalesTaxCode, JItemSortOrder, JItemPrintOnWO, JItemOneTime, JItemClass, JItemSite, JItemBin, ")
            pSql.AppendLine("       JItemChecklistCompleted, JItemGroupType, JItemGroup, JItemGroupPrint, JItemCost, JItemTotalCost, UpdateOrder)")
            pSql.AppendLine("    SELECT @conthistid, JItemRef, JItemDesc, JItemQuantity, ")
            pSql.AppendLine("       dbo.fnRoundToNearest(JItemRate / (@lengthmonths / @monthsbetweenbills), @ratescale), ")
            pSql.AppendLine("       dbo.fnRoundToNearest(JItemAmount / (@lengthmonths / @monthsbetweenbills), .01), ")
            pSql.AppendLine("       JItemSalesTaxCode, JItemSortOrder, JItemPrintOnWO, JItemOneTime, JItemClass, JItemSite, JItemBin, ")
            pSql.AppendLine("       JItemChecklistCompleted, JItemGroupType, JItemGroup, JItemGroupPrint, JItemCost, JItemTotalCost, UpdateOrder")
            pSql.AppendLine("    FROM tblContractItem")
            ' Only items with a nonzero JItemPrintOnWO are copied. JItemGroup is copied as-is here
            ' and rewritten to the new ids further down.
            pSql.AppendLine("    WHERE ContractId = @contid AND JItemPrintOnWO <> 0;")
            pSql.AppendLine("    ")
            pSql.AppendLine("    -- set item desc for first item")
            pSql.AppendLine("    declare @itemdesc nvarchar(max)")
            pSql.AppendLine("    declare @Jobs nvarchar(max)")
            ' The first-item text starts as "ContractType: ContractName", and each optional block
            ' below is appended after a CR LF pair.
            pSql.AppendLine("    select @itemdesc = ContractType + ': ' + ContractName from tblContract where Id = @contid;")
            pSql.AppendLine("    ")
            pSql.AppendLine("    if @includebillingcycle <> 0 ")
            ' Adds the billing cycle in mm/dd/yyyy (style 101), running from @txndate to one day
            ' before @txndate plus MonthsBetweenBills months. For example, a 1-month cycle
            ' starting on the 15th ends on the 14th of the next month.
            pSql.AppendLine("        select @itemdesc = @itemdesc + CHAR(13) + CHAR(10) + 'Billing cycle: ' + convert(nvarchar(10), @txndate, 101) + ' - ' + convert(nvarchar(10), dateadd(day, -1, dateadd(month, MonthsBetweenBills, @txndate)), 101) from tblContract where Id = @contid;")
            pSql.AppendLine("    ")
            pSql.AppendLine("    if @includejobs <> 0")
            pSql.AppendLine("    begin")
            pSql.AppendLine("        declare @startdate datetime")
            pSql.AppendLine("        select @startdate = LastInvoice from tblContract where Id = @contid;")
            pSql.AppendLine("        if @startdate is null ")
            ' Jobs are gathered from the last invoice date. If the contract has never been
            ' invoiced, they are gathered from one billing interval before @txndate.
            pSql.AppendLine("            select @startdate = DATEADD(month, MonthsBetweenBills * -1, @txndate) from tblContract where Id = @contid;")
            pSql.AppendLine("        ")
            pSql.AppendLine("        declare @HistoryId uniqueidentifier;")
            pSql.AppendLine("        declare MyCursor cursor for")
            pSql.AppendLine("        select h.HistoryId ")
            pSql.AppendLine("        from (tblContract AS c INNER JOIN tblContractJob AS cj ON c.Id = cj.ContractId)")
            pSql.AppendLine("              INNER JOIN tblHistory AS h ON cj.CustomerId = h.CustomerId")
            ' Matching on cj.CustomerId picks the history of every job linked to the contract.
            ' BETWEEN is inclusive, so a job completed exactly on the start date or on @txndate is
            ' listed, and rows are taken in completion order.
            pSql.AppendLine("        where h.CompleteDate Between @startdate And @txndate And c.Id = @contid")
            pSql.AppendLine("        order by h.CompleteDate")
            pSql.AppendLine("        open MyCursor")
            pSql.AppendLine("        fetch next from MyCursor into @HistoryId")
            pSql.AppendLine("")
            pSql.AppendLine("        while @@FETCH_STATUS = 0")
            pSql.AppendLine("        begin")
            ' Each job becomes one line: five spaces, the job name, its completion date and CR LF.
            ' Coalesce lets the first line start from an empty string. @Jobs stays null when the
            ' cursor finds nothing or jobs are excluded.
            pSql.AppendLine("            select @Jobs = coalesce(@Jobs, '') + '     '  + CName + ', completed ' + convert(nvarchar(10), CompleteDate, 101) + CHAR(13) + CHAR(10) from tblHistory where HistoryId = @HistoryId")
            pSql.AppendLine("            fetch next from MyCursor into @HistoryId")
            pSql.AppendLine("        end")
            pSql.AppendLine("")
            pSql.AppendLine("        close MyCursor")
            pSql.AppendLine("        deallocate MyCursor")
            pSql.AppendLine("    end")
            pSql.AppendLine("    ")
            pSql.AppendLine("    If @Jobs is not null ")
            ' A row of 30 dashes separates the header text from the job list, and it is added only
            ' when there is at least one job.
            pSql.AppendLine("        set @itemdesc = @itemdesc + CHAR(13) + CHAR(10) + REPLICATE('-', 30) + CHAR(13) + CHAR(10) + @Jobs")
            pSql.AppendLine("")
            pSql.AppendLine("    UPDATE i")
            ' Only the item with the lowest JItemSortOrder in this history is changed. The
            ' combined text is cut to 4095 characters, so a long job list loses its end.
            pSql.AppendLine("    SET JItemDesc = Left(JItemDesc + CHAR(13) + CHAR(10) + @itemdesc, 4095)")
            pSql.AppendLine("    FROM tblContractHistoryItem AS i INNER JOIN")
            pSql.AppendLine("      (SELECT TOP (1) Id")
            pSql.AppendLine("       FROM tblContractHistoryItem ")
            pSql.AppendLine("       WHERE (ContractHistoryId = @conthistid)")
            pSql.AppendLine("       ORDER BY JItemSortOrder) AS t ON i.Id = t.Id")
            pSql.AppendLine("    ")
            pSql.AppendLine("    -- update JItemGroup for GroupSub")
            pSql.AppendLine("    update tblContractHistoryItem ")
            pSql.AppendLine("    set tblContractHistoryItem.JItemGroup = tblContractHistoryItem_1.Id")
            pSql.AppendLine("    from tblContractHistoryItem inner join tblContractHistoryItem as tblContractHistoryItem_1 on tblContractHistoryItem.JItemGroup = tblContractHistoryItem_1.JItemGroup ")
            ' Each GroupSub row still holds the JItemGroup value copied from its contract item.
            ' Joining on that value to the Group row carrying the same value sets it to that Group
            ' row's new Id. This must run before the next update, which overwrites the Group rows'
            ' JItemGroup with their own Id and would leave nothing to match on.
            pSql.AppendLine("    where tblContractHistoryItem.JItemGroupType='GroupSub' and tblContractHistoryItem.ContractHistoryId=@conthistid and tblContractHistoryItem_1.JItemGroupType='Group';")
            pSql.AppendLine("")
            pSql.AppendLine("    -- update JItemGroup for Group")
            pSql.AppendLine("    update tblContractHistoryItem SET tblContractHistoryItem.JItemGroup = tblContractHistoryItem.Id")
            pSql.AppendLine("    where tblContractHistoryItem.JItemGroupType='Group' and tblContractHistoryItem.ContractHistoryId=@conthistid;")
            pSql.AppendLine("")
            pSql.AppendLine("    -- append contract history equipment")
            pSql.AppendLine("    INSERT INTO tblContractHistoryEquipment")
            pSql.AppendLine("      (ContractHistoryId, EquipmentId)")
            ' Equipment and job links are copied unchanged, except that they now point at the new
            ' header.
            pSql.AppendLine("    SELECT @conthistid, EquipmentId")
            pSql.AppendLine("    FROM tblContractEquipment")
            pSql.AppendLine("    WHERE ContractId = @contid;")
            pSql.AppendLine("")
            pSql.AppendLine("    -- append contract history job")
            pSql.AppendLine("    INSERT INTO tblContractHistoryJob")
            pSql.AppendLine("      (ContractHistoryId, CustomerId, VisitsIncluded, OverageAmountPerVisit, QBLineItem)")
            pSql.AppendLine("    SELECT @conthistid, CustomerId, VisitsIncluded, OverageAmountPerVisit, QBLineItem")
            pSql.AppendLine("    FROM tblContractJob")
            pSql.AppendLine("    WHERE ContractId = @contid;")
            pSql.AppendLine("")
            ' The id is returned as a one-row result set so the caller can read the new history
            ' id.
            pSql.AppendLine("    select @conthistid as contHistId;")
            pSql.AppendLine("end")
        End If
        Return pSql.ToString()
    End Function
End Class
