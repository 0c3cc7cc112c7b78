''' <summary>
''' Builds the script for a T-SQL function that filters a string in up to two passes. The first pass
''' keeps only the characters in a whitelist, and the second removes the characters in a blacklist.
''' Create_Table_Sql returns an empty string below version 1.0.147. From that version on it calls
''' Drop_Object and returns the CREATE FUNCTION text. The generated function scans the input one
''' character at a time with nested WHILE loops, comparing each character against every filter
''' character until one matches.
''' </summary>
Public Class fnFilterCharacters
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnFilterCharacters", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.147") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        sb.AppendLine("create function dbo.fnFilterCharacters (@strToClean nvarchar(max), @validChars nvarchar(4000) = null, @invalidChars as nvarchar(4000) = null) returns nvarchar(max) as")
        sb.AppendLine("begin")
        sb.AppendLine("/*  Don't pass trailing spaces in @validChars or @invalidChars, tsql removes them by definition.")
        sb.AppendLine("There may be better ways to do this from a performance standpoint, i.e. using patindex function, perhaps, but it wasn't readily apparent to me how to do that.")
        sb.AppendLine("Therefore, I'm using the old school way of explicit loop mechanisms.")
        sb.AppendLine("In C++ or C#.Net code, old school loops always tested faster (when not designed poorly) than advanced library functions simply because they didn't have the")
        sb.AppendLine("overhead of the library functions which must ultimately do the same thing anyhow, so I'm assuming the same principles here.")
        sb.AppendLine("I'm designing this such that:")
        sb.AppendLine("1. If @strToClean is null or both filter strings are null, return null.")
        sb.AppendLine("2. If @strToClean = '' return ''.  If @validChars = '' return ''.  If @invalidChars = '', no @strToClean characters are removed by the @invalidChars code block.")
        sb.AppendLine("3. If Len(@validChars) > 0, strip all but valid chars from input str.")
        sb.AppendLine("4. If Len(@invalidChars) > 0, strip all invalid chars from input str.")
        sb.AppendLine("3 and 4 imply you can supply both @validChars and @invalidChars and it will do both although it doesn't seem to make sense to do so.")
        sb.AppendLine("A sample implementation: select dbo.fnFilterCharacters('4.7 (Internal)', '0123456789.', default)")
        sb.AppendLine("*/")
        sb.AppendLine("")
        sb.AppendLine("declare @cleanStr nvarchar(max), @c nvarchar(1);")
        sb.AppendLine("declare @i int, @j int, @strToCleanLen int, @charsLen int, @notInvalid bit;")
        sb.AppendLine("")
        ' IsNull returns its second argument when the first is NULL, so this test is true only
        ' when both filters are NULL.
        sb.AppendLine("if @strToClean is null or IsNull(@validChars, @invalidChars) is null return null")
        ' Len ignores trailing spaces, so an input made only of spaces also counts as empty and is
        ' returned unchanged.
        sb.AppendLine("if Len(@strToClean) = 0 return @strToClean")
        sb.AppendLine("if @validChars is not null and Len(@validChars) = 0 return @validChars")
        sb.AppendLine("")
        ' Len drops trailing spaces here too, so a trailing space in a filter is never compared. A
        ' space elsewhere in the filter can still match.
        sb.AppendLine("set @charsLen = Len(IsNull(@validChars, ''))")
        sb.AppendLine("if @charsLen > 0")
        sb.AppendLine("begin")
        sb.AppendLine("    select @cleanStr = '', @i = 1, @strToCleanLen = Len(@strToClean)")
        ' @strToCleanLen comes from Len, so trailing spaces of the input are never visited and are
        ' dropped from the result whenever a pass runs.
        sb.AppendLine("    while @i <= @strToCleanLen")
        sb.AppendLine("    begin")
        sb.AppendLine("        set @c = SubString(@strToClean, @i, 1)")
        sb.AppendLine("        set @j = 1")
        sb.AppendLine("        while @j <= @charsLen")
        sb.AppendLine("        begin")
        ' Equality follows the database collation, so under a case-insensitive collation 'a' in
        ' the whitelist also keeps 'A'.
        sb.AppendLine("            if @c = SubString(@validChars, @j, 1)")
        sb.AppendLine("            begin")
        sb.AppendLine("                set @cleanStr = @cleanStr + @c")
        sb.AppendLine("                break")
        sb.AppendLine("            end")
        sb.AppendLine("")
        sb.AppendLine("            set @j = @j + 1")
        sb.AppendLine("        end")
        sb.AppendLine("")
        sb.AppendLine("        set @i = @i + 1")
        sb.AppendLine("    end")
        sb.AppendLine("")
        ' The whitelist result replaces @strToClean, so the blacklist pass below works on already
        ' filtered text. For example, '4.7 (Internal)' with '0123456789.' keeps '4', '.' and '7'
        ' and becomes '4.7'.
        sb.AppendLine("    set @strToClean = @cleanStr")
        sb.AppendLine("end")
        sb.AppendLine("")
        sb.AppendLine("set @charsLen = Len(IsNull(@invalidChars, ''))")
        sb.AppendLine("if @charsLen > 0")
        sb.AppendLine("begin")
        sb.AppendLine("    select @cleanStr = '', @i = 1, @strToCleanLen = Len(@strToClean)")
        sb.AppendLine("    while @i <= @strToCleanLen")
        sb.AppendLine("    begin")
        sb.AppendLine("        set @c = SubString(@strToClean, @i, 1)")
        ' @notInvalid is reset to 1 for every character. It drops to 0 only when a blacklist
        ' character matches, and the inner loop then breaks early.
        sb.AppendLine("        select @j = 1, @notInvalid = 1")
        sb.AppendLine("        while @j <= @charsLen")
        sb.AppendLine("        begin")
        sb.AppendLine("            if @c = SubString(@invalidChars, @j, 1)")
        sb.AppendLine("            begin")
        sb.AppendLine("                set @notInvalid = 0")
        sb.AppendLine("                break")
        sb.AppendLine("            end")
        sb.AppendLine("")
        sb.AppendLine("            set @j = @j + 1")
        sb.AppendLine("        end")
        sb.AppendLine("")
        ' For example, 'a-b-c' with @invalidChars '-' keeps a, b and c and returns 'abc'.
        sb.AppendLine("        if @notInvalid = 1 set @cleanStr = @cleanStr + @c")
        sb.AppendLine("        set @i = @i + 1")
        sb.AppendLine("    end")
        sb.AppendLine("")
        sb.AppendLine("    set @strToClean = @cleanStr")
        sb.AppendLine("end")
        sb.AppendLine("")
        sb.AppendLine("return @strToClean")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class
