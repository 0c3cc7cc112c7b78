' Builds the T-SQL script that creates the scalar function fnNamedValue, which finds a name in a
' delimited string of name-value pairs and returns its value, or a default when the name is
' absent. Create_Table_Sql produces the script only when the check version is 1.0.76 or later. It
' calls Drop_Object first. For older versions it returns an empty string and drops nothing. The
' constructor lists fnPJNamedValue as a dependent function because that function calls this one.
Imports System.Text
Imports SSDB

Public Class fnNamedValue

    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("fnNamedValue", pSource, pTarget)

        DependentFunctions.Add("fnPJNamedValue")

        IsFunc = True

    End Sub

    ''' <summary>
    ''' System.Version compares each component as a number, so "1.0.100" counts as newer than
    ''' "1.0.76"; a plain string comparison would not. A malformed version string throws here before
    ''' anything is dropped.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.76") Then

            Drop_Object()

            sb.AppendLine("CREATE function [dbo].[fnNamedValue] (")
            sb.AppendLine("      @sourceStr nvarchar(MAX)")
            sb.AppendLine("      , @recordDelimter nchar(1)")
            sb.AppendLine("      , @fieldDelimiter nchar(1)")
            sb.AppendLine("      , @nameStr nvarchar(256)")
            sb.AppendLine("      , @defaultValueStr nvarchar(1024) = null) ")
            sb.AppendLine("   returns nvarchar(MAX) ")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("   --Supports Name-Value pairs.  Name and Value are delimited by @fieldDelimiter.  Name is case sensitive!")
            sb.AppendLine("   --Name-Value pairs after the first one are delimited by @recordDelimiter.")
            sb.AppendLine("   --This function avoids actual string creation/modification as much as possible for speed.")
            sb.AppendLine("   --Sample field in a SELECT: dbo.fnNamedValue(IExtraInfo, NCHAR(0xFFFD), NCHAR(0xFFFE), 'ISLOCKED', 'False') As IsLocked")

            sb.AppendLine("   declare @startPos bigint, @endPos bigint, @valuePos bigint")
            sb.AppendLine("   set @startPos = 0; set @endPos = 0; set @valuePos = 0")
            sb.AppendLine("")

            ' The binary collation makes the search ordinal, so matches are case sensitive and
            ' compare exact code points.
            sb.AppendLine("   set @startPos = CHARINDEX(@nameStr + @fieldDelimiter, @sourceStr COLLATE Latin1_General_BIN) --Collation for extended unicode characters.")
            sb.AppendLine("   if @startPos = 0 return @defaultValueStr --not found")
            sb.AppendLine("")

            ' Example with ';' as the record delimiter and '=' as the field delimiter. In
            ' "XB=1;B=2", "B=" is first found at 2. Searching ";B=" finds 5, so startPos
            ' becomes 6. endPos is 9 (LEN 8 + 1) and valuePos is 7, so the result is "2".
            sb.AppendLine("   if @startPos > 1 --Need to ensure not searching for a name that is a substring of another name.")
            sb.AppendLine("   begin")
            sb.AppendLine("      set @startPos = CHARINDEX(@recordDelimter + @nameStr + @fieldDelimiter, @sourceStr COLLATE Latin1_General_BIN)")
            sb.AppendLine("      if @startPos = 0 return @defaultValueStr")
            sb.AppendLine("      set @startPos = @startPos + 1")
            sb.AppendLine("   end")
            sb.AppendLine("")

            ' endPos marks the end of the value: the next record delimiter at or after the name.
            ' When the pair is the last one, LEN + 1 lets SUBSTRING run to the end of the string.
            sb.AppendLine("   set @endPos = CHARINDEX(@recordDelimter, @sourceStr COLLATE Latin1_General_BIN, @startPos)")
            sb.AppendLine("   if @endPos = 0 set @endPos = LEN(@sourceStr) + 1")
            sb.AppendLine("")

            ' This search starts at the name, so it finds the field delimiter that directly
            ' follows the name.
            sb.AppendLine("   set @valuePos = CHARINDEX(@fieldDelimiter, @sourceStr COLLATE Latin1_General_BIN, @startPos)")
            sb.AppendLine("   if @valuePos = 0 return @defaultValueStr --found the name but not the value")
            sb.AppendLine("   if @valuePos > @endPos return @defaultValueStr --found only some other name's value")
            sb.AppendLine("")

            sb.AppendLine("   -- xZxxxYxxZxx = 7, 2, valuePos = 6, endPos = 9, => valuePos+1, endPos-valuePos-1")
            sb.AppendLine("   -- xZxxxYxx = 7, 2, valuePos = 6, endPos = 9 since we added 1 above, => valuePos+1, endPos-valuePos-1")
            ' For "A=xy" with '=' as the field delimiter, startPos is 1, valuePos is 2 and endPos
            ' is 5, so the result is SUBSTRING(s, 3, 2) = "xy". For "A=" the length is 0 and the
            ' result is an empty string, not the default.
            sb.AppendLine("   return SUBSTRING(@sourceStr, @valuePos + 1, @endPos - @valuePos - 1)")
            sb.AppendLine("end")

        End If

        Return sb.ToString

    End Function

End Class
