Public Class usptmpPostWorkOrders
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("usptmpPostWorkOrders", pSource, pTarget)
        Me.IsProc = True
    End Sub

    ''' <summary>
    ''' Same version gate as the other builders: below 1.0.195 the result is an empty string and
    ''' Drop_Object is not called.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim script As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.195") Then

            Drop_Object()
            ' @tmpTable and @docreate are output parameters. The caller receives the generated
            ' table name and learns whether the table was created (1) or only cleared (0).
            script.AppendLine("CREATE procedure dbo.usptmpPostWorkOrders(@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @docreate bit output) as")
            script.AppendLine("begin try")
            script.AppendLine("")
            script.AppendLine("--Assures tmpPostWorkOrders<WSX> exists and is empty.  ")
            script.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            script.AppendLine("set nocount on; ")
            script.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256)")
            ' For @workstation WS7 the table name becomes tmpPostWorkOrdersWS7. A null
            ' @workstation makes @tmpTable null.
            script.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver4', @tmpTable = N'tmpPostWorkOrders' + @workstation")
            script.AppendLine("")
            script.AppendLine("if object_id(quotename(@tmpTable)) is null")
            script.AppendLine("    select @docreate = 1")
            script.AppendLine("else begin")
            ' COL_LENGTH returns null when the marker column is missing. That maps to 0 here and
            ' sends control down the drop-and-recreate path.
            script.AppendLine("    select @hasfield = case when COL_LENGTH(N'dbo.' + quotename(@tmpTable), @field) IS NOT NULL then 1 else 0 end")
            script.AppendLine("    if IsNull(@hasfield, 0) = 1")
            script.AppendLine("        select @docreate = 0")
            script.AppendLine("    else begin")
            ' quotename brackets the generated name, so workstation strings containing spaces or
            ' punctuation still form a valid object name.
            script.AppendLine("        select @script = N'drop table ' + quotename(@tmpTable)")
            script.AppendLine("        exec sp_executesql @script")
            script.AppendLine("        select @docreate = 1")
            script.AppendLine("    end")
            script.AppendLine("end")
            script.AppendLine("")
            script.AppendLine("if @docreate = 1")
            script.AppendLine("begin")
            script.AppendLine("    set @script = ")
            ' The name is written as a placeholder so that one statement text serves every
            ' workstation. The replace further down substitutes the real name wherever the
            ' placeholder appears.
            script.AppendLine("      N'CREATE TABLE dbo.[tmpPostWorkOrders](' + @crlf")
            script.AppendLine("    + N'Id int IDENTITY(1,1) NOT NULL,' + @crlf")
            script.AppendLine("    + N'CustomerId uniqueidentifier NOT NULL,' + @crlf")
            script.AppendLine("    + N'CName nvarchar(255) NULL,' + @crlf")
            script.AppendLine("    + N'CJobTypeRef nvarchar(255) NULL,' + @crlf")
            ' Constraint and index names also contain the placeholder, so each workstation's copy
            ' gets distinct names such as DF_tmpPostWorkOrdersWS7_JobStatus. A fixed constraint
            ' name would collide across workstation tables, because constraint names must be
            ' unique within a schema.
            script.AppendLine("    + N'JobStatus smallint NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_JobStatus] DEFAULT (1),' + @crlf")
            script.AppendLine("    + N'SchedDate datetime NULL,' + @crlf")
            script.AppendLine("    + N'StartTime datetime NULL,' + @crlf")
            script.AppendLine("    + N'EndTime datetime NULL,' + @crlf")
            script.AppendLine("    + N'JobTotal decimal(18, 4) NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_JobTotal] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'PaymentTotal decimal(18, 4) NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_PaymentTotal] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'Balance decimal(18, 4) NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_Balance] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'NextDate nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'NextCustomDate nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'RecurringPattern nvarchar(25) NULL,' + @crlf")
            script.AppendLine("    + N'Notes nvarchar(max) NULL,' + @crlf")
            script.AppendLine("    + N'PmtDate datetime NULL,' + @crlf")
            script.AppendLine("    + N'PmtAmount decimal(18, 4) NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_PmtAmount] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'PmtMethod nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'PmtNumber nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'PmtMemo nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'TmTravelStart datetime NULL,' + @crlf")
            script.AppendLine("    + N'TmTravelEnd datetime NULL,' + @crlf")
            script.AppendLine("    + N'TmTravelMins int NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_TmTravelMins] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'TmTravelDesc nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'TmJobStart datetime NULL,' + @crlf")
            script.AppendLine("    + N'TmJobEnd datetime NULL,' + @crlf")
            script.AppendLine("    + N'TmJobMins int NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_TmJobMins] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'TmJobDesc nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'TmOtherStart datetime NULL,' + @crlf")
            script.AppendLine("    + N'TmOtherEnd datetime NULL,' + @crlf")
            script.AppendLine("    + N'TmOtherMins int NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_TmOtherMins] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'TmOtherDesc nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'UInitial nvarchar(50) NULL,' + @crlf")
            script.AppendLine("    + N'CustomerName nvarchar(255) NULL,' + @crlf")
            script.AppendLine("    + N'ItemsUnlocked smallint NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_ItemsUnlocked] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'[Include] smallint NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_Include] DEFAULT (-1),' + @crlf")
            script.AppendLine("    + N'JobException nvarchar(255) NULL,' + @crlf")
            script.AppendLine("    + N'CompletedDate datetime NULL,' + @crlf")
            script.AppendLine("    + N'ProductionTime int NOT NULL CONSTRAINT [DF_tmpPostWorkOrders_ProductionTime] DEFAULT (0),' + @crlf")
            script.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            ' The marker column comes from @field without quoting, so that value must be a plain
            ' identifier. On the next call, the COL_LENGTH check looks for this same column.
            script.AppendLine("    + @field + N' bit NULL,' + @crlf")
            script.AppendLine("    + N'CONSTRAINT [PK_tmpPostWorkOrders] PRIMARY KEY CLUSTERED (Id ASC) ' + @crlf")
            script.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            script.AppendLine("    + N') ON [PRIMARY]' + @crlf")
            script.AppendLine("    + N'CREATE NONCLUSTERED INDEX [IX_tmpPostWorkOrders_CustomerId] ON dbo.[tmpPostWorkOrders] (CustomerId ASC) ON [PRIMARY];' + @crlf")
            script.AppendLine("")
            ' Every occurrence of the placeholder becomes the real name, including those inside
            ' the DF_, PK_ and IX_ names. Any ] in the real name is doubled first, because the
            ' placeholder sits inside square brackets in several places.
            script.AppendLine("    set @script = replace(@script, N'tmpPostWorkOrders', replace(@tmpTable, N']', N']]'))")
            script.AppendLine("    exec sp_executesql @script")
            script.AppendLine("end else begin")
            ' A reused table keeps its structure. DELETE removes the rows but, unlike recreating
            ' the table, does not reset the Id identity counter.
            script.AppendLine("    select @script = N'delete ' + quotename(@tmpTable)")
            script.AppendLine("    exec sp_executesql @script")
            script.AppendLine("end")
            script.AppendLine("")
            script.AppendLine("end try begin catch")
            script.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            script.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            script.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            script.AppendLine("end catch")

        End If

        Return script.ToString

    End Function

End Class
