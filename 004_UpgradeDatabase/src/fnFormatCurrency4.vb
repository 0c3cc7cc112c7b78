''' <summary>
''' Generates a SQL function that formats a decimal(18,4) as a dollar amount with thousands
''' separators, wrapping negatives in parentheses. The method returns an empty string below version
''' 1.0.162. Otherwise it calls Drop_Object and returns the script.
''' </summary>
Public Class fnFormatCurrency4
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnFormatCurrency4", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.162") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        sb.AppendLine("create function dbo.fnFormatCurrency4(@val decimal(18, 4)) returns nvarchar(26) as")
        sb.AppendLine("begin")
        sb.AppendLine("")
        sb.AppendLine("declare @ret nvarchar(26), @neg bit;")
        sb.AppendLine("select @neg = case when @val < 0 then 1 else 0 end;")
        sb.AppendLine("if @neg = 1 set @val = -1 * @val;")
        ' The sign is removed before conversion, so the string holds only digits and the point. A
        ' NULL input converts as 0 and returns '$0.0000'.
        sb.AppendLine("set @ret = convert(nvarchar(26), isnull(@val, 0));")
        sb.AppendLine("")
        sb.AppendLine("declare @before nvarchar(26), @after nvarchar(26);")
        sb.AppendLine("if charindex('.', @ret) > 0 begin")
        sb.AppendLine("    set @after = substring(@ret, charindex('.', @ret), len(@ret));")
        sb.AppendLine("    set @before = substring(@ret, 1, charindex('.', @ret) - 1);")
        sb.AppendLine("end else begin")
        sb.AppendLine("    set @before = @ret;")
        sb.AppendLine("    set @after = '';")
        sb.AppendLine("end")
        sb.AppendLine("")
        sb.AppendLine("declare @i int;")
        sb.AppendLine("if len(@before) > 3 begin")
        sb.AppendLine("    set @i = 3;")
        sb.AppendLine("    while @i < len(@before) begin")
        ' Commas are inserted from the right. For 1234567.5000, @before is '1234567'. With @i at 3
        ' it becomes '1234,567'; with @i at 7 it becomes '1,234,567'. At 11, @i is not below the
        ' length of 9, so the loop ends. Adding 4 each time skips three digits plus the comma
        ' already placed.
        sb.AppendLine("        set @before = substring(@before, 1, len(@before) - @i) + ',' + right(@before, @i);")
        sb.AppendLine("        set @i = @i + 4;")
        sb.AppendLine("    end")
        sb.AppendLine("end")
        sb.AppendLine("")
        sb.AppendLine("set @ret = '$' + @before + @after;")
        ' For example, -1234.5 becomes '($1,234.5000)'.
        sb.AppendLine("if @neg = 1 set @ret = '(' + @ret + ')';")
        sb.AppendLine("")
        sb.AppendLine("return @ret;")
        sb.AppendLine("")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class
