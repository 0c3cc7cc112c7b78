''' <summary>
''' Generates a SQL Server scalar function that maps an integer job status code to its display
''' label, and registers four views as dependents.
''' </summary>
Public Class fnJobStatusToString
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnJobStatusToString", pSource, pTarget)
        DependentViews.Add("vwMarketingData")
        DependentViews.Add("vwReportScheduleAdditionalDates")
        DependentViews.Add("vwReportScheduleAdditionalEmployees")
        DependentViews.Add("vwReportHistoryAssigns")
        IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder
        Drop_Object()
        result.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        result.AppendLine("CREATE FUNCTION [dbo].[fnJobStatusToString] (@status int)")
        result.AppendLine("RETURNS nvarchar(25)")
        result.AppendLine("AS")
        result.AppendLine("BEGIN")
        ' Codes 1 to 8 each have a label. Every other value returns 'Pending', including 0,
        ' negatives and null, which matches no WHEN. Adding a status therefore means adding a WHEN
        ' above the ELSE.
        result.AppendLine("    return (case @status when 1 then 'Active'")
        result.AppendLine("        when 2 then 'Cancelled'")
        result.AppendLine("        when 3 then 'Financial Hold'")
        result.AppendLine("        when 4 then 'Completed'")
        result.AppendLine("        when 5 then 'Not Awarded'")
        result.AppendLine("        when 6 then 'Skipped'")
        result.AppendLine("        when 7 then 'Pending Renewal'")
        result.AppendLine("        when 8 then 'Awarded'")
        result.AppendLine("        else 'Pending' end)")
        result.AppendLine("END")

        Return result.ToString
    End Function
End Class
