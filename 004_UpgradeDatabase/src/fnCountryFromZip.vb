''' <summary>
''' Builds the T-SQL for a scalar function mapping a postal code to a country name, records
''' vwUserMapAddress as a dependent view and marks the object as a function; Create_Table_Sql calls
''' Drop_Object before building the script.
''' </summary>
Public Class fnCountryFromZip
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnCountryFromZip", pSource, pTarget)
        DependentViews.Add("vwUserMapAddress")
        IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lRet As New Text.StringBuilder

        Drop_Object()
        lRet.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & (DateTime.Now).ToString & "   Version: " & pCheckVerision & " ******/")
        lRet.AppendLine("Create FUNCTION [dbo].[fnCountryFromZip] (@zip nvarchar(50) )  RETURNS nvarchar(25)")
        lRet.AppendLine("AS")
        lRet.AppendLine("BEGIN")
        ' A code with no space, such as 90210, gives USA; one with a space, such as A1A 1A1, gives
        ' Canada; null stays null.
        lRet.AppendLine("    return" & vbTab & vbTab & "case when @zip is null then Null")
        lRet.AppendLine("    when CHARINDEX(' ',@zip)=0 then 'USA' ")
        lRet.AppendLine("    else 'Canada'  end")
        lRet.AppendLine("End")
        Return lRet.ToString

    End Function
End Class
