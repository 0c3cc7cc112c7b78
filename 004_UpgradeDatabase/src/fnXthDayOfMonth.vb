''' <summary>
''' Builds, for version 1.0.147 or later, a scalar function that returns the date of the xth given
''' weekday of a month. It scans forward from the 1st, built with dbo.fnDateFromParts, and counts
''' matching weekdays.
''' </summary>
Public Class fnXthDayOfMonth
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnXthDayOfMonth", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.147") Then
            Drop_Object()
            strSql.AppendLine("create function dbo.fnXthDayOfMonth(@xth int, @xdayOfWeek int, @xmonth int, @xyear int) returns datetime as")
            strSql.AppendLine("begin")
            strSql.AppendLine("--@xmonth is 1 - 12, @xdayOfWeek is 1 - 7 for Sunday thru Saturday")
            strSql.AppendLine("--Example, for beginning of DST for current year, use: select DateAdd(hour, 2, dbo.fnXthDayOfMonth(2, 1, 3, Year(getdate())))")
            strSql.AppendLine("--This function doesn't validate any parameter values, i.e. asking for the sixth Monday in month 14 or passing null values.  Invalid values may produce unexpected results or errors.")
            strSql.AppendLine("")
            strSql.AppendLine("    declare @ret datetime, @dstart datetime")
            strSql.AppendLine("    declare @i int, @ctr int")
            strSql.AppendLine("    select @ctr = 0, @i = 0, @dstart = dbo.fnDateFromParts(@xyear, @xmonth, 1)")
            strSql.AppendLine("")
            ' At most 31 days are scanned, offsets 0 to 30. If the count never reaches @xth, @ret
            ' is left at the 1st plus 30 days, which can fall in the next month.
            strSql.AppendLine("    while @i < 31")
            strSql.AppendLine("    begin")
            strSql.AppendLine("        set @ret = DateAdd(day, @i, @dstart)")
            ' DatePart(weekday) numbering follows the session's DATEFIRST setting; the script's 1
            ' = Sunday holds under the default US setting.
            strSql.AppendLine("        if DatePart(weekday, @ret) = @xdayOfWeek set @ctr = @ctr + 1")
            ' If the 1st is a Friday, the second Sunday (@xth 2, @xdayOfWeek 1) is reached at @i
            ' 9, the 10th.
            strSql.AppendLine("        if @ctr = @xth break")
            strSql.AppendLine("        set @i = @i + 1")
            strSql.AppendLine("    end")
            strSql.AppendLine("")
            strSql.AppendLine("    return @ret")
            strSql.AppendLine("end")
        End If

        Return strSql.ToString
    End Function

End Class
