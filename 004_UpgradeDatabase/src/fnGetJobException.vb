''' <summary>
''' Builds, for versions at or above 1.0.114, the script for a SQL function that returns the
''' JobException text of the tblSetupJobException row with a given Id.
''' </summary>
Public Class fnGetJobException
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnGetJobException", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        ' Below the threshold, Drop_Object is not called and the returned script is empty.
        If New Version(pCheckVerision) >= New Version("1.0.114") Then
            Drop_Object()
            sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("Create function [dbo].[fnGetJobException] (@id varchar(255)) ")
            sb.AppendLine(" returns Varchar(40)       ")
            sb.AppendLine("as")
            sb.AppendLine("Begin")
            sb.AppendLine("     declare @retValue varchar(40)   ")
            ' If no row matches, @retValue is never assigned, so the function returns NULL. If
            ' several rows share the Id, the variable keeps a value from one of them.
            sb.AppendLine("     Select @retValue = JobException from dbo.tblSetupJobException where Id = @id")
            sb.AppendLine("     return @retValue")
            sb.AppendLine("end")
        End If

        Return sb.ToString
    End Function

End Class
