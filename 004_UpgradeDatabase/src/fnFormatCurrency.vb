''' <summary>
''' Supplies the T-SQL that creates the scalar SQL Server function dbo.fnFormatCurrency, registered
''' with TableBase under that name with IsFunc set. Create_Table_Sql is the single entry point: it
''' parses the version string, and only from 1.0.143 on does it call Drop_Object and return the
''' create script; otherwise it returns an empty string. The generated function rounds to cents,
''' strips the sign, inserts thousands separators, adds a dollar sign and wraps negatives in
''' parentheses.
''' </summary>
Public Class fnFormatCurrency
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnFormatCurrency", pSource, pTarget)
        IsFunc = True
    End Sub
    ''' <summary>
    ''' pCheckVerision must parse as a System.Version, such as "1.0.143"; any other text makes the
    ''' Version constructor throw before anything is built.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder
        ' Below version 1.0.143 nothing is emitted and Drop_Object is not reached.
        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            ' Drop_Object runs before the text is assembled, and the returned script holds only
            ' the create statement with no drop of its own.
            Drop_Object()
            result.AppendLine("create function dbo.fnFormatCurrency (@value decimal(18,4) ) returns nvarchar(25)")
            result.AppendLine("as")
            result.AppendLine("begin")
            result.AppendLine("    declare @monetary_value decimal(18,2)")
            result.AppendLine("    declare @return_value varchar(20)")
            result.AppendLine("    declare @is_negative bit")
            result.AppendLine("")
            ' Rounds to cents first: 1234.5678 becomes 1234.57.
            result.AppendLine("    set @monetary_value = round(@value, 2)")
            result.AppendLine("")
            ' The sign is recorded and then removed, so the comma logic below works only on digits
            ' and the point; for example, -1234.5 is formatted as 1234.50.
            result.AppendLine("    select @is_negative = case when @monetary_value<0 then 1 else 0 end")
            result.AppendLine("")
            result.AppendLine("    if @is_negative = 1")
            result.AppendLine("        set @monetary_value = -1*@monetary_value")
            result.AppendLine("")
            ' isnull keeps the decimal(18,2) type, so a NULL input comes out as "$0.00".
            result.AppendLine("    set @return_value = convert(varchar, isnull(@monetary_value, 0))")
            result.AppendLine("")
            result.AppendLine("")
            result.AppendLine("    declare @before varchar(20), @after varchar(20)")
            result.AppendLine("")
            ' The split keeps the decimal point with @after, so 1234567.00 gives @before 1234567
            ' and @after .00.
            result.AppendLine("    if charindex ('.', @return_value )>0 begin")
            result.AppendLine("        set @after= substring(@return_value,  charindex ('.', @return_value ), len(@return_value))")
            result.AppendLine("        set @before= substring(@return_value,1,  charindex ('.', @return_value )-1)")
            result.AppendLine("    end")
            result.AppendLine("    else begin")
            result.AppendLine("        set @before = @return_value")
            result.AppendLine("        set @after=''")
            result.AppendLine("    end")
            result.AppendLine("")
            result.AppendLine("    -- after every third character:")
            result.AppendLine("    declare @i int")
            ' Integer parts of three digits or fewer skip the loop, so 999.00 stays $999.00.
            result.AppendLine("    if len(@before)>3 begin")
            result.AppendLine("        set @i = 3")
            ' @i counts characters from the right end. Each comma lengthens the string by one, so
            ' the next split is 4 characters further along. For example, 1234567 becomes 1234,567
            ' and then 1,234,567.
            result.AppendLine("        while @i>1 and @i < len(@before) begin")
            result.AppendLine("            set @before = substring(@before,1,len(@before)-@i) + ',' + right(@before,@i)")
            result.AppendLine("            set @i = @i + 4")
            result.AppendLine("        end")
            result.AppendLine("    end")
            result.AppendLine("    set @return_value = '$' + @before + @after")
            result.AppendLine("")
            ' Negatives are shown in parentheses without a minus sign: -1234.5 gives ($1,234.50).
            result.AppendLine("    if @is_negative = 1")
            result.AppendLine("        set @return_value = '(' + @return_value + ')'")
            result.AppendLine("")
            result.AppendLine("    return @return_value")
            result.AppendLine("end")
        End If
        Return result.ToString
    End Function
End Class
