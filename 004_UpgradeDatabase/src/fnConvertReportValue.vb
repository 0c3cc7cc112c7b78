Public Class fnConvertReportValue
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnConvertReportValue", pSource, pTarget)
        IsFunc = True
    End Sub

    ''' <summary>
    ''' pCheckVerision is read only for nothing here, so the same script is built on every call
    ''' whatever version is passed.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder

        Drop_Object()

        sb.AppendLine("CREATE FUNCTION dbo.fnConvertReportValue (@val nvarchar(max), @isFilter bit)")
        sb.AppendLine("RETURNS nvarchar(max)")
        sb.AppendLine("AS")
        sb.AppendLine("BEGIN")
        ' A NULL @isFilter fails the = 0 test, because NULL = 0 is unknown, so it takes the filter
        ' branch.
        sb.AppendLine("	if(@isFilter = 0)")
        sb.AppendLine("		BEGIN")
        ' Example: 'Job Start' becomes 'Production Time' and 'Job End' becomes NULL, while an
        ' unlisted name such as 'Customer' passes through unchanged.
        sb.AppendLine("		return(case @val when 'Travel Start' then 'Travel Time'")
        sb.AppendLine("		when 'Travel End' then NULL")
        sb.AppendLine("		when 'Travel Desc' then NULL")
        sb.AppendLine("		when 'Job Start' then 'Production Time'")
        sb.AppendLine("		when 'Job End' then NULL")
        sb.AppendLine("		when 'Job Desc' then NULL")
        sb.AppendLine("		when 'Other Start' then 'Other Time'")
        sb.AppendLine("		when 'Other End' then NULL")
        sb.AppendLine("		when 'Other Desc' then NULL")
        sb.AppendLine("		when 'Job Date' then 'Completed Date'")
        sb.AppendLine("		else @val end)")
        sb.AppendLine("		END")
        sb.AppendLine("	else")
        sb.AppendLine("		BEGIN")
        ' In LIKE, [[] stands for a literal [, so only a filter naming the bracketed field matches.
        sb.AppendLine("		if @val like '%[[]Travel Start]%' return NULL")
        sb.AppendLine("		if @val like '%[[]Travel End]%' return NULL")
        sb.AppendLine("		if @val like '%[[]Travel Desc]%' return NULL")
        sb.AppendLine("		if @val like '%[[]Job Start]%' return NULL")
        sb.AppendLine("		if @val like '%[[]Job End]%' return NULL")
        sb.AppendLine("		if @val like '%[[]Job Desc]%' return NULL")
        sb.AppendLine("		if @val like '%[[]Other Start]%' return NULL")
        sb.AppendLine("		if @val like '%[[]Other End]%' return NULL")
        sb.AppendLine("		if @val like '%[[]Other Desc]%' return NULL")
        ' Filter text that names none of the nine fields is returned unchanged, including text
        ' that holds a field name without the brackets.
        sb.AppendLine("		return @val")
        sb.AppendLine("		END")

        sb.AppendLine("	return @val")
        sb.AppendLine("END")

        Return sb.ToString

    End Function

End Class
