' Each class here produces the T-SQL text that drops and recreates one stored procedure during a
' database upgrade, with the name, source and target databases passed to TableBase. In every
' class, Create_Table_Sql compares a fixed minimum version with the version passed in. When the
' requested version is high enough, it calls Drop_Object first and then builds the CREATE
' PROCEDURE script line by line in a StringBuilder. When it is too low, it returns an empty string
' and drops nothing. uspSearchEquipment has no version check, so it always drops the object and
' always returns its script.
Imports System.Text

''' <summary>
''' Builds a procedure that lists the descendants of a customer, up to five levels deep, with
''' per-level sort keys and many display columns from tblCustomer.
''' </summary>
Public Class uspCustomerLocations

    Inherits TableBase

    ''' <summary>
    ''' The procedure name passed to the base constructor must match the name in the CREATE
    ''' statement, since the base class uses it to identify the object to drop. The base class's
    ''' IsProc flag is set here.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCustomerLocations", pSource, pTarget)
        IsProc = True
    End Sub

    ''' <summary>
    ''' Version parses both strings numerically, so "1.0.170" passes the 1.0.168 threshold but
    ''' "1.0.99" does not, because 99 &lt; 168. A version string that cannot be parsed makes the
    ''' Version constructor throw before anything is dropped.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim mSb As New StringBuilder


        If New Version("1.0.168") <= New Version(pCheckVerision) Then

            ' The drop runs before any text is built, and only when the script will be returned. A
            ' caller that gets the empty string has therefore left the existing procedure in
            ' place.
            Call Drop_Object()
            mSb.AppendLine("CREATE procedure [dbo].[uspCustomerLocations] (@customerid uniqueidentifier, @activeonly smallint)")
            mSb.AppendLine("as")
            mSb.AppendLine("begin")
            mSb.AppendLine("")
            mSb.AppendLine("    set nocount on;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- table to accumulate the records")
            ' CustomerId is the primary key, so a customer reached twice through the hierarchy
            ' would make an insert fail rather than appear twice.
            mSb.AppendLine("    declare @tmp table (CustomerId uniqueidentifier not null, ParentId uniqueidentifier not null,")
            mSb.AppendLine("        StartTime nvarchar(25), JobTotal nvarchar(25),")
            mSb.AppendLine("        CIsActive smallint, RoundNum int, ")
            mSb.AppendLine("		Level1 int, Level2 int, Level3 int, Level4 int, Level5 int, ")
            mSb.AppendLine("		RecordName nvarchar(255), primary key (CustomerId))")
            mSb.AppendLine("")
            ' Round 1 holds the direct children of @customerid, with RoundNum 1 and all five Level
            ' columns set to 0. The levels are assigned later.
            mSb.AppendLine("    insert into @tmp")
            mSb.AppendLine("    SELECT c.CustomerId, c.ParentId, dbo.fnFormatTime12Hour(c.SchedStart) as StartTime,")
            mSb.AppendLine("        dbo.fnFormatCurrency(v.Total) as JobTotal,")
            mSb.AppendLine("        c.CIsActive, 1, 0, 0, 0, 0, 0, c.CName")
            mSb.AppendLine("    FROM tblCustomer as c LEFT JOIN vwJobTotals as v ON c.CustomerId = v.CustomerId")
            mSb.AppendLine("    WHERE c.Deleted = 0 and c.ParentId = @customerid")
            ' An @activeonly of 0 compares CIsActive with itself, which keeps every non-null
            ' value. Any other value keeps only rows whose CIsActive is -1.
            mSb.AppendLine("		   and c.CIsActive = (case @activeonly when 0 then c.CIsActive else -1 end);")
            mSb.AppendLine("")
            mSb.AppendLine("    declare @loop int")
            mSb.AppendLine("    set @loop = 1")
            mSb.AppendLine("")
            ' The loop runs with @loop = 1 to 4, adding rounds 2 to 5. Descendants deeper than
            ' five levels below @customerid are never collected.
            mSb.AppendLine("    while @loop < 5 begin")
            mSb.AppendLine("")
            mSb.AppendLine("        insert into @tmp")
            mSb.AppendLine("        SELECT c.CustomerId, c.ParentId, dbo.fnFormatTime12Hour(c.SchedStart) as StartTime,")
            mSb.AppendLine("            dbo.fnFormatCurrency(v.Total) as JobTotal,")
            mSb.AppendLine("            c.CIsActive, @loop + 1, 0, 0, 0, 0, 0, c.CName")
            mSb.AppendLine("        FROM tblCustomer as c LEFT JOIN vwJobTotals as v ON c.CustomerId = v.CustomerId")
            ' Each pass joins only the rows added by the previous round (t.RoundNum = @loop). This
            ' walks the tree one generation at a time instead of re-adding earlier rounds.
            mSb.AppendLine("            inner join @tmp as t on c.ParentId = t.CustomerId")
            mSb.AppendLine("        WHERE c.Deleted = 0 and t.RoundNum = @loop")
            mSb.AppendLine("		       and c.CIsActive = (case @activeonly when 0 then c.CIsActive else -1 end)")
            mSb.AppendLine("")
            mSb.AppendLine("        set @loop = @loop + 1")
            mSb.AppendLine("        ")
            mSb.AppendLine("    end;")
            mSb.AppendLine("")
            mSb.AppendLine("    --Update Level1")
            ' Level1 numbers the round-1 rows 1, 2, 3 and so on within each parent, in RecordName
            ' order. Because all round-1 rows share the same parent, this is their alphabetical
            ' position.
            mSb.AppendLine("    ;WITH CTE AS")
            mSb.AppendLine("	( ")
            mSb.AppendLine("	SELECT CustomerId, ParentId, ")
            mSb.AppendLine("		row_number()over(partition by ParentId order by RecordName) as x")
            mSb.AppendLine("	FROM @tmp")
            mSb.AppendLine("	WHERE RoundNum = 1")
            mSb.AppendLine("	) ")
            mSb.AppendLine("	UPDATE @tmp ")
            mSb.AppendLine("	SET Level1 = s.x")
            mSb.AppendLine("	FROM CTE AS s INNER JOIN @tmp AS c ON c.CustomerId = s.CustomerId")
            mSb.AppendLine("")
            mSb.AppendLine("    --Update Level2")
            mSb.AppendLine("    ;WITH CTE AS")
            mSb.AppendLine("	( ")
            mSb.AppendLine("	SELECT CustomerId, ParentId, ")
            mSb.AppendLine("		row_number()over(partition by ParentId order by RecordName) as x")
            mSb.AppendLine("	FROM @tmp")
            mSb.AppendLine("	WHERE RoundNum = 2")
            mSb.AppendLine("	) ")
            ' Each deeper round copies its parent's earlier Level values and sets its own level to
            ' its alphabetical position among siblings. The updates must run in round order, so a
            ' parent's levels are final before its children read them.
            mSb.AppendLine("	UPDATE c ")
            mSb.AppendLine("	SET Level1 = p.Level1, Level2 = s.x")
            mSb.AppendLine("	FROM CTE AS s INNER JOIN @tmp AS c ON c.CustomerId = s.CustomerId")
            mSb.AppendLine("		LEFT JOIN @tmp AS p ON s.ParentId = p.CustomerId")
            mSb.AppendLine("")
            mSb.AppendLine("    --Update Level3")
            mSb.AppendLine("    ;WITH CTE AS")
            mSb.AppendLine("	( ")
            mSb.AppendLine("	SELECT CustomerId, ParentId, ")
            mSb.AppendLine("		row_number()over(partition by ParentId order by RecordName) as x")
            mSb.AppendLine("	FROM @tmp")
            mSb.AppendLine("	WHERE RoundNum = 3")
            mSb.AppendLine("	) ")
            mSb.AppendLine("	UPDATE c ")
            mSb.AppendLine("	SET Level1 = p.Level1, Level2 = p.Level2, Level3 = s.x")
            mSb.AppendLine("	FROM CTE AS s INNER JOIN @tmp AS c ON c.CustomerId = s.CustomerId")
            mSb.AppendLine("		LEFT JOIN @tmp AS p ON s.ParentId = p.CustomerId")
            mSb.AppendLine("")
            mSb.AppendLine("    --Update Level4")
            mSb.AppendLine("    ;WITH CTE AS")
            mSb.AppendLine("	( ")
            mSb.AppendLine("	SELECT CustomerId, ParentId, ")
            mSb.AppendLine("		row_number()over(partition by ParentId order by RecordName) as x")
            mSb.AppendLine("	FROM @tmp")
            mSb.AppendLine("	WHERE RoundNum = 4")
            mSb.AppendLine("	) ")
            mSb.AppendLine("	UPDATE c ")
            mSb.AppendLine("	SET Level1 = p.Level1, Level2 = p.Level2, Level3 = p.Level3, Level4 = s.x")
            mSb.AppendLine("	FROM CTE AS s INNER JOIN @tmp AS c ON c.CustomerId = s.CustomerId")
            mSb.AppendLine("		LEFT JOIN @tmp AS p ON s.ParentId = p.CustomerId")
            mSb.AppendLine("")
            mSb.AppendLine("    --Update Level5")
            mSb.AppendLine("    ;WITH CTE AS")
            mSb.AppendLine("	( ")
            mSb.AppendLine("	SELECT CustomerId, ParentId, ")
            mSb.AppendLine("		row_number()over(partition by ParentId order by RecordName) as x")
            mSb.AppendLine("	FROM @tmp")
            mSb.AppendLine("	WHERE RoundNum = 5")
            mSb.AppendLine("	) ")
            mSb.AppendLine("	UPDATE c ")
            mSb.AppendLine("	SET Level1 = p.Level1, Level2 = p.Level2, Level3 = p.Level3, Level4 = p.Level4, Level5 = s.x")
            mSb.AppendLine("	FROM CTE AS s INNER JOIN @tmp AS c ON c.CustomerId = s.CustomerId")
            mSb.AppendLine("		LEFT JOIN @tmp AS p ON s.ParentId = p.CustomerId")
            mSb.AppendLine("")
            ' The accumulated rows are joined back to tblCustomer for display. The user and
            ' marketing joins are LEFT joins, so rows without a scheduled user or marketing record
            ' still appear, with nulls in those columns.
            mSb.AppendLine("    select t.*,")
            mSb.AppendLine("        dbo.fnLocationTabName(c.CustomerId, @customerid) as CFullName,")
            mSb.AppendLine("        c.CName, c.SchedDate, c.CJobTypeRef, c.SchedStart, c.CNote,")
            mSb.AppendLine("        c.CJobInstructions, c.RecordType,")
            ' Maps the numeric RecordType to a label. Any code not listed, including null, yields
            ' 'Undefined'.
            mSb.AppendLine("        case when c.RecordType = 0 then 'Customer'")
            mSb.AppendLine("    		 when c.RecordType = 1 then 'Location'")
            mSb.AppendLine("    		 when c.RecordType = 2 then 'Job'")
            mSb.AppendLine("    		 when c.RecordType = 10 then 'Prospect'")
            mSb.AppendLine("    		 when c.RecordType = 11 then 'Prospect Location'")
            mSb.AppendLine("    		 when c.RecordType = 12 then 'Prospect Job'")
            mSb.AppendLine("    		 else")
            mSb.AppendLine("    		 'Undefined'")
            mSb.AppendLine("    		 end as RecordTypeText,")
            mSb.AppendLine("        c.SchedRecurDesc, c.CJobDesc, u.UInitial, dbo.fnJobStatusToString(c.CJobStatus) as CJobStatus,")
            mSb.AppendLine("        c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode,")
            mSb.AppendLine("        m.MCampaign as CMktgCampaign, c.CPhone, c.CAltPhone, c.CTypeRef, c.CSalesRepRef, c.CClass,")
            mSb.AppendLine("        c.CLocation, c.CMapCode, c.CAccountNumber, c.CCreditLimit, c.CResaleNumber, c.CSalesTaxCodeRef,")
            mSb.AppendLine("        c.CItemSalesTaxRef, c.CTermsRef, c.SchedCallAhead, c.SchedConfirmed, c.SchedWaitingList,")
            mSb.AppendLine("        c.CJobPO, c.CJobCustPO, c.CPriceLevel, c.CPreferredSendMethod,")
            mSb.AppendLine("        c.CAltContact, c.CEmail, c.CSEmail, c.CCreateDateTime")
            mSb.AppendLine("    from @tmp as t inner join tblCustomer as c on t.CustomerId = c.CustomerId")
            mSb.AppendLine("        left join tblUser as u on c.SchedUserId = u.UserId")
            mSb.AppendLine("        left join tblMarketing as m on c.MarketingId = m.MarketingId")
            ' Unset levels stay 0, so a descending sort lists children before their parent. For
            ' example, a parent with Level1 = 2 and Level2 = 0 comes after its child with Level1 =
            ' 2 and Level2 = 1. Siblings come out in reverse name order.
            mSb.AppendLine("    order by Level1 desc, Level2 desc, Level3 desc, Level4 desc, Level5 desc;")
            mSb.AppendLine("")
            mSb.AppendLine("end;")

        End If

        Return mSb.ToString()

    End Function

End Class

''' <summary>
''' Builds a procedure that gives a customer an invoice number made from a stored sequence number
''' plus the job date, and writes it to tblCustomer.
''' </summary>
Public Class uspGenerateInvoiceNumber
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGenerateInvoiceNumber", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim mSb As New StringBuilder

        ' This threshold is 1.0.127. Any version at or above it drops and rebuilds the procedure.
        If New Version("1.0.127") <= New Version(pCheckVerision) Then
            Call Drop_Object()

            ' The header sits inside a T-SQL block comment, so the culture-dependent Date.Now text
            ' and the version do not affect the procedure.
            mSb.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            mSb.AppendLine("create procedure [dbo].[uspGenerateInvoiceNumber] (@CustomerId uniqueidentifier, @JobDate as datetime) as")
            mSb.AppendLine("begin")
            mSb.AppendLine("    set nocount on;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- JIRA SS-275, 26 AUG 2010, Dana Fielding:  do not regenerate invoice number")
            mSb.AppendLine("    declare @i int")
            ' An existing InvoiceNum for the customer is reused, so calling the procedure again
            ' for the same customer keeps the same number.
            mSb.AppendLine("    select @i = InvoiceNum from USysInvoiceNumber where CustomerId = @CustomerId;")
            mSb.AppendLine("")
            mSb.AppendLine("    if (@i is null) begin")
            mSb.AppendLine("        insert into dbo.USysInvoiceNumber (CustomerId) values (@CustomerId);")
            ' After inserting a row with only CustomerId, the number is read back so any value the
            ' table assigns on insert is picked up. If it is still null, the second block is
            ' skipped and tblCustomer is not changed.
            mSb.AppendLine("        select @i = InvoiceNum from USysInvoiceNumber where CustomerId = @CustomerId;")
            mSb.AppendLine("    end")
            mSb.AppendLine("")
            mSb.AppendLine("    if (@i is not null) begin")
            mSb.AppendLine("")
            mSb.AppendLine("        -- convert to string")
            mSb.AppendLine("        declare @invoicenum nvarchar(50)")
            ' Only the last five digits are kept, and shorter numbers are not padded. For example,
            ' 1234567 becomes '34567' and 42 stays '42'.
            mSb.AppendLine("        set @invoicenum = right(cast(@i as nvarchar(50)), 5)")
            mSb.AppendLine("")
            mSb.AppendLine("        -- format the date")
            mSb.AppendLine("        set @invoicenum = @invoicenum + right('00' + cast(month(@JobDate) as nvarchar(2)), 2)")
            mSb.AppendLine("        set @invoicenum = @invoicenum + right('00' + cast(day(@JobDate) as nvarchar(2)), 2)")
            ' Month and day are zero-padded to two digits, and the year contributes its last two
            ' digits. So 1234567 with month 3, day 9 and a year ending in 24 gives '34567030924'.
            mSb.AppendLine("        set @invoicenum = @invoicenum + right('00' + cast(year(@JobDate) as nvarchar(4)), 2)")
            mSb.AppendLine("")
            mSb.AppendLine("        -- update tblCustomer")
            mSb.AppendLine("        update tblCustomer set CJobInvoice = @invoicenum")
            mSb.AppendLine("        where CustomerId = @CustomerId")
            mSb.AppendLine("")
            mSb.AppendLine("    end")
            mSb.AppendLine("")
            mSb.AppendLine("end")
        End If

        Return mSb.ToString()

    End Function
End Class

''' <summary>
''' Builds a procedure that adds a location or job under an existing record identified by its
''' CListID, copying most fields from that parent.
''' </summary>
Public Class uspLocationOrJobAdd
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspLocationOrJobAdd", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim mSb As New StringBuilder

        ' This threshold is 1.0.183. Lower versions get an empty script and no drop.
        If New Version("1.0.183") <= New Version(pCheckVerision) Then
            Call Drop_Object()

            mSb.AppendLine("CREATE PROCEDURE [dbo].[uspLocationOrJobAdd] (@clistid nvarchar(50), @cname nvarchar(4000), @cfullname nvarchar(4000), @login nvarchar(255), @parentclistid nvarchar(50), @isjob int) as")
            mSb.AppendLine("BEGIN")
            mSb.AppendLine("    set nocount on;")
            mSb.AppendLine("    declare @orgtype tinyint;")
            mSb.AppendLine("    declare @CustomerId uniqueidentifier")
            mSb.AppendLine("    declare @NewCustomerId uniqueidentifier")
            mSb.AppendLine("    declare @PendingForQB smallint")
            ' If no row has @parentclistid, @CustomerId stays null. The insert below then selects
            ' nothing, and the contact copy matches no rows, because comparing with null is never
            ' true.
            mSb.AppendLine("    Select @CustomerId = CustomerID from tblCustomer WHERE CListID = @parentclistid;")
            mSb.AppendLine("    set @NewCustomerId = NewID()")
            ' @isjob 0 makes a RecordType 1 record (listed as 'Location' by uspCustomerLocations).
            ' Any other value makes RecordType 2 ('Job').
            mSb.AppendLine("    set @orgtype = case @isjob when 0 then 1 else 2 end;")
            mSb.AppendLine("    if @isjob <> 0")
            ' Only jobs take their PendingForQB value from the tblSetup2 setting. Locations always
            ' get 0.
            mSb.AppendLine("        select @PendingForQB = QBDoNotSendJob from tblSetup2;")
            mSb.AppendLine("    else")
            mSb.AppendLine("        set @PendingForQB = 0")
            mSb.AppendLine("")
            mSb.AppendLine("    INSERT INTO tblCustomer ( CustomerID, CListID, ParentId, CName, CIsActive, CMktgAllow, CFullName, CClass, CARAccount,")
            mSb.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, RecordType,")
            mSb.AppendLine("        CCompanyName, CSalutation, CFirstName, CMiddleName, CLastName,")
            mSb.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry,")
            mSb.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry,")
            mSb.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact, MarketingId,")
            mSb.AppendLine("        CLocation, CMapCode, CAccountNumber, CResaleNumber, CCreditLimit, CCreateUser,")
            mSb.AppendLine("        CJobStatus, CJobTypeRef, SchedStart, SchedEnd, CJobBillType,")
            mSb.AppendLine("        CPriceLevel, CMemo, CLatitude, CLongitude, CPreferredSendMethod,")
            mSb.AppendLine("        CBAddrCertified, CSAddrCertified, CSBingGood, ASTItemStatus, PendingForQB, GlobalTaxCalc, QboBillParentCustomer)")
            ' The new row gets a fresh NewID, the given CListID and names, and is marked active
            ' (-1) with marketing allowed (-1). The parent's CustomerId becomes its ParentId.
            mSb.AppendLine("    SELECT TOP 1  @NewCustomerId,@clistid, c.CustomerId, @cname, -1, -1, @cfullname, c.CClass, c.CARAccount,")
            mSb.AppendLine("        c.CTypeRef, c.CTermsRef, c.CSalesRepRef, c.CSalesTaxCodeRef, c.CItemSalesTaxRef, @orgtype,")
            mSb.AppendLine("        c.CCompanyName, c.CSalutation, c.CFirstName, c.CMiddleName, c.CLastName,")
            mSb.AppendLine("        c.CBAddr1, c.CBAddr2, c.CBAddr3, c.CBAddr4, c.CBCity, c.CBState, c.CBPostalCode, c.CBCountry,")
            mSb.AppendLine("        c.CSAddr1, c.CSAddr2, c.CSAddr3, c.CSAddr4, c.CSCity, c.CSState, c.CSPostalCode, c.CSCountry,")
            mSb.AppendLine("        c.CPhone, c.CAltPhone, c.SMSNumber, c.SMSOptedIn, c.CFax, c.CEMail, c.CSEMail, c.CContact, c.CAltContact, c.MarketingId,")
            mSb.AppendLine("        c.CLocation, c.CMapCode, c.CAccountNumber, c.CResaleNumber, c.CCreditLimit, @login,")
            ' Job defaults come from tblSetup, and SchedEnd is computed as the default start plus
            ' the default duration.
            mSb.AppendLine("        s.DCJobStatus, s.DCJobTypeRef, s.DSchedStart, (s.DSchedStart + s.DSchedDuration), s.DCJobBillType,")
            mSb.AppendLine("        c.CPriceLevel, c.CMemo, c.CLatitude, c.CLongitude, c.CPreferredSendMethod,")
            ' A parent ASTItemStatus of 2 is reset to 0 on the child, and other values are copied
            ' as they are.
            mSb.AppendLine("        c.CBAddrCertified, c.CSAddrCertified, c.CSBingGood, case c.ASTItemStatus when 2 then 0 else c.ASTItemStatus end, @PendingForQB, c.GlobalTaxCalc, ")
            ' When the parent is a top-level customer (RecordType 0), the billing flag comes from
            ' tblSetup2. Otherwise the child inherits the parent's value.
            mSb.AppendLine("        case c.RecordType when 0 then (select top 1 QboBillParentCustomer from dbo.tblSetup2) else c.QboBillParentCustomer end")
            mSb.AppendLine("    FROM tblCustomer AS c, tblSetup AS s")
            mSb.AppendLine("    WHERE CListID = @parentclistid;")
            mSb.AppendLine("")
            ' Contacts are copied from the parent to the new record by name, type and phone. They
            ' run after the insert, using the same @NewCustomerId.
            mSb.AppendLine("    insert into dbo.tblContact  ([CustomerId],[ACName],[ACType],[ACPhone])")
            mSb.AppendLine("        Select @NewCustomerId,[ACName],[ACType],[ACPhone] from dbo.tblContact where CustomerId = @CustomerID")
            mSb.AppendLine("END;")

        End If

        Return mSb.ToString()

    End Function
End Class

''' <summary>
''' Builds a procedure that reprices a job's items from price breaks defined on its parent, then
''' refreshes group header amounts.
''' </summary>
Public Class uspPricingUpdate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspPricingUpdate", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim mSb As New StringBuilder

        ' This threshold is 1.0.196.
        If New Version("1.0.196") <= New Version(pCheckVerision) Then
            Call Drop_Object()

            mSb.AppendLine("create procedure dbo.uspPricingUpdate(@CustomerId uniqueidentifier) as")
            mSb.AppendLine("begin")
            mSb.AppendLine("    set nocount on;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- temp table")
            mSb.AppendLine("    declare @items as table(PriceBreakId uniqueidentifier, CustomerId uniqueidentifier,")
            mSb.AppendLine("        ParentId uniqueidentifier, JobItemId uniqueidentifier, ")
            mSb.AppendLine("        JItemRef nvarchar(255), JItemQuantity float, PBType smallint,")
            mSb.AppendLine("        NewItemRate decimal(21,7), NewItemAmount decimal(21,7));")
            mSb.AppendLine("")
            mSb.AppendLine("    -- items with price breaks")
            mSb.AppendLine("    insert into @items (PriceBreakId, CustomerId, ParentId, JobItemId, JItemRef, ")
            mSb.AppendLine("        JItemQuantity, PBType, NewItemRate, NewItemAmount)")
            ' Price breaks are matched by item reference and must belong to the parent of
            ' @CustomerId. Only job items with JItemPrintOnWo = -1 are included.
            mSb.AppendLine("    select pb.PriceBreakId, ji.CustomerId, pb.CustomerId as ParentId, ji.Id as JobItemId, ")
            mSb.AppendLine("        ji.JItemRef, ji.JItemQuantity, pb.PBType, 0, 0")
            mSb.AppendLine("    from (tblPriceBreak as pb inner join tblJobItem as ji on pb.ItemRef = ji.JItemRef)")
            mSb.AppendLine("        inner join tblCustomer as c on pb.CustomerId = c.ParentId and ji.CustomerId = c.CustomerId")
            mSb.AppendLine("    where c.CustomerId = @CustomerId and ji.JItemPrintOnWo = -1;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- rate for absolute price breaks")
            mSb.AppendLine("    update @items")
            ' For absolute breaks, the rate is that of the largest tier quantity not above the
            ' item quantity. With tiers 10 at 5.00 and 50 at 4.00, a quantity of 30 gets 5.00.
            ' When no tier qualifies, the subquery gives null.
            mSb.AppendLine("    set NewItemRate = (select top 1 AbsoluteRate")
            mSb.AppendLine("        from tblPriceBreakAbsolute")
            mSb.AppendLine("        where PriceBreakId = i.PriceBreakId and Quantity <= i.JItemQuantity")
            mSb.AppendLine("        order by Quantity desc)")
            mSb.AppendLine("    from @items i")
            mSb.AppendLine("    where i.PBType = 0 and i.NewItemRate = 0;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- rate for absolute price breaks if quantity is less than the first quantity")
            mSb.AppendLine("    update @items")
            ' Rows left null by the previous update take the rate of the lowest tier. So a
            ' quantity of 5 in that example also gets 5.00.
            mSb.AppendLine("    set NewItemRate = (select top 1 AbsoluteRate")
            mSb.AppendLine("        from tblPriceBreakAbsolute")
            mSb.AppendLine("        where PriceBreakId = i.PriceBreakId")
            mSb.AppendLine("        order by Quantity asc)")
            mSb.AppendLine("    from @items i")
            mSb.AppendLine("    where i.PBType = 0 and i.NewItemRate is null;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- total amount for progressive price breaks if quantity less than or equal to the base quantity")
            mSb.AppendLine("    update @items")
            mSb.AppendLine("    set NewItemAmount = round(pb.BaseRate * i.JItemQuantity, 2)")
            mSb.AppendLine("    from @items i inner join tblPriceBreak pb on i.PriceBreakId = pb.PriceBreakId")
            mSb.AppendLine("    where i.PBType = 1 and i.JItemQuantity <= pb.Quantity;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- total amount for progressive price breaks if quantity greater than the base quantity")
            mSb.AppendLine("    update @items")
            ' Progressive breaks charge BaseRate up to pb.Quantity and AdditionalRate beyond it.
            ' With base 10 units at 5.00 and additional at 3.00, a quantity of 14 gives 50 + 12 =
            ' 62.00.
            mSb.AppendLine("    set NewItemAmount = round((pb.BaseRate * pb.Quantity) + (pb.AdditionalRate * (i.JItemQuantity - pb.Quantity)), 2)")
            mSb.AppendLine("    from @items i inner join tblPriceBreak pb on i.PriceBreakId = pb.PriceBreakId")
            mSb.AppendLine("    where i.PBType = 1 and i.JItemQuantity > pb.Quantity;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- calculate the new total amount for absolute")
            mSb.AppendLine("    update @items")
            mSb.AppendLine("    set NewItemAmount = round(NewItemRate * JItemQuantity, 2)")
            mSb.AppendLine("    where PBType = 0;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- get rate for progressive (not rounded)")
            mSb.AppendLine("    update @items")
            ' The progressive rate is derived from the rounded amount and kept to decimal(21,7).
            ' For example, 62.00 / 14 = 4.4285714.
            mSb.AppendLine("    set NewItemRate = (NewItemAmount / JItemQuantity)")
            mSb.AppendLine("    where PBType = 1;")
            mSb.AppendLine("")
            mSb.AppendLine("    -- update tblJobItem")
            ' Only rows that have both a rate and an amount are written back, so items with no
            ' matching tier keep their current values.
            mSb.AppendLine("    update tblJobItem ")
            mSb.AppendLine("    set JItemRate = i.NewItemRate, JItemAmount = i.NewItemAmount")
            mSb.AppendLine("    from tblJobItem ji inner join @items i on ji.Id = i.JobItemId")
            mSb.AppendLine("    where i.NewItemRate is not null and i.NewItemAmount is not null;")
            mSb.AppendLine("")
            mSb.AppendLine("	   -- update group header item amount */")
            ' Runs after the item updates so that group headers total the new amounts.
            mSb.AppendLine("    execute uspUpdateGroupItemAmount @CustomerId")
            mSb.AppendLine("")
            mSb.AppendLine("end")

        End If

        Return mSb.ToString()

    End Function
End Class

''' <summary>
''' Builds a procedure that searches equipment on non-deleted customers by a caller-supplied
''' pattern.
''' </summary>
Public Class uspSearchEquipment
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspSearchEquipment", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim mSb As New StringBuilder

        ' No version check is made here, so every call drops the procedure and returns a full
        ' script.
        Call Drop_Object()

        mSb.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        mSb.AppendLine("CREATE PROCEDURE [dbo].[uspSearchEquipment] (@searchfor nvarchar(255), @showinactive int)")
        mSb.AppendLine("AS")
        mSb.AppendLine("BEGIN")
        mSb.AppendLine("    -- SET NOCOUNT ON added to prevent extra result sets from")
        mSb.AppendLine("    -- interfering with SELECT statements.")
        mSb.AppendLine("    SET NOCOUNT ON;")
        ' City, state and postal code are joined with spaces, with nulls treated as empty, then
        ' trimmed. Missing trailing parts therefore leave no stray spaces.
        mSb.AppendLine("    select c.*, CSAddress = rtrim(ltrim(isnull(c.CSCity,'') + ' ' + isnull(c.CSState,'') + ' ' + isnull(c.CSPostalCode,''))),")
        mSb.AppendLine("        e.EItem, e.EDescription, e.ELocation, e.EModel, e.ESerial, e.EInstallDate, e.EWarrantyExpires, e.EStatus")
        mSb.AppendLine("    from tblCustomer as c inner join tblEquipment as e on c.CustomerId = e.CustomerId")
        ' An @showinactive of 0 keeps only active (-1) customers. Any other value keeps all
        ' non-null CIsActive values, which is the opposite sense to @activeonly in
        ' uspCustomerLocations.
        mSb.AppendLine("    where c.Deleted = 0 and c.CIsActive = (case @showinactive when 0 then -1 else c.CIsActive end)")
        ' PATINDEX matches @searchfor against '|item|model|serial|', with null fields coalesced to
        ' empty. The caller must add wildcards: '%ABC%' finds ABC anywhere, '%|ABC|%' finds it
        ' only as a whole field, and a pattern without '%' must match the entire string.
        mSb.AppendLine("        and patindex(@searchfor, '|' + ")
        mSb.AppendLine("            coalesce(e.EItem,'') + '|' + coalesce(e.EModel,'') + '|' + coalesce(e.ESerial,'') + '|' ")
        mSb.AppendLine("        ) > 0")
        mSb.AppendLine("END;")

        Return mSb.ToString()

    End Function
End Class
