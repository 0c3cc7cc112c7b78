''' <summary>
''' Generates the CREATE FUNCTION script for a lookup that converts an integer contract status code
''' into its name. For check versions from 1.0.182 on, Drop_Object runs before the script text is
''' built. Earlier versions get an empty script.
''' </summary>
Public Class fnContractStatusToString
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnContractStatusToString", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.182") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()
        sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
        sb.AppendLine("CREATE FUNCTION [dbo].[fnContractStatusToString] (@status int)")
        sb.AppendLine("RETURNS nvarchar(25)")
        sb.AppendLine("AS")
        sb.AppendLine("BEGIN")
        ' Codes run from 0 to 5, with 0 meaning Active. Any other code, including NULL, hits no
        ' WHEN and yields NULL.
        sb.AppendLine("    return (case @status when 0 then 'Active'")
        sb.AppendLine("        when 1 then 'Cancelled'")
        sb.AppendLine("        when 2 then 'Expired'")
        sb.AppendLine("        when 3 then 'Quoted'")
        sb.AppendLine("        when 4 then 'Sold'")
        sb.AppendLine("        when 5 then 'Pending'")
        sb.AppendLine("        end)")
        sb.AppendLine("END")

        Return sb.ToString()
    End Function

End Class
