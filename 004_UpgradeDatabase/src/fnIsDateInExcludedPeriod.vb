''' <summary>
''' Builds, for versions at or above 1.0.125, the script for a SQL function that returns 1 when a
''' date falls in a yearly recurring excluded period and 0 otherwise. fnIsAdditionalDateValid calls
''' it for each exclusion row. Both bounds are first moved into the test date's year through
''' fnDateFromParts. One of two comparisons is then used, depending on whether the period wraps past
''' the year end.
''' </summary>
Public Class fnIsDateInExcludedPeriod
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnIsDateInExcludedPeriod", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.125") Then
            Drop_Object()
            sb.AppendLine("create function [dbo].[fnIsDateInExcludedPeriod] (@testDate datetime, @startDate datetime, @endDate datetime) returns bit")
            sb.AppendLine("as begin")
            sb.AppendLine("    -- ignore the year part of @startDate and @endDate, use the year of @testDate")
            sb.AppendLine("    set @startDate = dbo.fnDateFromParts(datepart(year, @testDate), datepart(month, @startDate), datepart(day, @startDate))")
            sb.AppendLine("    set @endDate = dbo.fnDateFromParts(datepart(year, @testDate), datepart(month, @endDate), datepart(day, @endDate))")
            sb.AppendLine("")
            ' Comparing the day of year after both bounds share one year decides whether the
            ' period wraps. Equal days count as not wrapping, which gives a one-day period.
            sb.AppendLine("    if datepart(dayofyear, @startDate) <= datepart(dayofyear, @endDate)")
            sb.AppendLine("    begin")
            sb.AppendLine("        -- excluded period does not span the end of year, excluded period is in the inclusive range [@startDate, @endDate]")
            sb.AppendLine("        -- example: @startDate = Mar. 1, @endDate = Nov. 1, excluded period is Mar. 1 through Nov. 1 of the @testDate year")
            sb.AppendLine("       if @startDate <= @testDate and @testDate <= @endDate return 1 else return 0 ")
            sb.AppendLine("    end else begin")
            sb.AppendLine("        -- excluded period spans the end of year, valid period is in the exclusive range (@endDate of @testDate year, @startDate of @testDate year)")
            sb.AppendLine("        -- example: @startDate = Nov. 1, @endDate = Mar. 1, excluded period is [Nov. 1 of Year 1, Mar.1 of Year 2] and Year 1 may be same year as @testDate or year before @testDate year depending on month/day of @testDate.")
            sb.AppendLine("        -- Therefore, valid period is (Mar. 1 of @testDate year, Nov. 1 of @testDate year). ")
            ' Example: with start Nov 1 and end Mar 1, a test date of Jul 4 lies strictly between
            ' Mar 1 and Nov 1 of its year and returns 0. Dec 15, Feb 10, and Mar 1 itself all
            ' return 1.
            sb.AppendLine("        if @endDate < @testDate and @testDate < @startDate return 0 else return 1")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    --All paths above return a value but the compiler doesn't know that.")
            sb.AppendLine("    return 0")
            sb.AppendLine("end")
        End If

        Return sb.ToString
    End Function

End Class
