''' <summary>
''' Builds, for version 1.0.112 or later, a scalar function that copies a varchar string one
''' character at a time. It puts a carriage return before every line feed that is not already
''' preceded by one.
''' </summary>
Public Class fnReplaceChar10
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnReplaceChar10", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.112") Then
            Drop_Object()
            strSql.AppendLine("create function [dbo].[fnReplaceChar10](@s varchar(max)) returns varchar(max)")
            strSql.AppendLine("as")
            strSql.AppendLine("begin")
            strSql.AppendLine("--This function built to support uspiFleetJobsNew.  It is converting tblHistoryItem.JItemDesc from nvarchar(max) to varchar(8000), then it is concatenating history item records with a char(10) delimiter.")
            strSql.AppendLine("--Some history import functionality from QuickBooks has resulted in JItemDesc containing char(10) without a preceding char(13) and this is indistinguishable from the record delimiter in subsequent code.")
            strSql.AppendLine("--This function will insert a char(13) ahead of char(10) if there is not one there already.")
            strSql.AppendLine("declare @ret varchar(max); declare @pos integer;")
            strSql.AppendLine("")
            strSql.AppendLine("-- look for the easy outs first, note that charindex(char(10), null) is null")
            strSql.AppendLine("if @s is null return null;")
            strSql.AppendLine("if charindex(char(10), @s) = 0 return @s;")
            strSql.AppendLine("")
            ' The first character is handled before the loop because the loop compares each
            ' character with the one before it; a leading line feed becomes CR LF.
            strSql.AppendLine("if substring(@s, 1, 1) = char(10)")
            strSql.AppendLine("    set @ret = char(13) + char(10)")
            strSql.AppendLine("else")
            strSql.AppendLine("    set @ret = substring(@s, 1, 1)")
            strSql.AppendLine("")
            strSql.AppendLine("set @pos = 2;")
            ' datalength counts bytes, which for varchar equals characters, and unlike len it
            ' includes trailing spaces, so none of them are dropped.
            strSql.AppendLine("while @pos <= datalength(@s)")
            strSql.AppendLine("begin")
            strSql.AppendLine("    if substring(@s, @pos, 1) = char(10)")
            ' 'a' LF 'b' becomes 'a' CR LF 'b', while 'a' CR LF 'b' is copied unchanged.
            strSql.AppendLine("        if substring(@s, @pos - 1, 1) <> char(13)")
            strSql.AppendLine("            set @ret = @ret + char(13)")
            strSql.AppendLine("")
            ' Every input character is appended once, so the result is the input plus one CR for
            ' each bare LF.
            strSql.AppendLine("    set @ret = @ret + substring(@s, @pos, 1)")
            strSql.AppendLine("    set @pos = @pos + 1")
            strSql.AppendLine("end")
            strSql.AppendLine("")
            strSql.AppendLine("return @ret")
            strSql.AppendLine("end")
        End If

        Return strSql.ToString
    End Function

End Class
