''' <summary>
''' Builds the script for a SQL function that turns a count of minutes into a datetime by adding the
''' minutes to a fixed base date. On every call, Drop_Object runs, and a header comment records the
''' object name, the current time and the passed version.
''' </summary>
Public Class fnFormatTimeToDateTime
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnFormatTimeToDateTime", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder

        Drop_Object()

        sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        sb.AppendLine("CREATE FUNCTION [dbo].[fnFormatTimeToDateTime] (@minutes smallint) RETURNS datetime")
        sb.AppendLine("AS")
        sb.AppendLine("BEGIN")
        sb.AppendLine("")
        sb.AppendLine("    declare @returnVal nvarchar(25)")
        sb.AppendLine("")
        sb.AppendLine("     /* convert minutes to datetime */")
        sb.AppendLine("    declare @dte datetime")
        ' Example: 90 minutes gives 01:30 on the base date, and negative minutes move before it.
        ' Because the parameter is smallint, input is limited to -32768 through 32767.
        sb.AppendLine("    set @dte = dateadd(minute, @minutes, '1899-12-30')")
        sb.AppendLine("")
        sb.AppendLine("    set @returnVal = @dte")
        sb.AppendLine("")
        sb.AppendLine("    return @returnVal")
        sb.AppendLine("END")

        Return sb.ToString

    End Function

End Class
