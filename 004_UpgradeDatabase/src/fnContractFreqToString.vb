''' <summary>
''' Produces the T-SQL for a scalar function that turns a contract frequency in months into a label.
''' Create_Table_Sql returns an empty string for check versions below 1.0.98. Otherwise it calls
''' Drop_Object and returns the CREATE FUNCTION text.
''' </summary>
Public Class fnContractFreqToString
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnContractFreqToString", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.98") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()
        sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
        sb.AppendLine("CREATE FUNCTION [dbo].[fnContractFreqToString] (@freq int)")
        sb.AppendLine("RETURNS nvarchar(25)")
        sb.AppendLine("AS")
        sb.AppendLine("BEGIN")
        sb.AppendLine("    return (case @freq when 1 then 'Monthly'")
        sb.AppendLine("        when 3 then 'Quarterly'")
        sb.AppendLine("        when 6 then 'Semi-Annually'")
        sb.AppendLine("        when 12 then 'Annually'")
        ' A value other than 1, 3, 6 or 12, including NULL, matches no WHEN and there is no ELSE,
        ' so the function returns NULL.
        sb.AppendLine("        end)")
        sb.AppendLine("END")

        Return sb.ToString()
    End Function

End Class
