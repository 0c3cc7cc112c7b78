Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnBitFlagIsSet
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnBitFlagIsSet", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        ' This uses the same numeric version gate as the other bit-flag builders: at 1.0.148 or
        ' later the script is built, and below it an empty string is returned.
        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.148") Then
            ' Drop_Object is called only on this path, before the create statement is built.
            Drop_Object()

            ssql.AppendLine("create function dbo.fnBitFlagIsSet(@val int, @bit int) returns bit as")
            ssql.AppendLine("begin")
            ssql.AppendLine("    --Checks to see if the bit flag corresponding to power(2.0, @bit) is set, consistent with current cylerex flag enums, i.e. Login = 0, select power(2.0, 0) = 1")
            ssql.AppendLine("    --If the bit flag is set it returns 1 else it returns 0.")
            ssql.AppendLine("    --max @bit = 30 because int max is 2147483647 and select power(2.0, 31) is 2147483648.0 and that is an overflow as an int.")
            ssql.AppendLine("    --select dbo.fnBitFlagIsSet(1, 0), dbo.fnBitFlagIsSet(1, 1), dbo.fnBitFlagIsSet(2, 1)")
            ' The & binds tighter than <>, so the mask applies before the comparison. Example: (5,
            ' 2) gives 5 & 4 = 4, so 1.
            ssql.AppendLine("    if @val & cast(power(2.0, @bit) as int) <> 0 return 1;")
            ' A null @val or @bit makes the comparison unknown rather than true, so control falls
            ' through to this line and the function returns 0 instead of null.
            ssql.AppendLine("    return 0;")
            ssql.AppendLine("end")
        End If

        Return ssql.ToString()
    End Function
End Class
