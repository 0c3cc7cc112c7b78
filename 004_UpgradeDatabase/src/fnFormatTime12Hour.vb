''' <summary>
''' Generates a SQL Server scalar function that formats a count of minutes after midnight as 12-hour
''' clock text such as "01:30 PM", and registers one procedure and two views as its dependents.
''' </summary>
Public Class fnFormatTime12Hour
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnFormatTime12Hour", pSource, pTarget)
        DependentProcs.Add("uspCustomerLocations")
        DependentViews.Add("vwReportScheduleAdditionalDates")
        DependentViews.Add("vwReportScheduleAdditionalEmployees")
        IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder
        Drop_Object()
        result.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        result.AppendLine("CREATE FUNCTION [dbo].[fnFormatTime12Hour] (@minutes smallint) RETURNS nvarchar(25)")
        result.AppendLine("AS")
        result.AppendLine("BEGIN")
        result.AppendLine("")
        result.AppendLine("    declare @returnVal nvarchar(25)")
        result.AppendLine("")
        result.AppendLine("     /* convert minutes to datetime */")
        result.AppendLine("    declare @dte datetime")
        ' Only the time part is used later, so the base date does not matter; 1500 minutes runs
        ' into the next day and prints as "01:00 AM".
        result.AppendLine("    set @dte = dateadd(minute, @minutes, '1899-12-30')")
        result.AppendLine("")
        result.AppendLine("    /* get the hour part for am/pm calculations */")
        result.AppendLine("    declare @h nvarchar(2)")
        ' @h holds text, but comparing it with the integer literals below converts it back to int.
        result.AppendLine("    set @h = datepart(hour, @dte)")
        result.AppendLine("")
        result.AppendLine("    /* AM or PM */")
        result.AppendLine("    declare @ap nvarchar(2)")
        result.AppendLine("    if (@h < 12) set @ap = 'AM'")
        result.AppendLine("    else set @ap = 'PM'")
        result.AppendLine("")
        result.AppendLine("    /* format the hour correctly */")
        ' 810 minutes is 13:30, so @h 13 gives PM and subtracting 12 shows 01:30 PM; hour 0
        ' instead gets 12 added so that midnight reads 12:00 AM.
        result.AppendLine("    if (@h > 12) set @dte = dateadd(hour, -12, @dte)")
        result.AppendLine("    if (@h = 0) set @dte = dateadd(hour, 12, @dte)")
        result.AppendLine("")
        ' Style 108 yields hh:mi:ss with a leading zero, and the first five characters drop the
        ' seconds.
        result.AppendLine("    set @returnVal = left(convert(nvarchar(25),@dte,108),5) + ' ' + @ap")
        result.AppendLine("")
        result.AppendLine("    return @returnVal")
        result.AppendLine("END")
        Return result.ToString
    End Function
End Class
