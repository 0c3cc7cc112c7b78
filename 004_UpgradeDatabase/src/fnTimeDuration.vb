''' <summary>
''' Builds, for versions at or above 1.0.132, the script for a SQL function that shows the minutes
''' between two datetimes as 'hh:mm', with a leading '-' when the end is before the start.
''' </summary>
Public Class fnTimeDuration
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTimeDuration", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.132") Then
            Drop_Object()
            sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("create function [dbo].[fnTimeDuration](@StartTime datetime, @EndTime datetime) returns nvarchar(6)")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("    declare @durMinutes int")
            sb.AppendLine("    declare @duration nvarchar(6)")
            sb.AppendLine("    ")
            ' DATEDIFF counts minute boundaries crossed, so 10:00:59 to 10:01:00 counts 1 minute,
            ' while 10:00:00 to 10:00:59 counts 0.
            sb.AppendLine("    set @durMinutes = DATEDIFF(MINUTE, @StartTime, @EndTime)")
            sb.AppendLine("    ")
            ' A NULL input makes @durMinutes NULL, which fails this test, and the else branch then
            ' yields NULL.
            sb.AppendLine("    If @durMinutes >= 0")
            sb.AppendLine("		SET @duration = ")
            ' Example: 135 minutes gives 135 / 60 = 2 and 135 % 60 = 15, padded to '02:15'.
            sb.AppendLine("		(SELECT RIGHT('00' + CAST((@durMinutes / 60) AS VARCHAR(2)),2) + ':' + ")
            sb.AppendLine("				RIGHT('00' + CAST((@durMinutes % 60) AS VARCHAR(2)), 2))")
            sb.AppendLine("	else")
            sb.AppendLine("		SET @duration = ")
            ' The negative branch formats the absolute value, so -75 gives '-01:15' rather than
            ' negative parts.
            sb.AppendLine("		(SELECT '-' + RIGHT('00' + CAST(((@durMinutes * -1) / 60) AS VARCHAR(2)),2) + ':' + ")
            sb.AppendLine("				RIGHT('00' + CAST(((@durMinutes * -1) % 60) AS VARCHAR(2)), 2))")
            sb.AppendLine("")
            sb.AppendLine("    return @duration")
            sb.AppendLine("end")
        End If
        Return sb.ToString
    End Function

End Class
