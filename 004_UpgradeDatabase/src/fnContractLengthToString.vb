''' <summary>
''' Builds the T-SQL that recreates a scalar function mapping a contract length in months to display
''' text such as '6 Months' or '2 Years'. When the check version is at least 1.0.186, the method
''' calls Drop_Object first and then assembles the script. Below that version it returns an empty
''' string without calling Drop_Object.
''' </summary>
Public Class fnContractLengthToString
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnContractLengthToString", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        ' System.Version compares component by component, so 1.0.99 counts as below 1.0.186 even
        ' though a plain string comparison would put it after. A malformed version string throws
        ' here, before Drop_Object runs.
        If New Version(pCheckVerision) < New Version("1.0.186") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()
        sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & Date.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
        sb.AppendLine("CREATE FUNCTION [dbo].[fnContractLengthToString] (@length int)")
        sb.AppendLine("RETURNS nvarchar(25)")
        sb.AppendLine("AS")
        sb.AppendLine("BEGIN")
        sb.AppendLine("    return (case @length")
        sb.AppendLine("        when 1 then '1 Month'")
        sb.AppendLine("        when 2 then '2 Months'")
        sb.AppendLine("        when 3 then '3 Months'")
        sb.AppendLine("        when 4 then '4 Months'")
        sb.AppendLine("        when 5 then '5 Months'")
        sb.AppendLine("        when 6 then '6 Months'")
        sb.AppendLine("        when 7 then '7 Months'")
        sb.AppendLine("        when 8 then '8 Months'")
        sb.AppendLine("        when 9 then '9 Months'")
        sb.AppendLine("        when 10 then '10 Months'")
        sb.AppendLine("        when 11 then '11 Months'")
        sb.AppendLine("        when 12 then '1 Year'")
        sb.AppendLine("        when 24 then '2 Years'")
        sb.AppendLine("        when 36 then '3 Years'")
        sb.AppendLine("        when 48 then '4 Years'")
        sb.AppendLine("        when 60 then '5 Years'")
        ' Lengths between whole years, such as 18, and anything outside 1 to 12, 24, 36, 48 and 60
        ' fall through with no ELSE, giving NULL.
        sb.AppendLine("        end)")
        sb.AppendLine("END")

        Return sb.ToString()
    End Function

End Class
