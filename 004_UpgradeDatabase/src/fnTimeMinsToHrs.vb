''' <summary>
''' Builds, for versions at or above 1.0.132, the script for a SQL function that formats an int
''' count of minutes as 'hh:mm'. It uses the same padding and sign rules as fnTimeDuration but takes
''' the minutes directly.
''' </summary>
Public Class fnTimeMinsToHrs
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTimeMinsToHrs", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.132") Then
            Drop_Object()
            sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("create function [dbo].[fnTimeMinsToHrs](@Minutes int) returns nvarchar(6)")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("    declare @hours nvarchar(6)")
            sb.AppendLine("    ")
            ' A NULL @Minutes fails this test, and the else branch then yields NULL.
            sb.AppendLine("    If @Minutes >= 0")
            sb.AppendLine("		SET @hours = ")
            ' Example: 65 gives 1 and 5, padded to '01:05', and 5 gives '00:05'.
            sb.AppendLine("		(SELECT RIGHT('00' + CAST((@Minutes / 60) AS VARCHAR(2)),2) + ':' + ")
            sb.AppendLine("				RIGHT('00' + CAST((@Minutes % 60) AS VARCHAR(2)), 2))")
            sb.AppendLine("	else ")
            sb.AppendLine("		SET @hours = ")
            ' Negative input is negated first, so -90 becomes 90 and prints as '-01:30'.
            sb.AppendLine("		(SELECT '-' + RIGHT('00' + CAST(((@Minutes * -1) / 60) AS VARCHAR(2)),2) + ':' + ")
            sb.AppendLine("				RIGHT('00' + CAST(((@Minutes * -1) % 60) AS VARCHAR(2)), 2))")
            sb.AppendLine("")
            sb.AppendLine("    return @hours")
            sb.AppendLine("end")
        End If
        Return sb.ToString
    End Function

End Class
