''' <summary>
''' Produces the script for a scalar function that maps an integer correspondence type code to a
''' readable label. Below version 1.0.128's threshold of 1.0.117 the method returns an empty string.
''' From that version on it calls Drop_Object and returns the function text.
''' </summary>
Public Class fnCorrespondenceTypeToString
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnCorrespondenceTypeToString", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.117") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()
        sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
        sb.AppendLine("CREATE FUNCTION [dbo].[fnCorrespondenceTypeToString] (@type int)")
        ' The longest label, 'Letter/Post Card', is 16 characters, so every label fits the
        ' nvarchar(25) return type.
        sb.AppendLine("RETURNS nvarchar(25)")
        sb.AppendLine("AS")
        sb.AppendLine("BEGIN")
        sb.AppendLine("    return (case @type when 1 then 'Phone Call'")
        sb.AppendLine("        when 2 then 'Reminder'")
        sb.AppendLine("        when 3 then 'Letter/Post Card'")
        sb.AppendLine("        when 4 then 'Picture'")
        sb.AppendLine("        when 5 then 'Text Message'")
        sb.AppendLine("        when 6 then 'Attachment'")
        sb.AppendLine("        when 7 then 'QA Survey'")
        sb.AppendLine("        when 8 then 'Fax'")
        ' There is no branch for 9, so type 9, 0 and any code above 10 return NULL.
        sb.AppendLine("        when 10 then 'E-Mail'")
        sb.AppendLine("        end)")
        sb.AppendLine("END")


        Return sb.ToString()
    End Function

End Class
