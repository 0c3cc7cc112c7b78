''' <summary>
''' Produces a scalar SQL function that builds a datetime from year, month and day integers using
''' only dateadd arithmetic from the datetime value 0. Create_Table_Sql returns an empty string
''' below version 1.0.125. Otherwise it calls Drop_Object and returns the script.
''' </summary>
Public Class fnDateFromParts
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnDateFromParts", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.125") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        sb.AppendLine("create function [dbo].[fnDateFromParts] (@year as int, @month as int, @day as int) returns datetime")
        sb.AppendLine("as begin")
        sb.AppendLine("    --This function is the author's equivalent of DATEFROMPARTS supported in newer versions of SQL Server")
        sb.AppendLine("    --The author is uncertain how this example using string interpretation would work in other locales.  Therefore, the commented example was not used.  The result is calculated entirely with date math instead of string interpretation.")
        sb.AppendLine("    --return cast(Convert(datetime, convert(varchar(10), @year) + '-' + convert(varchar(10), @month) + '-' + convert(varchar(10), @day), 101) as date);")
        sb.AppendLine("")
        sb.AppendLine("    declare @zero datetime, @ret datetime")
        sb.AppendLine("    declare @ddiff int, @mdiff int, @ydiff int")
        sb.AppendLine("")
        sb.AppendLine("    -- @zero is expected to be Jan 1, 1901 but should work regardless")
        sb.AppendLine("    set @zero = 0")
        ' Each part is stored as a difference from the matching part of the base value, so adding
        ' the differences back to the base reproduces the requested parts.
        sb.AppendLine("    set @ydiff = @year - datepart(year, @zero)")
        sb.AppendLine("    set @mdiff = @month - datepart(month, @zero)")
        sb.AppendLine("    set @ddiff = @day - datepart(day, @zero)")
        sb.AppendLine("")
        sb.AppendLine("    --If @ydiff is not accumulated to the result ahead of @ddiff, leap year February 29th will not give proper results.")
        ' Example with a base on month 1, day 1: year 2020, month 2, day 29 gives @mdiff 1 and
        ' @ddiff 28. The years land on month 1, day 1 of 2020, one month moves to the first of
        ' month 2, and 28 days reach day 29.
        sb.AppendLine("    set @ret = dateadd(year, @ydiff, @zero)")
        sb.AppendLine("    set @ret = dateadd(month, @mdiff, @ret)")
        ' Out-of-range parts roll over instead of failing. Month 13 adds 12 months and lands in
        ' month 1 of the next year, and day 0 gives the last day of the previous month.
        sb.AppendLine("    set @ret = dateadd(day, @ddiff, @ret)")
        sb.AppendLine("")
        sb.AppendLine("    return @ret")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class
