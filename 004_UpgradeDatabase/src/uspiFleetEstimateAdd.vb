Public Class uspiFleetEstimateAdd
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspiFleetEstimateAdd", pSource, pTarget)
        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder

        ' Below 1.0.156 the method returns an empty string, and Drop_Object is not called.
        If New Version(pCheckVerision) >= New Version("1.0.156") Then
            Drop_Object()

            b.AppendLine("CREATE PROCEDURE [dbo].[uspiFleetEstimateAdd] ( @EstimateId uniqueidentifier, @JobId uniqueidentifier, @CJobTypeRef nvarchar(4000), @CName nvarchar(4000), @UserName nvarchar(4000)")
            b.AppendLine("        ,  @CJobStatus smallint, @SchedStart smallint, @SchedEnd smallint, @SchedUserId int, @SchedDate datetime ) AS")
            b.AppendLine("BEGIN")
            b.AppendLine("    set nocount on")
            b.AppendLine("    declare @parentId uniqueidentifier")
            b.AppendLine("    declare @parentClistId nvarchar(255), @newCListId nvarchar(255)")
            b.AppendLine("    declare @recordType tinyint")
            b.AppendLine("    declare @result integer")
            b.AppendLine("")
            b.AppendLine("    declare @tmpId uniqueidentifier, @tmpNewId uniqueidentifier;")
            b.AppendLine("    declare @tmpType tinyint;")
            b.AppendLine("    declare @tmp table (tOrder int identity(1,1) not null, CustomerId uniqueidentifier not null, RecordType tinyint not null);")
            b.AppendLine("    declare @tmpResult table (CustomerId uniqueidentifier not null);")
            b.AppendLine("")
            b.AppendLine("    --identify unconverted parents")
            ' Recursive CTE: the anchor is the job row, and each step adds the row whose
            ' CustomerId equals the previous row's ParentId, climbing until a ParentId matches no
            ' row.
            b.AppendLine("    with parents (CustomerId, ParentId, RecordType) as")
            b.AppendLine("    (")
            b.AppendLine("       select CustomerId, ParentId, RecordType")
            b.AppendLine("       from dbo.tblCustomer")
            b.AppendLine("       where CustomerId = @JobId")
            b.AppendLine("       union all")
            b.AppendLine("       select c.CustomerId, c.ParentId, c.RecordType")
            b.AppendLine("       from dbo.tblCustomer c join parents p on c.CustomerId = p.ParentId")
            b.AppendLine("    )")
            b.AppendLine("")
            b.AppendLine("    insert @tmp")
            b.AppendLine("    select p.CustomerId, p.RecordType")
            b.AppendLine("    from Parents p left join dbo.tblCustomer c on p.CustomerId = c.ConvertedToId")
            ' Keeps ancestors only, never the job itself, of RecordType 0 or 1, for which no
            ' tblCustomer row has a ConvertedToId pointing at them.
            b.AppendLine("    where p.CustomerId <> @JobId and p.RecordType in (0, 1) and c.ConvertedToId is null")
            b.AppendLine("")
            b.AppendLine("    --convert unconverted parents")
            b.AppendLine("    while (select count(*) from @tmp) > 0")
            b.AppendLine("    begin")
            b.AppendLine("        set @tmpId = null; set @tmpType = null;")
            ' Each pass takes the row with the highest tOrder; deleting it by CustomerId shrinks
            ' @tmp, so the loop ends.
            b.AppendLine("        select top 1 @tmpId = CustomerId, @tmpType = RecordType from @tmp order by tOrder desc")
            b.AppendLine("        delete @tmp where CustomerId = @tmpId")
            b.AppendLine("")
            ' Clearing both before each conversion stops the previous ancestor's new id from being
            ' reused when a conversion returns no row.
            b.AppendLine("        delete @tmpResult; set @tmpNewId = null;")
            b.AppendLine("        if @tmpType = 0")
            ' insert ... exec captures the called procedure's result set, which must be a single
            ' uniqueidentifier column to fit @tmpResult.
            b.AppendLine("            insert @tmpResult exec dbo.uspProspectFromCustomer @tmpId, @UserName")
            b.AppendLine("        else if @tmpType = 1")
            b.AppendLine("            insert @tmpResult exec dbo.uspProspectLocationFromLocation @tmpId, @UserName")
            b.AppendLine("")
            b.AppendLine("        select top 1 @tmpNewId = CustomerId from @tmpResult")
            b.AppendLine("")
            b.AppendLine("        --uspProspectLocationOrJobAdd copies contacts but uspProspectFromCustomer and uspProspectLocationFromLocation do not.")
            b.AppendLine("        insert dbo.tblContact(CustomerId, ACName, ACType, ACPhone)")
            b.AppendLine("        select @tmpNewId, ACName, ACType, ACPhone")
            b.AppendLine("        from dbo.tblContact where CustomerId = @tmpId")
            b.AppendLine("    end")
            b.AppendLine("")
            b.AppendLine("    select @parentId = ParentId, @recordType = RecordType from dbo.tblCustomer where CustomerId = @JobId")
            ' For RecordType below 10, the CListID comes from the row whose ConvertedToId equals
            ' the parent id; otherwise it comes from the parent row itself.
            b.AppendLine("    if @recordType < 10")
            b.AppendLine("        select @parentClistId = CListID from dbo.tblCustomer where ConvertedToId = @parentId")
            b.AppendLine("    else")
            b.AppendLine("        select @parentClistId = CListID from dbo.tblCustomer where CustomerId = @parentId")
            b.AppendLine("")
            ' Severity 16 raises an error to the caller; states 1 and 2 tell the two failure
            ' points apart, and both return -1.
            b.AppendLine("    if @parentClistId is null begin raiserror('uspiFleetEstimateAdd: Parent CListID not found.', 16, 1); return -1; end")
            b.AppendLine("")
            ' 'P' plus a 36-character GUID string gives a 37-character id, within nvarchar(255).
            b.AppendLine("    select @newCListId = 'P' + cast(newid() as nvarchar(255))")
            b.AppendLine("    exec uspProspectLocationOrJobAdd @newCListId, @CName, @CName, @UserName, @parentClistId, 1, @EstimateId")
            b.AppendLine("")
            ' Confirms that uspProspectLocationOrJobAdd created a row with the caller's
            ' @EstimateId, which was passed as its last argument.
            b.AppendLine("    set @result = (select count(*) from tblCustomer where CustomerId = @EstimateId)")
            b.AppendLine("    if @result <> 1 begin raiserror('uspiFleetEstimateAdd: Estimate not created.', 16, 2); return -1; end")
            b.AppendLine("")
            ' Job type, status and schedule are applied in a separate update once the row is known
            ' to exist.
            b.AppendLine("    update dbo.tblCustomer set CJobTypeRef = @CJobTypeRef, CJobStatus = @CJobStatus, SchedDate = @SchedDate, SchedStart = @SchedStart, SchedEnd = @SchedEnd, SchedUserId = @SchedUserId")
            b.AppendLine("    where CustomerId = @EstimateId")
            b.AppendLine("END")
        End If

        Return b.ToString
    End Function

End Class
