''' <summary>
''' Generates a SQL function that reports whether a datetime falls in daylight saving time. It
''' computes both boundaries for the date's own year through dbo.fnXthDayOfMonth. The method returns
''' an empty string below version 1.0.147. Otherwise it calls Drop_Object and returns the script.
''' </summary>
Public Class fnIsDST
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnIsDST", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.147") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        sb.AppendLine("create function dbo.fnIsDST(@date datetime) returns bit as")
        sb.AppendLine("begin")
        sb.AppendLine("--Currently, DST begins at 2:00 a.m. on the second Sunday of March and ends at 2:00 a.m. on the first Sunday of November.")
        sb.AppendLine("--This function is very limited in scope in that it is valid only for whatever date range and time zones this law applies to.")
        sb.AppendLine("--Some timezones in the US may not adhere to the DST rules above, i.e. there used to be a small part of Indiana that didn't.")
        sb.AppendLine("--This function will produce incorrect results for them.  When we no longer support SQL 2005, that may be an easy fix.")
        sb.AppendLine("--This function is not valid for older dates when different DST laws were in effect.  Its current code will not be valid if the laws are changed in the future.")
        sb.AppendLine("--A full treatment of older dates would apply different rules according to the year of the @date parameter.")
        sb.AppendLine("--Example usage: select dbo.fnIsDST('2018-02-01'), dbo.fnIsDST('2018-07-01')")
        sb.AppendLine("")
        sb.AppendLine("    if @date is null return null")
        sb.AppendLine("")
        sb.AppendLine("    declare @yr int")
        sb.AppendLine("    declare @dstStart datetime, @dstEnd datetime")
        sb.AppendLine("")
        sb.AppendLine("    set @yr = year(@date)")
        ' The argument sets 2, 1, 3 and 1, 1, 11 select a start day in month 3 and an end day in
        ' month 11. Two hours are then added to each, placing both boundaries at 2:00.
        sb.AppendLine("    select @dstStart = DateAdd(hour, 2, dbo.fnXthDayOfMonth(2, 1, 3, @yr)), @dstEnd = DateAdd(hour, 2, dbo.fnXthDayOfMonth(1, 1, 11, @yr))")
        sb.AppendLine("")
        ' The start is inclusive and the end exclusive. So 2:00 on the start day returns 1, and
        ' 2:00 on the end day returns 0. The repeated hour before 2:00 on the end day always
        ' counts as daylight time.
        sb.AppendLine("    if @date >= @dstStart and @date < @dstEnd return 1 else return 0")
        sb.AppendLine("")
        sb.AppendLine("    return null --last line of function must be a return statement")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class
