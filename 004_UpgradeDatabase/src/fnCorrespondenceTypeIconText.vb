' Emits a scalar function that maps a correspondence type number to an icon name string. From
' version 1.0.198 on, the generator drops the old object and writes a header comment followed by
' the CASE body.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnCorrespondenceTypeIconText
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnCorrespondenceTypeIconText", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.198") Then
            Drop_Object()

            ' The header embeds the current time and the requested version, so the generated text
            ' differs on every run, even for the same version.
            ssql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            ssql.AppendLine("CREATE FUNCTION [dbo].[fnCorrespondenceTypeIconText] (@type int)")
            ssql.AppendLine("RETURNS nvarchar(25)")
            ssql.AppendLine("AS")
            ssql.AppendLine("BEGIN")
            ' Each value is a plain literal of at most 17 characters, which fits the declared
            ' nvarchar(25) return.
            ssql.AppendLine("    return (case @type when 1 then 'phone' --Phone Call")
            ssql.AppendLine("        when 2 then 'notifications' --Reminder")
            ssql.AppendLine("        when 3 then 'local_post_office' --Letter/Post Card")
            ssql.AppendLine("        when 4 then 'photo' --Picture")
            ssql.AppendLine("        when 5 then 'textsms' --Text Message")
            ssql.AppendLine("        when 6 then 'attach_file' --Attachment")
            ssql.AppendLine("        when 7 then 'check_box' --Quality Assurance Survey")
            ssql.AppendLine("        when 8 then 'print' --Fax")
            ssql.AppendLine("        when 10 then 'email' --E-mail")
            ' The CASE has no ELSE, so 9 and any other unlisted value, including NULL, return
            ' NULL.
            ssql.AppendLine("        end)")
            ssql.AppendLine("END")
        End If

        Return ssql.ToString()
    End Function
End Class
