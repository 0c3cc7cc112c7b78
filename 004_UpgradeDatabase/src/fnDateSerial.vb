''' <summary>
''' Generates a SQL Server scalar function that builds a datetime from year, month and day numbers,
''' and registers one procedure and one function name as its dependents.
''' </summary>
Public Class fnDateSerial
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnDateSerial", pSource, pTarget)
        DependentProcs.Add("uspCustomDatesAdd")
        DependentFunctions.Add("fnNextMonthlyDate")
        IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder
        Drop_Object()
        result.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        result.AppendLine("create function dbo.fnDateSerial (@Year int, @Month int, @Day int) returns datetime")
        result.AppendLine("as")
        result.AppendLine("begin")
        ' Day - 1 counts days past 1900-01-01, then the months are added: 2024, 3, 15 adds 1490
        ' months to 1900-01-15, giving 2024-03-15.
        result.AppendLine("    return dateadd(month, ((@Year - 1900) * 12) + @Month - 1, @Day - 1)")
        result.AppendLine("end")
        Return result.ToString
    End Function
End Class
