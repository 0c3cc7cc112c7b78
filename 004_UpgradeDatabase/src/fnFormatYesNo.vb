''' <summary>
''' Supplies the T-SQL that creates dbo.fnFormatYesNo, which turns an int flag into 'No' or 'Yes',
''' and records four views in the base class's DependentViews as depending on it. Create_Table_Sql
''' uses the version only in the header line; it always calls Drop_Object and returns the full
''' script.
''' </summary>
Public Class fnFormatYesNo
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnFormatYesNo", pSource, pTarget)
        DependentViews.Add("vwMarketingData")
        DependentViews.Add("vwReportScheduleAdditionalDates")
        DependentViews.Add("vwReportScheduleAdditionalEmployees")
        DependentViews.Add("vwReportHistoryAssigns")
        IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder
        Drop_Object()
        ' The header carries the current time and the passed version, so each call yields
        ' different text.
        result.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        result.AppendLine("CREATE FUNCTION [dbo].[fnFormatYesNo] (@intval int)")
        result.AppendLine("RETURNS nvarchar(5)")
        result.AppendLine("AS")
        result.AppendLine("BEGIN")
        ' Every nonzero value, negatives included, gives 'Yes'. NULL also gives 'Yes', because
        ' NULL = 0 is not true.
        result.AppendLine("    return (case when @intval = 0 then 'No' else 'Yes' end)")
        result.AppendLine("END")

        Return result.ToString
    End Function
End Class
