Public Class uspCheckDuplicateSMSNumber
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspCheckDuplicateSMSNumber", pSource, pTarget)
		IsProc = True
	End Sub

	Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
		Dim sb As New System.Text.StringBuilder

        ' Version compares each number separately, so "1.0.99" counts as lower than "1.0.170" even
        ' though it sorts higher as text. A malformed or Nothing string makes the Version
        ' constructor throw.
        If New Version(pCheckVerision) >= New Version("1.0.170") Then

            ' Drop_Object runs only in this branch and before any text is built, so older versions
            ' skip it entirely.
            Drop_Object()

            ' The header stamps the current time and the requested version, so two calls never
            ' return identical text.
            sb.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("CREATE procedure [dbo].[uspCheckDuplicateSMSNumber] (@jobcustomerid uniqueidentifier, @smsnumber nvarchar(30)) as")
            sb.AppendLine("begin")
            sb.AppendLine("")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("	")
            sb.AppendLine("	declare @TopCustomerId uniqueidentifier")
            sb.AppendLine("	declare @RecordType tinyint")
            sb.AppendLine("	declare @ConvertedId uniqueidentifier")
            sb.AppendLine("	")
            ' insert ... exec needs a table to take uspGetTopCustomerId's result set, which is
            ' then read back as a single value.
            sb.AppendLine("	declare @t table (TopCustomerId uniqueidentifier)")
            sb.AppendLine("	")
            ' The primary key rejects a second row with the same CustomerId, so each later insert
            ' into @tmp must add ids that are not already there.
            sb.AppendLine("	declare @tmp table (CustomerId uniqueidentifier not null, ParentId uniqueidentifier, CFullName nvarchar(4000), ")
            sb.AppendLine("	primary key (CustomerId))")
            sb.AppendLine("	")
            sb.AppendLine("	--Get top record")
            sb.AppendLine("	insert @t (TopCustomerId)")
            sb.AppendLine("	exec dbo.uspGetTopCustomerId")
            sb.AppendLine("		@jobcustomerid = @jobcustomerid")
            sb.AppendLine("		")
            sb.AppendLine("	select @TopCustomerId = (select Top 1 TopCustomerId from @t)")
            sb.AppendLine("	")
            ' If no top id comes back, the job customer itself becomes the root of the hierarchy.
            sb.AppendLine("	if @TopCustomerId is null ")
            sb.AppendLine("		set @TopCustomerId = @jobcustomerid")
            sb.AppendLine("	")
            sb.AppendLine("	--Get record type for the top record")
            sb.AppendLine("	select @RecordType = (select RecordType from tblCustomer where CustomerId = @TopCustomerId)")
            sb.AppendLine("	")
            sb.AppendLine("	--Insert top parent record into tmp table")
            sb.AppendLine("	insert @tmp (CustomerId)")
            sb.AppendLine("	select CustomerId")
            sb.AppendLine("	from tblCustomer")
            sb.AppendLine("	where CustomerId = @TopCustomerId")
            sb.AppendLine("	")
            sb.AppendLine("	--Insert all child records into tmp table")
            ' The anchor reads the single top row already in @tmp, and lvl > 1 skips it on insert
            ' so it is not added twice. Deleted = 0 filters only the recursive step, so a deleted
            ' child and everything under it are not reached.
            sb.AppendLine("	;with cte as")
            sb.AppendLine("	(")
            sb.AppendLine("		select CustomerId, ParentId, CFullName, 1 lvl")
            sb.AppendLine("		from @tmp")
            sb.AppendLine("		union all")
            sb.AppendLine("		select c.CustomerId, c.ParentId, c.CFullName, t.lvl + 1")
            sb.AppendLine("		from cte t inner join tblCustomer c on c.ParentId = t.CustomerId")
            sb.AppendLine("		where Deleted = 0 ")
            sb.AppendLine("	)")
            sb.AppendLine("	insert into @tmp ( CustomerId, ParentId, CFullName )")
            sb.AppendLine("	select CustomerId, ParentId, CFullName")
            sb.AppendLine("	from cte")
            sb.AppendLine("	where lvl > 1")
            sb.AppendLine("")
            sb.AppendLine("    --Get converted id")
            ' For RecordType 0, the converted id is the customer whose ConvertedToId points at the
            ' top record. For other types, it is the top record's own ConvertedToId. A null result
            ' inserts nothing here and leaves the second CTE empty.
            sb.AppendLine("    if @RecordType = 0")
            sb.AppendLine("		select @ConvertedId = (select p.CustomerId ")
            sb.AppendLine("	    from tblCustomer as p inner join")
            sb.AppendLine("			 tblCustomer as c on p.ConvertedToId = c.CustomerId")
            sb.AppendLine("	    where (c.CustomerId = @TopCustomerId))")
            sb.AppendLine("	else")
            sb.AppendLine("		select @ConvertedId = (select ConvertedToId from tblCustomer where CustomerId = @TopCustomerId)")
            sb.AppendLine("    ")
            sb.AppendLine("	--Insert top converted record into tmp table")
            sb.AppendLine("	insert @tmp (CustomerId)")
            sb.AppendLine("	select CustomerId")
            sb.AppendLine("	from tblCustomer")
            sb.AppendLine("	where CustomerId = @ConvertedId")
            sb.AppendLine("		")
            sb.AppendLine("	--Insert all child records for converted record into tmp table")
            sb.AppendLine("	;with cte as")
            sb.AppendLine("	(")
            sb.AppendLine("		select CustomerId, ParentId, CFullName, 1 lvl")
            sb.AppendLine("		from tblCustomer")
            sb.AppendLine("		where CustomerId = @ConvertedId")
            sb.AppendLine("		union all")
            sb.AppendLine("		select c.CustomerId, c.ParentId, c.CFullName, t.lvl + 1")
            sb.AppendLine("		from cte t inner join tblCustomer c on c.ParentId = t.CustomerId")
            sb.AppendLine("		where Deleted = 0 ")
            sb.AppendLine("	)")
            sb.AppendLine("	insert into @tmp ( CustomerId, ParentId, CFullName )")
            sb.AppendLine("	select CustomerId, ParentId, CFullName")
            sb.AppendLine("	from cte")
            sb.AppendLine("	where lvl > 1")
            sb.AppendLine("		")
            sb.AppendLine("    ")
            sb.AppendLine("    --Find all records that contains SMS number, this does not include all other related records such as record's parent or child, ")
            sb.AppendLine("    --and also converted prospect records")
            ' The left join with the test t.CustomerId is null keeps only matches outside both
            ' hierarchies. For example, a sibling under the same top customer with the same number
            ' is not reported.
            sb.AppendLine("    select c.CustomerId, c.CName, c.CFullName, c.RecordType, c.SMSNumber")
            sb.AppendLine("	from tblCustomer AS c left outer join")
            sb.AppendLine("		@tmp AS t ON c.CustomerId = t.CustomerId")
            sb.AppendLine("	where (t.CustomerId is null) and (c.SMSNumber = @smsnumber)")
            sb.AppendLine("	order by RecordType, CFullName, CName")
            sb.AppendLine("	")
            sb.AppendLine("	return 0")
            sb.AppendLine("")
            sb.AppendLine("end")

        End If

        ' Below 1.0.170 the builder is untouched, so an empty string is returned.
        Return sb.ToString

	End Function

End Class
