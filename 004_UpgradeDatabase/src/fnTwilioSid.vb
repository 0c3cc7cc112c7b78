''' <summary>
''' Builds, for version 1.0.147 or later, a scalar function that formats a uniqueidentifier as a
''' 34-character string.
''' </summary>
Public Class fnTwilioSid
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTwilioSid", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.147") Then
            Drop_Object()
            strSql.AppendLine("create function [dbo].[fnTwilioSid] (@guid uniqueidentifier)")
            strSql.AppendLine("returns char(34) as")
            strSql.AppendLine("begin")
            ' The 36-character GUID text loses its 4 hyphens, leaving 32 characters, and the
            ' two-character prefix brings it to exactly char(34); a null GUID returns null.
            strSql.AppendLine("    return cast('XX' + replace(cast(@guid as varchar(36)), '-', '') as char(34))")
            strSql.AppendLine("end")
        End If

        Return strSql.ToString
    End Function

End Class
