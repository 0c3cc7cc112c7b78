''' <summary>
''' Builds the T-SQL script for a scalar function that turns an integer item type code into a label
''' of at most 25 characters. The constructor marks the object as a function for TableBase, and
''' Create_Table_Sql calls Drop_Object before returning the script, with no version check.
''' </summary>
Public Class fnItemTypeToString
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnItemTypeToString", pSource, pTarget)
        ' This is the only file here that registers a dependent view, tying vwReportHistoryItems
        ' to this function through DependentViews.
        DependentViews.Add("vwReportHistoryItems")
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Drop_Object()

        strSql.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
        strSql.AppendLine("CREATE FUNCTION [dbo].[fnItemTypeToString] (@type int)")
        strSql.AppendLine("RETURNS nvarchar(25)")
        strSql.AppendLine("AS")
        strSql.AppendLine("BEGIN")
        strSql.AppendLine("    return (case @type when 0 then 'Service'")
        strSql.AppendLine("        when 1 then 'Inventory Part'")
        strSql.AppendLine("        when 2 then 'Noninventory Part'")
        strSql.AppendLine("        when 3 then 'Discount'")
        strSql.AppendLine("        when 4 then 'Group'")
        strSql.AppendLine("        when 5 then 'Other Charge'")
        strSql.AppendLine("        when 6 then 'Inventory Assembly'")
        strSql.AppendLine("        when 7 then 'Payment'")
        ' There is no else branch, so a null code, or one outside 0 through 7, returns null.
        strSql.AppendLine("        end)")
        strSql.AppendLine("END")
        Return strSql.ToString
    End Function

End Class
