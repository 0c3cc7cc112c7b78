''' <summary>
''' Builds the script for a SQL function, created under the name fnDateOnly, that strips the time
''' from a datetime. It formats the value as mm/dd/yyyy (style 101), reorders the parts to
''' yyyy/mm/dd and converts back with style 111, which gives midnight of the same day.
''' </summary>
Public Class fnDateOnlyForConversion
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnDateOnly", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        ' Versions compare part by part, not as text, so '1.0.99' is below '1.0.132'; such a
        ' version skips Drop_Object and yields an empty script.
        If New Version(pCheckVerision) >= New Version("1.0.132") Then
            Drop_Object()
            sb.AppendLine("/****** Object:  Function " & TableName & "    Script Date: " & DateTime.Now.ToString & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("CREATE function [dbo].[fnDateOnly](@Date DateTime) returns DateTime")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("    declare @ResultVar Varchar(25)")
            sb.AppendLine("    declare @hourVar int")
            sb.AppendLine("    select @hourVar = Convert(int,DatePart(hh,@Date))")
            ' For a value on 7 March at 14:20, style 101 gives '03/07/YYYY'. Characters 7 to 10
            ' are the year and characters 1 to 5 are '03/07', so the result is 'YYYY/03/07'.
            sb.AppendLine("    Select @ResultVar = SubString(convert(varchar(25),@Date,101),7,4) +'/' + SubString(convert(varchar(25),@Date,101),1,5) ")
            sb.AppendLine("    return Convert(Datetime,@ResultVar,111)")
            sb.AppendLine("end")
        End If

        Return sb.ToString
    End Function

End Class
