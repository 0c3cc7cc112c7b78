''' <summary>
''' Builds the T-SQL for a stored procedure that copies rows from a ttStatement table-valued
''' parameter into a table named at run time, returning an empty string below version 1.0.161. The
''' procedure checks and brackets the supplied name, then builds one INSERT ... SELECT over a fixed
''' list of 35 columns. It runs that statement through sp_executesql, passing the parameter rows
''' along. The target table must already exist with these column names. Unlike the table procedures,
''' this one has no try/catch, so errors reach the caller directly.
''' </summary>
Public Class usptmpStatementsGetRecordInsert
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("usptmpStatementsGetRecordInsert", pSource, pTarget)
        IsProc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sSql As New System.Text.StringBuilder
        ' "1.0.161" and later produce the script. Earlier versions return an empty string, and an
        ' unparsable string throws.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.161") Then
            Me.Drop_Object()
            ' The procedure name carries no schema prefix, so it is created in the default schema
            ' of the connection that runs this text.
            sSql.AppendLine("CREATE PROCEDURE usptmpStatementsGetRecordInsert")
            sSql.AppendLine("@tmpTable nvarchar(255),")
            ' The ttStatement type must already exist in the database before this CREATE runs, and
            ' READONLY is required for table-valued parameters.
            sSql.AppendLine("@ttStatement ttStatement READONLY")
            sSql.AppendLine("AS")
            sSql.AppendLine("BEGIN")
            sSql.AppendLine("	declare @script nvarchar(max), @crlf nvarchar(2), @target nvarchar(1024)")
            sSql.AppendLine("	select @crlf = CHAR(13) + CHAR(10)")
            ' PARSENAME splits on dots and QUOTENAME adds brackets. So 'dbo.tmpStatementsWS1'
            ' becomes [dbo].[tmpStatementsWS1], and a bare 'tmpStatementsWS1' becomes
            ' [tmpStatementsWS1] because the missing schema part turns into an empty string.
            sSql.AppendLine("	select @target = isnull(quotename(parsename(@tmpTable, 2)) + N'.', N'') + quotename(parsename(@tmpTable, 1))")
            ' @target ends up NULL when the object part cannot be parsed, for example a name with
            ' more than four dot-separated parts or a NULL argument.
            sSql.AppendLine("	if @target is null")
            sSql.AppendLine("	begin")
            ' The error at severity 16 echoes the supplied name, and the return stops before any
            ' dynamic SQL is built.
            sSql.AppendLine("		raiserror (N'Invalid object name ''%s''.', 16, 1, @tmpTable)")
            sSql.AppendLine("		return")
            sSql.AppendLine("	end")
            sSql.AppendLine("	")
            sSql.AppendLine("	set @script = ")
            ' The column list and the select list must stay in the same order. INSERT ... SELECT
            ' maps by position, so adding or moving one column means changing both lists
            ' identically.
            sSql.AppendLine("		  N'insert into ' + @target + ' ( ' + @crlf")
            sSql.AppendLine("		+ N'    SortOrder,' + @crlf")
            sSql.AppendLine("		+ N'    StatementDate,' + @crlf")
            sSql.AppendLine("		+ N'    CompanyAddress,' + @crlf")
            sSql.AppendLine("		+ N'    CustomerId,' + @crlf")
            sSql.AppendLine("		+ N'    TopCustomerId,' + @crlf")
            sSql.AppendLine("		+ N'    TopCustomerName,' + @crlf")
            sSql.AppendLine("		+ N'    CListID,' + @crlf")
            sSql.AppendLine("		+ N'    CName,' + @crlf")
            sSql.AppendLine("		+ N'    CFullName,' + @crlf")
            sSql.AppendLine("		+ N'    DisplayName,' + @crlf")
            sSql.AppendLine("		+ N'    CBAddr1,' + @crlf")
            sSql.AppendLine("		+ N'    CBAddr2,' + @crlf")
            sSql.AppendLine("		+ N'    CBAddr3,' + @crlf")
            sSql.AppendLine("		+ N'    CBAddr4,' + @crlf")
            sSql.AppendLine("		+ N'    CBCity,' + @crlf")
            sSql.AppendLine("		+ N'    CBState,' + @crlf")
            sSql.AppendLine("		+ N'    CBPostalCode,' + @crlf")
            sSql.AppendLine("		+ N'    QBTransactionId,' + @crlf")
            sSql.AppendLine("		+ N'    QBTransactionLineId,' + @crlf")
            sSql.AppendLine("		+ N'    TxnType,' + @crlf")
            sSql.AppendLine("		+ N'    TimeCreated,' + @crlf")
            sSql.AppendLine("		+ N'    TxnDate,' + @crlf")
            sSql.AppendLine("		+ N'    DueDate,' + @crlf")
            sSql.AppendLine("		+ N'    TxnDesc,' + @crlf")
            sSql.AppendLine("		+ N'    TxnAmount,' + @crlf")
            sSql.AppendLine("		+ N'    Balance,' + @crlf")
            sSql.AppendLine("		+ N'    TxnSortOrder,' + @crlf")
            sSql.AppendLine("		+ N'    ItemSortOrder,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDue,' + @crlf")
            sSql.AppendLine("		+ N'    CurrentDue,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDue1To30,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDue31To60,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDue61To90,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDueOver90,' + @crlf")
            sSql.AppendLine("		+ N'    AmountDue )' + @crlf")
            sSql.AppendLine("		+ N'select ' + @crlf")
            sSql.AppendLine("		+ N'    SortOrder,' + @crlf")
            sSql.AppendLine("		+ N'    StatementDate,' + @crlf")
            sSql.AppendLine("		+ N'    CompanyAddress,' + @crlf")
            sSql.AppendLine("		+ N'    CustomerId,' + @crlf")
            sSql.AppendLine("		+ N'    TopCustomerId,' + @crlf")
            sSql.AppendLine("		+ N'    TopCustomerName,' + @crlf")
            sSql.AppendLine("		+ N'    CListID,' + @crlf")
            sSql.AppendLine("		+ N'    CName,' + @crlf")
            sSql.AppendLine("		+ N'    CFullName,' + @crlf")
            sSql.AppendLine("		+ N'    DisplayName,' + @crlf")
            sSql.AppendLine("		+ N'    CBAddr1,' + @crlf")
            sSql.AppendLine("		+ N'    CBAddr2,' + @crlf")
            sSql.AppendLine("		+ N'    CBAddr3,' + @crlf")
            sSql.AppendLine("		+ N'    CBAddr4,' + @crlf")
            sSql.AppendLine("		+ N'    CBCity,' + @crlf")
            sSql.AppendLine("		+ N'    CBState,' + @crlf")
            sSql.AppendLine("		+ N'    CBPostalCode,' + @crlf")
            sSql.AppendLine("		+ N'    QBTransactionId,' + @crlf")
            sSql.AppendLine("		+ N'    QBTransactionLineId,' + @crlf")
            sSql.AppendLine("		+ N'    TxnType,' + @crlf")
            sSql.AppendLine("		+ N'    TimeCreated,' + @crlf")
            sSql.AppendLine("		+ N'    TxnDate,' + @crlf")
            sSql.AppendLine("		+ N'    DueDate,' + @crlf")
            sSql.AppendLine("		+ N'    TxnDesc,' + @crlf")
            sSql.AppendLine("		+ N'    TxnAmount,' + @crlf")
            sSql.AppendLine("		+ N'    Balance,' + @crlf")
            sSql.AppendLine("		+ N'    TxnSortOrder,' + @crlf")
            sSql.AppendLine("		+ N'    ItemSortOrder,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDue,' + @crlf")
            sSql.AppendLine("		+ N'    CurrentDue,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDue1To30,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDue31To60,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDue61To90,' + @crlf")
            sSql.AppendLine("		+ N'    DaysPastDueOver90,' + @crlf")
            sSql.AppendLine("		+ N'    AmountDue' + @crlf")
            ' A table-valued parameter is not visible inside the dynamic batch, so the statement
            ' reads from its own parameter @tmp instead.
            sSql.AppendLine("		+ N'from @tmp' + @crlf")
            sSql.AppendLine("	")
            ' The second argument declares @tmp with the same ttStatement type, and @ttStatement
            ' is bound to it. That is how the caller's rows reach the dynamic INSERT.
            sSql.AppendLine("    exec sp_executesql @script, N'@tmp ttStatement readonly', @ttStatement")
            sSql.AppendLine("    ")
            sSql.AppendLine("END")
        End If
        Return sSql.ToString
    End Function
End Class
