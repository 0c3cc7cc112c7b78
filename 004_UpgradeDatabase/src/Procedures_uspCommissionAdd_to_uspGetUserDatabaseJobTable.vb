' Builds the CREATE PROCEDURE scripts for seven stored procedures, one class each, all following
' the same pattern: the constructor hands the procedure name and the source and target Database to
' TableBase and sets IsProc, and Create_Table_Sql calls Drop_Object and returns script text
' assembled line by line in a StringBuilder. Two classes emit their script only when the version
' string passed in reaches a threshold; otherwise they skip Drop_Object and return an empty
' string. uspGetUserDatabase fills per-user offline_ tracking tables and calls
' uspGetUserDatabaseJobTable for each job-related table, which relies on offline_tblCustomer
' having been filled first. The others add commission rows, copy a customer row into a new one,
' count ParentId levels, resolve a job's customer and list attachments for a user's scheduled
' jobs.
Imports System.Data.SqlClient
Imports MiroRia
Imports ObraVan
Imports SSSettings

''' <summary>
''' Generates uspCommissionAdd, which computes one commission amount for a user over a customer's
''' job items and inserts it as a tblJobCommission row.
''' </summary>
Public Class uspCommissionAdd
    Inherits TableBase

    ''' <summary>
    ''' Passes the procedure name and both databases to TableBase and then sets IsProc; every class
    ''' below does the same.
    ''' </summary>
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCommissionAdd", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim returnSql As New System.Text.StringBuilder

        ' System.Version compares each part numerically, so a check version of "1.0.183" passes
        ' the "1.0.90" threshold even though it sorts lower as text. New Version throws on a
        ' malformed or Nothing string. Below the threshold nothing is dropped and the returned
        ' StringBuilder text is empty.
        If New Version(pCheckVerision) >= New Version("1.0.90") Then
            Drop_Object()
            returnSql.AppendLine("CREATE procedure [dbo].[uspCommissionAdd]")
            returnSql.AppendLine("(")
            returnSql.AppendLine("    @CustomerId uniqueidentifier,")
            returnSql.AppendLine("    @UserId int,")
            returnSql.AppendLine("    @IsProduction bit")
            returnSql.AppendLine(")")
            returnSql.AppendLine("as")
            returnSql.AppendLine("begin")
            returnSql.AppendLine("    set nocount on;")
            returnSql.AppendLine("    declare @commType tinyint")
            returnSql.AppendLine("    declare @commPct decimal(9,7)")
            returnSql.AppendLine("    declare @commTotal decimal(18,4)")
            returnSql.AppendLine("    declare @itemTotal decimal(18,4)")
            ' An @IsProduction of 0 picks the SalesComm rate with CType 0; any other value picks
            ' ProductionComm with CType 1. An unknown @UserId leaves @commPct null.
            returnSql.AppendLine("    if (@IsProduction = 0) begin")
            returnSql.AppendLine("        -- if is sales commission then ...")
            returnSql.AppendLine("        set @commType = 0")
            returnSql.AppendLine("        select @commPct = SalesComm from tblUser where UserId = @UserId")
            returnSql.AppendLine("    end")
            returnSql.AppendLine("    else begin")
            returnSql.AppendLine("        -- if is production commission then ...")
            returnSql.AppendLine("        set @commType = 1")
            returnSql.AppendLine("        select @commPct = ProductionComm from tblUser where UserId = @UserId")
            returnSql.AppendLine("    end ")
            returnSql.AppendLine("    -- get the item total")
            ' isnull turns the sum over no matching rows, which is null, into 0. Only lines with
            ' JItemPrintOnWO nonzero, a GroupSub or null group type and a joined tblItemList row
            ' whose ListType is not 7 are counted; a JItemRef with no matching FullName drops out
            ' of the inner join.
            returnSql.AppendLine("    select @itemTotal = isnull(sum(JItemAmount),0) from tblJobItem as j join tblItemList as i on j.JItemRef = i.FullName")
            returnSql.AppendLine("    where CustomerId = @CustomerId and JItemPrintOnWO <> 0 and (JItemGroupType = 'GroupSub' Or JItemGroupType Is Null) and i.ListType <> 7")
            returnSql.AppendLine("    -- no negative item total")
            returnSql.AppendLine("    if (@itemTotal < 0) begin")
            returnSql.AppendLine("         set @itemTotal = 0")
            returnSql.AppendLine("    End")
            returnSql.AppendLine("    -- calculate the total")
            ' Example: an item total of 1234.5678 at a rate of 0.0500000 gives 61.72839, rounded
            ' to 61.7300 in decimal(18,4). A null rate yields a total of 0 here, while CComm still
            ' stores the null rate.
            returnSql.AppendLine("    set @commTotal = round(@itemTotal * isnull(@commPct,0), 2)")
            returnSql.AppendLine("    -- append to table")
            returnSql.AppendLine("   -- if (@commTotal <> 0) begin")
            ' With the surrounding condition commented out, every call inserts a new row,
            ' including when the total is 0.
            returnSql.AppendLine("        insert into tblJobCommission (CustomerId, UserId, CType, CComm, CTotal, CActive, COneTime)")
            returnSql.AppendLine("        values (@CustomerId, @UserId, @commType, @commPct, @commTotal, -1, 0)")
            returnSql.AppendLine("   -- end")
            returnSql.AppendLine("end")
        End If

        Return returnSql.ToString


    End Function

End Class

''' <summary>
''' Generates uspCustomerFromProspect, which copies a tblCustomer row into a new row under a fresh
''' id, copies its related records, marks the source row as converted and returns the new id.
''' </summary>
Public Class uspCustomerFromProspect
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCustomerFromProspect", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim returnSql As New System.Text.StringBuilder

        ' Same numeric Version gate as above, with threshold 1.0.183; for example "1.0.90" fails
        ' it and yields an empty script.
        If New Version(pCheckVerision) >= New Version("1.0.183") Then
            Drop_Object()
            returnSql.AppendLine("CREATE PROCEDURE dbo.uspCustomerFromProspect (@prospectid uniqueidentifier, @inactivateprospect as int, @clistid nvarchar(50), @cname nvarchar(4000), @cfullname nvarchar(4000), @login nvarchar(255))")
            returnSql.AppendLine("AS")
            returnSql.AppendLine("BEGIN")
            returnSql.AppendLine("    set nocount on;")
            returnSql.AppendLine("")
            returnSql.AppendLine("    -- guid for customer record")
            returnSql.AppendLine("    declare @custId uniqueidentifier")
            returnSql.AppendLine("    set @custId = newid()")
            returnSql.AppendLine("")
            returnSql.AppendLine("    -- convert udf also")
            returnSql.AppendLine("    declare @udf int")
            ' If tblSetupUDF has several rows, the last one read sets @udf. If it has none, @udf
            ' stays null, and because null <> 0 is not true, every CUDF column is then copied as
            ' null, the same as when PUDFtoCUDF is 0.
            returnSql.AppendLine("    select @udf = PUDFtoCUDF from tblSetupUDF")
            returnSql.AppendLine("")
            returnSql.AppendLine("    -- insert the new customer record")
            returnSql.AppendLine("    insert into tblCustomer (CustomerId, CListID, CStatus, CName, CIsActive, CClass, CCompanyName,")
            returnSql.AppendLine("        CSalutation, CFirstName, CMiddleName, CLastName,")
            returnSql.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry, CBAddrCertified,")
            returnSql.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, CSAddrCertified, CSBingGood,")
            returnSql.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact,")
            returnSql.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, CAccountNumber, CResaleNumber, CCreditLimit,")
            returnSql.AppendLine("        CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobDesc, CJobTypeRef, CJobInvoice,")
            returnSql.AppendLine("        CTargetPest, CMktgAllow, MarketingId,")
            returnSql.AppendLine("        CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12,")
            returnSql.AppendLine("        CCreateUser, RecordType, CFullName,")
            returnSql.AppendLine("        CARAccount, CLocation, CMapCode, CPriceLevel, CMemo, CPreferredSendMethod, GlobalTaxCalc)")
            ' The insert column list and this select list must stay in the same order, column for
            ' column. The new row takes the caller's CListID, name, full name and login, CIsActive
            ' and CMktgAllow of -1, CJobStatus 0 and RecordType 0; everything else is carried over
            ' from the source row.
            returnSql.AppendLine("    select @custId, @clistid, CStatus, @cname, -1, CClass, CCompanyName,")
            returnSql.AppendLine("        CSalutation, CFirstName, CMiddleName, CLastName,")
            returnSql.AppendLine("        CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, CBPostalCode, CBCountry, CBAddrCertified,")
            returnSql.AppendLine("        CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, CSAddrCertified, CSBingGood,")
            returnSql.AppendLine("        CPhone, CAltPhone, SMSNumber, SMSOptedIn, CFax, CEMail, CSEMail, CContact, CAltContact,")
            returnSql.AppendLine("        CTypeRef, CTermsRef, CSalesRepRef, CSalesTaxCodeRef, CItemSalesTaxRef, CAccountNumber, CResaleNumber, CCreditLimit,")
            returnSql.AppendLine("        CNote, 0, CJobStartDate, CJobProjEndDate, CJobEndDate, CJobPO, CJobDesc, CJobTypeRef, CJobInvoice,")
            returnSql.AppendLine("        CTargetPest, -1, MarketingId,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF1 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF2 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF3 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF4 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF5 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF6 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF7 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF8 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF9 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF10 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF11 else null end,")
            returnSql.AppendLine("        case when @udf <> 0 then CUDF12 else null end,")
            returnSql.AppendLine("        @login, 0, @cfullname,")
            returnSql.AppendLine("        CARAccount, CLocation, CMapCode, CPriceLevel, CMemo, CPreferredSendMethod, GlobalTaxCalc")
            returnSql.AppendLine("    from tblCustomer ")
            ' Only a row with the given id and RecordType 10 is copied. When none matches, nothing
            ' is inserted, but the copy procedures, the update and the final select below still
            ' run with the new id.
            returnSql.AppendLine("    where CustomerId = @prospectid and RecordType = 10")
            returnSql.AppendLine("")
            ' These run after the insert and receive the source id first and the new id second.
            returnSql.AppendLine("    execute uspCopyCorrespondence @prospectid, @custId")
            returnSql.AppendLine("    execute uspCopyHistory @prospectid, @custId")
            returnSql.AppendLine("    execute uspCopyEquipment @prospectid, @custId")
            returnSql.AppendLine("")
            returnSql.AppendLine("    -- update the prospect")
            returnSql.AppendLine("    update tblCustomer")
            ' A nonzero @inactivateprospect sets CIsActive to 0, while 0 keeps the current value.
            ' The other assignments record the conversion and link the source row to the new
            ' CListID and id. This update matches on id alone, without the RecordType filter used
            ' by the copy.
            returnSql.AppendLine("    set CIsActive = case when @inactivateprospect = 0 then CIsActive else 0 end,")
            returnSql.AppendLine("        Converted = -1,")
            returnSql.AppendLine("        CStatus = 'Customer',")
            returnSql.AppendLine("        CConvertedCListID = @clistid,")
            returnSql.AppendLine("        ConvertedToId = @custId")
            returnSql.AppendLine("    where CustomerId = @prospectid")
            returnSql.AppendLine("")
            returnSql.AppendLine("    -- return the new id")
            ' Returned as a single unnamed column in a one-row result set.
            returnSql.AppendLine("    select @custId")
            returnSql.AppendLine("")
            returnSql.AppendLine("END")
        End If

        Return returnSql.ToString


    End Function

End Class

''' <summary>
''' Generates uspCustomerLevels, which counts how many rows make up the ParentId chain that starts
''' at a given customer id.
''' </summary>
Public Class uspCustomerLevels
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCustomerLevels", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim returnSql As New System.Text.StringBuilder

        ' Like every class below, this one has no version gate: the procedure is dropped and its
        ' script returned for any version string, which appears only in the header comment.
        Drop_Object()

        ' SQL block comment holding the name, the current local time and the version string, so
        ' the generated text differs on each call.
        returnSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        returnSql.AppendLine("create procedure [dbo].[uspCustomerLevels] (@customerid uniqueidentifier)")
        returnSql.AppendLine("as")
        returnSql.AppendLine("begin")
        returnSql.AppendLine("    set nocount on;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    declare @levels int")
        returnSql.AppendLine("    set @levels = 0")
        returnSql.AppendLine("")
        returnSql.AppendLine("    declare @guid as uniqueidentifier")
        returnSql.AppendLine("    set @guid = @customerid")
        returnSql.AppendLine("")
        ' Each pass counts the current id and then steps to its ParentId. Example: for a job whose
        ' parent has a null ParentId, the first pass gives 1, the second gives 2, and the loop
        ' stops with 2. An id with no row still counts as 1 because the subquery yields null, and
        ' a null input returns 0. The loop ends only on a null, so the chain must not lead back to
        ' itself.
        returnSql.AppendLine("    while (@guid is not null) begin")
        returnSql.AppendLine("")
        returnSql.AppendLine("        set @levels = @levels + 1")
        returnSql.AppendLine("")
        returnSql.AppendLine("        set @guid = (select ParentId from tblCustomer")
        returnSql.AppendLine("        where CustomerId = @guid)")
        returnSql.AppendLine("")
        returnSql.AppendLine("    end")
        returnSql.AppendLine("")
        returnSql.AppendLine("    select @levels;")
        returnSql.AppendLine("")
        returnSql.AppendLine("end;")

        Return returnSql.ToString


    End Function

End Class

''' <summary>
''' Generates uspGetCustomerFromJob, which resolves a row found by id or by CListID to the id of its
''' customer.
''' </summary>
Public Class uspGetCustomerFromJob
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetCustomerFromJob", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim returnSql As New System.Text.StringBuilder

        Drop_Object()

        returnSql.AppendLine("create procedure [dbo].[uspGetCustomerFromJob] (@jobcustomerid uniqueidentifier, @jobclistid nvarchar(50)) as")
        returnSql.AppendLine("begin")
        returnSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        returnSql.AppendLine("    set nocount on;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    declare @id as uniqueidentifier")
        returnSql.AppendLine("    declare @parentid as uniqueidentifier")
        returnSql.AppendLine("    declare @type as int")
        returnSql.AppendLine("")
        ' The or lets either parameter match. When several rows match, the variables keep the
        ' values of the last row read. When none match, they stay null and null is returned.
        returnSql.AppendLine("    select @id = CustomerId, @parentid = ParentId, @type = RecordType")
        returnSql.AppendLine("    from tblCustomer")
        returnSql.AppendLine("    where CustomerId = @jobcustomerid or CListID = @jobclistid")
        returnSql.AppendLine("")
        ' Steps up exactly one level, and only for a positive RecordType other than 10; 0, 10,
        ' negative and null types return the matched row's own id. If the parent id is null or has
        ' no row, the select below assigns nothing and @id keeps the job's id.
        returnSql.AppendLine("    if(@type > 0) and (@type is not null) and (@type <> 10)")
        returnSql.AppendLine("    begin")
        returnSql.AppendLine("        select @id = CustomerId, @parentid = ParentId, @type = RecordType")
        returnSql.AppendLine("        from tblCustomer where CustomerId = @parentid")
        returnSql.AppendLine("    end")
        returnSql.AppendLine("")
        returnSql.AppendLine("select @id")
        returnSql.AppendLine("")
        returnSql.AppendLine("end")

        Return returnSql.ToString


    End Function

End Class

''' <summary>
''' Generates uspGetUserAttachments, which refreshes a user's offline_Attachments list from
''' tblCorrespondence file names on the customers and jobs scheduled for that user around today,
''' then returns the list.
''' </summary>
Public Class uspGetUserAttachments
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetUserAttachments", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim returnSql As New System.Text.StringBuilder

        Drop_Object()

        returnSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        returnSql.AppendLine("create procedure [dbo].[uspGetUserAttachments] (@userid nvarchar(50), @forcejobs tinyint) as")
        returnSql.AppendLine("begin")
        returnSql.AppendLine("    set nocount on;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- get user id")
        returnSql.AppendLine("    declare @uid int;")
        ' The user is looked up by UInitial. Unknown initials leave @uid null, so every filter on
        ' it below matches nothing and the returned list is empty.
        returnSql.AppendLine("    select @uid = UserId from tblUser where UInitial = @userid;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("    -- date range")
        returnSql.AppendLine("    declare @fromdate datetime;")
        returnSql.AppendLine("    declare @todate datetime;")
        ' Style 102 keeps only the date part, so the cast gives midnight today and @fromdate is
        ' midnight yesterday. Adding two days and 86399 seconds makes @todate 23:59:59 tomorrow,
        ' so a run at any hour of day D covers D-1 00:00:00 through D+1 23:59:59, inclusive
        ' because of between.
        returnSql.AppendLine("    set @fromdate = dateadd(day,-1,cast(convert(varchar, getdate(), 102) as datetime));")
        returnSql.AppendLine("    set @todate = dateadd(day,2,@fromdate);")
        returnSql.AppendLine("    set @todate = dateadd(second,86399,@todate);")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("    -- temp tables of CListID's")
        ' The primary keys reject duplicates, which is why the parent query uses distinct and the
        ' combined list uses union.
        returnSql.AppendLine("    declare @parentids table (CustomerId uniqueidentifier primary key clustered (CustomerId));")
        returnSql.AppendLine("    declare @jobids table (CustomerId uniqueidentifier primary key clustered (CustomerId));")
        returnSql.AppendLine("    declare @allids table (CustomerId uniqueidentifier primary key clustered (CustomerId));")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- list of parent id's ")
        returnSql.AppendLine("    insert into @parentids (CustomerId)")
        ' Only rows scheduled for the user in the window with CJobStatus 1 and a non-null ParentId
        ' count. Their parents are collected here and the rows themselves below, with identical
        ' filters.
        returnSql.AppendLine("    select distinct c.ParentId from tblCustomer as c ")
        returnSql.AppendLine("    where c.SchedUserId = @uid and c.SchedDate between @fromdate and @todate and c.CJobStatus = 1 and c.ParentId is not null;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- list of job and estimate id's ")
        returnSql.AppendLine("    insert into @jobids (CustomerId)")
        returnSql.AppendLine("    select c.CustomerId from tblCustomer as c ")
        returnSql.AppendLine("    where c.SchedUserId = @uid and c.SchedDate between @fromdate and @todate and c.CJobStatus = 1 and c.ParentId is not null;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- list of all ids")
        returnSql.AppendLine("    insert into @allids (CustomerId)")
        returnSql.AppendLine("    select CustomerId from @parentids union select CustomerId from @jobids;")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("    -- reset job tables")
        ' A nonzero @forcejobs clears the user's whole list, so every attachment is added again.
        ' Otherwise only entries for customers no longer in the set are removed and the rest are
        ' kept.
        returnSql.AppendLine("    if (@forcejobs <> 0) begin")
        returnSql.AppendLine("        delete from offline_Attachments where OfflineUserId = @uid")
        returnSql.AppendLine("    end else begin")
        returnSql.AppendLine("        delete from offline_Attachments")
        returnSql.AppendLine("        where OfflineUserId = @uid")
        returnSql.AppendLine("            and CustomerId not in (select CustomerId from @allids)")
        returnSql.AppendLine("    end")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- append new attachments")
        ' Adds correspondence rows with a non-empty XFileName for ids in the set and skips any Id
        ' the user already has, so repeated runs do not add an attachment twice.
        returnSql.AppendLine("    insert into offline_Attachments (OfflineUserId, CustomerId, AttachmentId, xFileName)")
        returnSql.AppendLine("    select @uid, c.CustomerId, p.Id, p.XFileName")
        returnSql.AppendLine("    from tblCustomer as c inner join tblCorrespondence as p on c.CustomerId = p.CustomerId")
        returnSql.AppendLine("        inner join @allids as a on c.CustomerId = a.CustomerId")
        returnSql.AppendLine("    where p.XFileName is not null and p.XFileName <> ''")
        returnSql.AppendLine("        and p.Id not in (select AttachmentId from offline_Attachments where OfflineUserId = @uid)")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- return list of attachments")
        ' Returns every entry left for the user. FileSize and FileModDate come from
        ' offline_Attachments and are not set by this procedure.
        returnSql.AppendLine("    select a.PK, c.CustomerId, c.CListID, a.XFileName, a.FileSize, a.FileModDate")
        returnSql.AppendLine("    from tblCustomer as c inner join offline_Attachments as a on c.CustomerId = a.CustomerId")
        returnSql.AppendLine("    where a.OfflineUserId = @uid")
        returnSql.AppendLine("")
        returnSql.AppendLine("end")

        Return returnSql.ToString


    End Function

End Class

''' <summary>
''' Generates uspGetUserDatabase, the per-user sync procedure. It can clear the user's tracking
''' rows, sends setup tables, builds the set of customer ids scheduled around today, and sends new
''' or changed rows for them and their related tables as a series of result sets.
''' </summary>
Public Class uspGetUserDatabase
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetUserDatabase", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim returnSql As New System.Text.StringBuilder

        Drop_Object()

        returnSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        returnSql.AppendLine("create procedure [dbo].[uspGetUserDatabase] (@userid nvarchar(50), @forcesetup tinyint, @forcejobs tinyint) as")
        returnSql.AppendLine("begin")
        returnSql.AppendLine("    set nocount on;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- get user id")
        returnSql.AppendLine("    declare @uid int;")
        ' Looked up by UInitial. Unknown initials leave @uid null, and the later filters on it
        ' then match nothing.
        returnSql.AppendLine("    select @uid = UserId from tblUser where UInitial = @userid;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("    -- reset setup tables")
        ' Deleting tracking rows makes the later steps treat every row as new, so the whole table
        ' is sent again. @forcesetup covers the setup tables and @forcejobs the job tables,
        ' independently of each other.
        returnSql.AppendLine("    if (@forcesetup <> 0) begin")
        returnSql.AppendLine("        delete from offline_tblUser where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblSetup where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblSetup2 where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblSalesTax where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblIPMIntegration where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblItemList where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblQASurveyQuestions where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblAssets where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblMarketing where OfflineUserId = @uid;")
        returnSql.AppendLine("    end")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- reset job tables")
        returnSql.AppendLine("    if (@forcejobs <> 0) begin")
        returnSql.AppendLine("        delete from offline_tblTimeTracking where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblCustomer where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblAssetUsage where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblCorrespondence where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblEquipment where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblHistory where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblHistoryItem where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblJobAssigns where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblJobCustomDates where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblJobItem where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblJobCommission where OfflineUserId = @uid;")
        returnSql.AppendLine("        delete from offline_tblCorrespondenceQASurveyQuestions where OfflineUserId = @uid;")
        returnSql.AppendLine("    end")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("    -- date range")
        returnSql.AppendLine("    declare @fromdate datetime;")
        returnSql.AppendLine("    declare @todate datetime;")
        ' Same window as in uspGetUserAttachments, from midnight yesterday to 23:59:59 tomorrow.
        returnSql.AppendLine("    set @fromdate = dateadd(day,-1,cast(convert(varchar, getdate(), 102) as datetime));")
        returnSql.AppendLine("    set @todate = dateadd(day,2,@fromdate);")
        returnSql.AppendLine("    set @todate = dateadd(second,86399,@todate);")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("    -- setup tables")
        ' Setup tables are sent before any customer data, each call getting the user id, a table
        ' name and its key column. Result sets come out in call order, so reordering the calls in
        ' this procedure changes the order of the result sets it returns.
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblUser', 'UserId';               -- 0")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblSetup', 'SCounter';            -- 1")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblSetup2', 'SCounter';           -- 2")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblIPMIntegration', 'Id';         -- 3")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblQASurveyQuestions', 'QID';     -- 4")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblAssets', 'AssetId';            -- 5")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblSalesTax', 'CItemSalesTaxRef'; -- 6")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblItemList', 'Id';               -- 7")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseSetupTable @uid, 'tblMarketing', 'MarketingId';     -- 8")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("    -- temp tables of CListID's")
        returnSql.AppendLine("    declare @parentids table (CustomerId uniqueidentifier primary key clustered (CustomerId));")
        returnSql.AppendLine("    declare @jobids table (CustomerId uniqueidentifier primary key clustered (CustomerId));")
        returnSql.AppendLine("    declare @allids table (CustomerId uniqueidentifier primary key clustered (CustomerId));")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- list of parent id's ")
        returnSql.AppendLine("    insert into @parentids (CustomerId)")
        returnSql.AppendLine("    select distinct c.ParentId from tblCustomer as c ")
        returnSql.AppendLine("    where c.SchedUserId = @uid and c.SchedDate between @fromdate and @todate and c.CJobStatus = 1 and c.ParentId is not null;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- list of job and estimate id's ")
        returnSql.AppendLine("    insert into @jobids (CustomerId)")
        returnSql.AppendLine("    select c.CustomerId from tblCustomer as c ")
        returnSql.AppendLine("    where c.SchedUserId = @uid and c.SchedDate between @fromdate and @todate and c.CJobStatus = 1 and c.ParentId is not null;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- list of all ids")
        returnSql.AppendLine("    insert into @allids (CustomerId)")
        returnSql.AppendLine("    select CustomerId from @parentids union select CustomerId from @jobids;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- parent id's from history")
        ' Adds the parents of history rows recorded against ids already in the set. distinct and
        ' the not in check keep the primary key from rejecting a repeated or already present id.
        returnSql.AppendLine("    insert into @allids (CustomerId)")
        returnSql.AppendLine("    select distinct h.ParentId from tblHistory as h inner join @allids as j on h.CustomerId = j.CustomerId")
        returnSql.AppendLine("    where h.ParentId is not null and h.ParentId not in (select CustomerId from @allids);")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- **************************************************************")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblCustomer, 9")
        ' New tracking rows start with RowVer 0, so a customer is sent the first time it is seen
        ' unless its own RowVer equals 0. Existing tracking rows are left alone, and ids that have
        ' left the window keep their rows unless @forcejobs cleared them.
        returnSql.AppendLine("    insert into offline_tblCustomer (OfflineUserId, CustomerId, RowVer)")
        returnSql.AppendLine("    select @uid, CustomerId, 0 from @allids ")
        returnSql.AppendLine("    where CustomerId not in (select CustomerId from offline_tblCustomer where OfflineUserId = @uid);")
        returnSql.AppendLine("")
        ' Changed rows are selected before the update below copies the current RowVer; in the
        ' other order the select would return nothing. The TableName and IdFieldName columns label
        ' the result set for whoever reads it.
        returnSql.AppendLine("    select 'tblCustomer' as TableName, 'CustomerId' as IdFieldName, x.* ")
        returnSql.AppendLine("    from tblCustomer as x inner join offline_tblCustomer as y on x.CustomerId = y.CustomerId")
        returnSql.AppendLine("    where y.OfflineUserId = @uid and x.RowVer <> y.RowVer;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    update offline_tblCustomer set RowVer = x.RowVer ")
        returnSql.AppendLine("    from tblCustomer as x inner join offline_tblCustomer as y on x.CustomerId = y.CustomerId")
        returnSql.AppendLine("    where y.OfflineUserId = @uid and x.RowVer <> y.RowVer;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblEquipment, 10")
        ' These calls must follow the tblCustomer step, because uspGetUserDatabaseJobTable selects
        ' related rows through the user's offline_tblCustomer entries.
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable @uid, 'tblEquipment', 'Id';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblTimeTracking, 11")
        ' This variant also takes a parent table and two column names. tblCorrespondence and
        ' tblHistory are handled here before the tables that name them as parent.
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable2 @uid, 'tblTimeTracking', 'Id', 'tblCustomer', 'CListID', 'CListID';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblAssetUsage, 12")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable @uid, 'tblAssetUsage', 'Id';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblCorrespondence, 13")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable @uid, 'tblCorrespondence', 'Id';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblCorrespondenceQASurveyQuestions, 14")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable2 @uid, 'tblCorrespondenceQASurveyQuestions', 'Id', 'tblCorrespondence', 'Id', 'CorrespondenceId';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblHistory, 15")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable @uid, 'tblHistory', 'HistoryId';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblHistoryItem, 16")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable2 @uid, 'tblHistoryItem', 'Id', 'tblHistory', 'HistoryId', 'HistoryId';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblJobAssigns, 17")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable @uid, 'tblJobAssigns', 'Id';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblJobCustomDates, 18")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable @uid, 'tblJobCustomDates', 'Id';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblJobItem, 19")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable @uid, 'tblJobItem', 'Id';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- tblJobCommission, 20")
        returnSql.AppendLine("    execute dbo.uspGetUserDatabaseJobTable @uid, 'tblJobCommission', 'Id';")
        returnSql.AppendLine("")
        returnSql.AppendLine("end")

        Return returnSql.ToString


    End Function

End Class

''' <summary>
''' Generates uspGetUserDatabaseJobTable, the shared worker that tracks and sends one job-related
''' table for a user by composing and running dynamic SQL.
''' </summary>
Public Class uspGetUserDatabaseJobTable
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetUserDatabaseJobTable", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim returnSql As New System.Text.StringBuilder

        Drop_Object()

        returnSql.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        returnSql.AppendLine("create procedure [dbo].[uspGetUserDatabaseJobTable] (@uid int, @tbl nvarchar(255), @idfld nvarchar(255)) as")
        returnSql.AppendLine("begin")
        returnSql.AppendLine("    set nocount on;")
        returnSql.AppendLine("")
        returnSql.AppendLine("    declare @oltbl nvarchar(255);")
        ' Table and column names are spliced into the SQL text because identifiers cannot be
        ' passed as parameters; only the user id and the two label strings are real parameters.
        ' Example: @tbl 'tblJobItem' with @idfld 'Id' works on offline_tblJobItem keyed by Id.
        returnSql.AppendLine("    set @oltbl = 'offline_' + @tbl;")
        returnSql.AppendLine("")
        ' The three statements, with both names spliced in several times, must fit within the
        ' nvarchar(4000) of @sql.
        returnSql.AppendLine("    declare @sql nvarchar(4000);")
        returnSql.AppendLine("    declare @parms nvarchar(500);")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- insert new values into offline table")
        ' Step 1 adds tracking rows with RowVer 0 for each row of the table whose CustomerId is in
        ' the user's offline_tblCustomer set and that has no tracking row yet. The table therefore
        ' needs CustomerId and RowVer columns, and its offline_ table needs OfflineUserId, the id
        ' column and RowVer.
        returnSql.AppendLine("    set @sql = N'insert into ' + @oltbl + ' (OfflineUserId, ' + @idfld + ', RowVer)")
        returnSql.AppendLine("    select @id, x.' + @idfld + ', 0 ")
        returnSql.AppendLine("    from ' + @tbl + ' as x inner join offline_tblCustomer as y on x.CustomerId = y.CustomerId and y.OfflineUserId = @id")
        returnSql.AppendLine("    where x.' + @idfld + ' not in (select ' + @idfld + ' from ' + @oltbl + ' where OfflineUserId = @id);'")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- get the new and updated records to send to user")
        ' Step 2 returns the rows whose RowVer differs from the tracked value, labelled through
        ' @tn and @fn. It must come before step 3, which copies the current RowVer and would
        ' otherwise leave nothing to return.
        returnSql.AppendLine("    set @sql = @sql + N'select @tn as TableName, @fn as IdFieldName, x.* ")
        returnSql.AppendLine("    from ' + @tbl + ' as x inner join ' + @oltbl + ' as y on x.' + @idfld + ' = y.' + @idfld + '")
        returnSql.AppendLine("    where y.OfflineUserId = @id and x.RowVer <> y.RowVer;'")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- update RowVer to current value to indicate it has been sent")
        returnSql.AppendLine("    set @sql = @sql + N'update ' + @oltbl + ' set RowVer = x.RowVer ")
        returnSql.AppendLine("    from ' + @tbl + ' as x inner join ' + @oltbl + ' as y on x.' + @idfld + ' = y.' + @idfld + '")
        returnSql.AppendLine("    where y.OfflineUserId = @id and x.RowVer <> y.RowVer;';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- parameter list")
        returnSql.AppendLine("    set @parms = N'@id int, @tn nvarchar(255), @fn nvarchar(255)';")
        returnSql.AppendLine("")
        returnSql.AppendLine("    -- execute the sql statement")
        ' All three statements run as one batch in the order they were appended, with @uid bound
        ' to @id and the table and field names to @tn and @fn.
        returnSql.AppendLine("    execute sp_executesql @sql, @parms, @id=@uid, @tn=@tbl, @fn=@idfld;")
        returnSql.AppendLine("")
        returnSql.AppendLine("end")

        Return returnSql.ToString


    End Function

End Class
