Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnBitFlagSet
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnBitFlagSet", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        ' Version.Parse compares each component as a number, so 1.0.99 is below 1.0.148. A
        ' malformed string throws, and an older version leaves ssql empty, so "" is returned.
        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.148") Then
            Drop_Object()

            ' With a null @val or @bit the | gives null, so the generated function returns null
            ' rather than any default.
            ssql.AppendLine("create function dbo.fnBitFlagSet(@val int, @bit int) returns int as")
            ssql.AppendLine("begin")
            ssql.AppendLine("    --Sets the bit flag corresponding to power(2.0, @bit) to be consistent with current cylerex flag enums, i.e. Login = 0, select power(2.0, 0) = 1")
            ssql.AppendLine("    --max @bit = 30 because int max is 2147483647 and select power(2.0, 31) is 2147483648.0 and that is an overflow as an int.")
            ' The four sample calls in this comment give 1, 2, 4 and 128.
            ssql.AppendLine("    --select dbo.fnBitFlagSet(0, 0), dbo.fnBitFlagSet(0, 1), dbo.fnBitFlagSet(0, 2), dbo.fnBitFlagSet(0, 7)")
            ' Example: fnBitFlagSet(4, 0) gives 5. Setting a bit that is already set returns @val
            ' unchanged.
            ssql.AppendLine("    return @val | cast(power(2.0, @bit) as int)")
            ssql.AppendLine("end")
        End If

        Return ssql.ToString()
    End Function
End Class
