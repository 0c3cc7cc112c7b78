Public Class usptmpItemSearch
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpItemSearch", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sSql As New System.Text.StringBuilder
        ' System.Version compares component by component, so "1.0.200" passes and "1.0.195" skips
        ' everything. A string that cannot be parsed as a version throws here instead of
        ' returning.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.196") Then
            ' Drop_Object is called only on the version-matched path, before the CREATE text is
            ' built. Below the threshold nothing is dropped.
            Me.Drop_Object()
            sSql.AppendLine("CREATE procedure [dbo].[usptmpItemSearch](@workstation nvarchar(255), @tmpTable nvarchar(1024) output, @docreate bit output) as")
            sSql.AppendLine("begin try")
            sSql.AppendLine("")
            sSql.AppendLine("--Assures tmpItemSearch<WSX> exists.  ")
            sSql.AppendLine("--The VerX value in @field variable is how to determine when the desired structure has changed and we need to drop and create the table, i.e. change it from Ver1 to Ver2 when changing other schema.")
            sSql.AppendLine("set nocount on; ")
            sSql.AppendLine("declare @script nvarchar(max), @crlf nvarchar(2), @hasfield bit, @field nvarchar(256)")
            ' With @workstation = N'WS1' the table becomes tmpItemSearchWS1. A table built under
            ' an older marker, such as Ver4, has no Ver5 column and is rebuilt on the next call.
            sSql.AppendLine("select @crlf = CHAR(13) + CHAR(10), @field = N'Ver5', @tmpTable = N'tmpItemSearch' + @workstation")
            sSql.AppendLine("")
            sSql.AppendLine("if object_id(@tmpTable) is null")
            sSql.AppendLine("    select @docreate = 1")
            sSql.AppendLine("else begin")
            ' COL_LENGTH yields NULL when the table or the column is missing. The IsNull guard
            ' also treats a NULL @hasfield as out of date, so any doubt leads to drop and
            ' recreate.
            sSql.AppendLine("    select @hasfield = case when COL_LENGTH(N'dbo.' + QUOTENAME(@tmpTable), @field) IS NOT NULL then 1 else 0 end")
            sSql.AppendLine("    if IsNull(@hasfield, 0) = 1")
            sSql.AppendLine("        select @docreate = 0")
            sSql.AppendLine("    else begin")
            ' QUOTENAME keeps workstation text with spaces or brackets a single identifier in the
            ' dynamic DROP.
            sSql.AppendLine("        select @script = N'drop table ' + QUOTENAME(@tmpTable)")
            sSql.AppendLine("        exec sp_executesql @script")
            sSql.AppendLine("        select @docreate = 1")
            sSql.AppendLine("    end")
            sSql.AppendLine("end")
            sSql.AppendLine("")
            ' When @docreate is 0 the existing table and its rows are left untouched. Unlike the
            ' statements procedures, there is no delete branch here.
            sSql.AppendLine("if @docreate = 1")
            sSql.AppendLine("begin")
            sSql.AppendLine("    set @script = ")
            sSql.AppendLine("      N'CREATE TABLE dbo.[tmpItemSearch](' + @crlf")
            ' Id has no default, so each insert must supply its own uniqueidentifier, and the
            ' clustered primary key rejects duplicates.
            sSql.AppendLine("    + N'Id uniqueidentifier NOT NULL,' + @crlf")
            sSql.AppendLine("    + N'Selected int NOT NULL CONSTRAINT [DF_tmpItemSearch_Selected] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'FullName nvarchar(255) NULL,' + @crlf")
            sSql.AppendLine("    + N'Name nvarchar(255) NULL,' + @crlf")
            sSql.AppendLine("    + N'[Desc] nvarchar(max) NULL,' + @crlf")
            sSql.AppendLine("    + N'Price decimal(21, 7) NOT NULL CONSTRAINT [DF_tmpItemSearch_Price] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'TableName nvarchar(50) NULL,' + @crlf")
            sSql.AppendLine("    + N'Type nvarchar(255) NULL,' + @crlf")
            sSql.AppendLine("    + N'ListType smallint NOT NULL CONSTRAINT [DF_tmpItemSearch_ListType] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'SortOrder int NOT NULL CONSTRAINT [DF_tmpItemSearch_SortOrder] DEFAULT (0),' + @crlf")
            sSql.AppendLine("    + N'Site nvarchar(50) NULL,' + @crlf")
            sSql.AppendLine("    + N'ManufacturerPartNumber nvarchar(255) NULL,' + @crlf")
            sSql.AppendLine("    + N'PreferredVendor nvarchar(255) NULL,' + @crlf")
            sSql.AppendLine("    + N'ItemSearchTimestamp datetime NOT NULL CONSTRAINT [DF_tmpItemSearch_ItemSearchTimestamp] DEFAULT (getdate()),' + @crlf")
            sSql.AppendLine("    + N'RowVer timestamp NOT NULL,' + @crlf")
            ' Building the marker column from @field means a freshly created table always carries
            ' the name the check above looks for. Only the column's presence matters.
            sSql.AppendLine("    + @field + N' bit NULL,' + @crlf")
            sSql.AppendLine("    + N'CONSTRAINT [PK_tmpItemSearch] PRIMARY KEY CLUSTERED (Id ASC) ' + @crlf")
            sSql.AppendLine("    + N'WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]' + @crlf")
            sSql.AppendLine("    + N') ON [PRIMARY];' + @crlf")
            sSql.AppendLine("")
            ' Every occurrence of the prefix is replaced, so for WS1 the constraint
            ' DF_tmpItemSearch_Price becomes DF_tmpItemSearchWS1_Price. This keeps constraint
            ' names distinct between workstations. Closing brackets are doubled because the name
            ' sits inside [ ] delimiters.
            sSql.AppendLine("    set @script = replace(@script, N'tmpItemSearch', replace(@tmpTable, N']', N']]'))")
            sSql.AppendLine("    exec sp_executesql @script")
            sSql.AppendLine("end")
            sSql.AppendLine("")
            sSql.AppendLine("end try begin catch")
            sSql.AppendLine("    declare @ErrorMessage nvarchar(max), @ErrorSeverity int, @ErrorState int;")
            ' The error is raised again with its severity and state kept and ' Line n' appended,
            ' so the caller sees where in the procedure body it failed.
            sSql.AppendLine("    select @ErrorMessage = ERROR_MESSAGE() + ' Line ' + cast(ERROR_LINE() as nvarchar(5)), @ErrorSeverity = ERROR_SEVERITY(), @ErrorState = ERROR_STATE();")
            sSql.AppendLine("    raiserror (@ErrorMessage, @ErrorSeverity, @ErrorState);")
            sSql.AppendLine("end catch")
        End If
        Return sSql.ToString
    End Function
End Class
