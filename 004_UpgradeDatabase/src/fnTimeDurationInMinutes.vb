''' <summary>
''' Builds, for versions at or above 1.0.132, the script for a SQL function that returns the minutes
''' between two datetimes as a plain int, without the formatting that fnTimeDuration applies.
''' </summary>
Public Class fnTimeDurationInMinutes
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTimeDurationInMinutes", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        ' Versions compare part by part, so '1.0.99' is below the threshold and returns an empty
        ' script without calling Drop_Object.
        If New Version(pCheckVerision) >= New Version("1.0.132") Then
            Drop_Object()
            sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("CREATE function [dbo].[fnTimeDurationInMinutes](@StartTime datetime, @EndTime datetime) returns int")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("    declare @durMinutes int")
            sb.AppendLine("    declare @duration nvarchar(5)")
            sb.AppendLine("    ")
            ' The result is negative when the end precedes the start, and NULL when either input
            ' is NULL. Minute boundaries are counted, so 10:00:30 to 10:01:10 gives 1.
            sb.AppendLine("    set @durMinutes = DATEDIFF(MINUTE, @StartTime, @EndTime)")
            sb.AppendLine("")
            sb.AppendLine("    return @durMinutes")
            sb.AppendLine("end")
        End If

        Return sb.ToString
    End Function

End Class
