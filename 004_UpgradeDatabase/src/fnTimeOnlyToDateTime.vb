''' <summary>
''' Builds a scalar function that keeps only the hour and minute of a datetime and places them on
''' the fixed base date in the script, discarding the date part, seconds and milliseconds.
''' </summary>
Public Class fnTimeOnlyToDateTime
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTimeOnlyToDateTime", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        ' Drop_Object runs on every call, with no version gate.
        Drop_Object()

        strSql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        strSql.AppendLine("CREATE function [dbo].[fnTimeOnlyToDateTime](@Date DateTime) returns DateTime")
        strSql.AppendLine("as")
        strSql.AppendLine("begin")
        strSql.AppendLine("    declare @ResultVar datetime")
        ' An input of 14:37:45.500 on any day returns 14:37:00 on the base date; a null input
        ' gives null.
        strSql.AppendLine("    set @ResultVar = DATEADD(HOUR, DATEPART(HOUR, @Date), '1899-12-30')")
        strSql.AppendLine("    set @ResultVar = DATEADD(MINUTE, DATEPART(MINUTE, @Date), @ResultVar)")
        strSql.AppendLine("    return @ResultVar")
        strSql.AppendLine("end")

        Return strSql.ToString
    End Function

End Class
