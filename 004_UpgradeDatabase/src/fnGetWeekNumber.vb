' Builds a scalar function that turns a datetime into one integer: the year followed by a
' two-digit week. DATEPART(WEEK) restarts at 1 for the week that holds the year's first day. The
' function therefore moves such days back to the final week of the previous year when they share
' that week. Create_Table_Sql drops and recreates it from version 1.0.195.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnGetWeekNumber
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnGetWeekNumber", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.195") Then
            Drop_Object()

            ssql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            ssql.AppendLine("CREATE FUNCTION [dbo].[fnGetWeekNumber](@date as DATETIME)")
            ssql.AppendLine("RETURNS INT")
            ssql.AppendLine("AS")
            ssql.AppendLine("BEGIN ")
            ssql.AppendLine(vbTab & "declare @lastDayOfPreviousYear as datetime")
            ssql.AppendLine(vbTab & "declare @lastWeekOfPreviousYearStartDate as datetime")
            ssql.AppendLine(vbTab & "declare @lastWeekOfPreviousYearEndDate as datetime")
            ssql.AppendLine(vbTab & "declare @weekNumber as int")
            ssql.AppendLine(vbTab & "declare @yearNumber as int")
            ssql.AppendLine(vbTab & "declare @finalWeekNumber as int")
            ssql.AppendLine(vbTab)
            ssql.AppendLine(vbTab & "--Check last week of the year, it might span over the following year.")
            ssql.AppendLine(vbTab & "--If it is, adjust the week number.")
            ' Only week-1 dates need the adjustment; all other dates use their own week and year
            ' directly.
            ssql.AppendLine(vbTab & "if DATEPART(WEEK, @date) = 1 begin")
            ' DATEDIFF from day 0 counts whole years; adding one and then offsetting by -1 day
            ' lands on the last day of the year before @date.
            ssql.AppendLine(vbTab & vbTab & "set @lastDayOfPreviousYear = DATEADD(yy, DATEDIFF(yy, 0, DATEADD(year, -1, @date)) + 1, -1)")
            ' Start and end bracket the seven-day week around that last day using DATEPART(dw),
            ' which depends on the session DATEFIRST setting.
            ssql.AppendLine(vbTab & vbTab & "set @lastWeekOfPreviousYearStartDate = DATEADD(dd, -(DATEPART(dw, @lastDayOfPreviousYear) - 1), @lastDayOfPreviousYear)")
            ssql.AppendLine(vbTab & vbTab & "set @lastWeekOfPreviousYearEndDate = DATEADD(dd, 7 - (DATEPART(dw, @lastDayOfPreviousYear)), @lastDayOfPreviousYear)")
            ' A week-1 date inside that span takes the previous year's week and year. If the new
            ' year begins on the first weekday, the span ends before it, and the date keeps week
            ' 1.
            ssql.AppendLine(vbTab & vbTab & "if (@date >= @lastWeekOfPreviousYearStartDate) and (@date <= @lastWeekOfPreviousYearEndDate) begin")
            ssql.AppendLine(vbTab & vbTab & vbTab & "set @weekNumber = DATEPART(WEEK, @lastDayOfPreviousYear)")
            ssql.AppendLine(vbTab & vbTab & vbTab & "set @yearNumber = DATEPART(YY, @lastDayOfPreviousYear)")
            ssql.AppendLine(vbTab & vbTab & "end else begin")
            ssql.AppendLine(vbTab & vbTab & vbTab & "set @weekNumber = DATEPART(WEEK, @date)")
            ssql.AppendLine(vbTab & vbTab & vbTab & "set @yearNumber = DATEPART(YY, @date)")
            ssql.AppendLine(vbTab & vbTab & "end ")
            ssql.AppendLine(vbTab & "end else begin")
            ssql.AppendLine(vbTab & vbTab & "set @weekNumber = DATEPART(WEEK, @date)")
            ssql.AppendLine(vbTab & vbTab & "set @yearNumber = DATEPART(YY, @date)")
            ssql.AppendLine(vbTab & "end")
            ssql.AppendLine(vbTab)
            ' Concatenating strings rather than adding numbers keeps the week padded: year 2023
            ' with week 5 gives '2023' + '05', cast to 202305, and week 53 gives 202353.
            ssql.AppendLine(vbTab & "set @finalWeekNumber = CAST((CAST(@yearNumber as varchar(4)) + RIGHT('0' + CAST(@weekNumber as varchar(2)), 2)) as int)")
            ssql.AppendLine(vbTab)
            ssql.AppendLine(vbTab & "RETURN @finalWeekNumber")
            ssql.AppendLine("END")
        End If

        Return ssql.ToString()
    End Function
End Class
