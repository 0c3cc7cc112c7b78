''' <summary>
''' Builds, for version 1.0.132 or later, a scalar function that compares two dot-separated version
''' strings part by part as integers. It returns -1, 0 or 1, or null when either string is null.
''' </summary>
Public Class fnVersionCompare
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnVersionCompare", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.132") Then
            Drop_Object()
            strSql.AppendLine("CREATE FUNCTION [dbo].[fnVersionCompare](@ver1 as nvarchar(50), @ver2 as nvarchar(50))")
            strSql.AppendLine("RETURNS integer AS")
            strSql.AppendLine("BEGIN")
            strSql.AppendLine("    --Compares two version strings (numbers separated by periods, like 5.6.7.8).  The first number is the most significant.")
            strSql.AppendLine("    --Returns -1 if ver1 < ver2, 1 if ver1 > ver2, 0 if they're equal.")
            strSql.AppendLine("")
            strSql.AppendLine("    if @ver1 is null or @ver2 is null return null;")
            strSql.AppendLine("")
            strSql.AppendLine("    declare @pos1 integer, @pos2 integer")
            strSql.AppendLine("    declare @val1 integer, @val2 integer")
            strSql.AppendLine("")
            strSql.AppendLine("    set @pos1 = charindex('.', @ver1)")
            strSql.AppendLine("    set @pos2 = charindex('.', @ver2)")
            strSql.AppendLine("")
            ' The leading part runs up to the first dot, or covers the whole string when there is
            ' none; a part that is not an integer makes the cast raise an error.
            strSql.AppendLine("    set @val1 = cast(left(@ver1, case when @pos1 = 0 then len(@ver1) else @pos1 - 1 end) as integer)")
            strSql.AppendLine("    set @val2 = cast(left(@ver2, case when @pos2 = 0 then len(@ver2) else @pos2 - 1 end) as integer)")
            strSql.AppendLine("")
            strSql.AppendLine("    if @val1 < @val2")
            strSql.AppendLine("        return -1")
            strSql.AppendLine("    else if @val1 > @val2")
            strSql.AppendLine("        return 1")
            strSql.AppendLine("")
            ' The loop runs while either string still has a dot, so a shorter version keeps being
            ' compared after its parts run out.
            strSql.AppendLine("    while (@pos1 > 0) or (@pos2 > 0)")
            strSql.AppendLine("    begin")
            ' Drops the compared part and its dot: '5.6.7' with @pos1 = 2 keeps the right 3
            ' characters, '6.7'. A string with no dot left becomes ''.
            strSql.AppendLine("        set @ver1 = case when @pos1 = 0 then '' else right(@ver1, len(@ver1) - @pos1) end")
            strSql.AppendLine("        set @ver2 = case when @pos2 = 0 then '' else right(@ver2, len(@ver2) - @pos2) end")
            strSql.AppendLine("")
            strSql.AppendLine("        set @pos1 = charindex('.', @ver1)")
            strSql.AppendLine("        set @pos2 = charindex('.', @ver2)")
            strSql.AppendLine("")
            ' cast('' as integer) is 0, so missing parts count as zero: '1.0' equals '1' and
            ' returns 0. By contrast, '1.10' against '1.9' compares 10 with 9 and returns 1.
            strSql.AppendLine("        set @val1 = cast(left(@ver1, case when @pos1 = 0 then len(@ver1) else @pos1 - 1 end) as integer)")
            strSql.AppendLine("        set @val2 = cast(left(@ver2, case when @pos2 = 0 then len(@ver2) else @pos2 - 1 end) as integer)")
            strSql.AppendLine("")
            strSql.AppendLine("        if @val1 < @val2")
            strSql.AppendLine("            return -1")
            strSql.AppendLine("        else if @val1 > @val2")
            strSql.AppendLine("            return 1")
            strSql.AppendLine("    end")
            strSql.AppendLine("")
            strSql.AppendLine("    return 0")
            strSql.AppendLine("END")
        End If

        Return strSql.ToString
    End Function

End Class
