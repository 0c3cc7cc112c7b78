''' <summary>
''' Produces the CREATE script for dbo.fnGetUser, which looks up UInitial in tblUser by UserId; the
''' script is built and Drop_Object is called only for version 1.0.57 or later.
''' </summary>
Public Class fnGetUser
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnGetUser", pSource, pTarget)

        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.57") Then

            Drop_Object()
            sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("Create function [dbo].[fnGetUser] (@userid int) ")
            sb.AppendLine(" returns Varchar(50)       ")
            sb.AppendLine("as")
            sb.AppendLine("Begin")
            sb.AppendLine("     declare @retValue varchar(50)   ")
            ' With no matching row @retValue stays NULL, so the function returns NULL; the result
            ' is limited to varchar(50).
            sb.AppendLine("     Select @retValue = UInitial from dbo.tblUser where UserId = @userid")
            sb.AppendLine("     return @retValue")
            sb.AppendLine("end")

        End If
        Return sb.ToString
    End Function

End Class
