''' <summary>
''' Builds, for versions at or above 1.0.196, the script for a SQL function that rounds a decimal to
''' the nearest multiple of a step. It computes the multiples just below and just above the number
''' and picks the closer one. On an exact tie, it turns the lower multiple into text, strips
''' trailing zeros and the decimal point, and keeps the lower multiple when the last remaining digit
''' is even, otherwise the upper one.
''' </summary>
Public Class fnRoundToNearest
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnRoundToNearest", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.196") Then

            Drop_Object()

            sb.AppendLine("CREATE FUNCTION dbo.fnRoundToNearest(@numToRound decimal(21, 7), @nearestNum decimal(21, 7)) returns decimal(21, 7) as")
            sb.AppendLine("BEGIN")
            sb.AppendLine("    if @numToRound = 0.0 return 0.0")
            sb.AppendLine("")
            sb.AppendLine("    --null inputs should return null, @nearestNum = 0 is a divide by zero error")
            sb.AppendLine("    --Some examples:")
            sb.AppendLine("    --to round to two decimals: select dbo.fnRoundToNearest(47.545, .01) = 47.54 which demonstrates bankers rounding")
            sb.AppendLine("    --select dbo.fnRoundToNearest(47.5, 5) = 50 --rounds up to even")
            sb.AppendLine("    --select dbo.fnRoundToNearest(42.5, 5) = 40 --rounds down to even")
            sb.AppendLine("    --select dbo.fnRoundToNearest(42.575, .05) = 42.60 rather than 42.55.")
            sb.AppendLine("    --select dbo.fnRoundToNearest(42.525, .05) = 42.55 rather than 42.5 which is kind of arbitrary.  Both 42.5 and 42.55 have a last significant digit that is an odd digit so it chooses the rounded up result.")
            sb.AppendLine("")
            sb.AppendLine("    declare @ret decimal(21, 7), @f decimal(21, 7), @c decimal(21, 7), @fdiff decimal(21, 7), @cdiff decimal(21, 7), @rightmostDigit integer, @tmp nvarchar(100), @break bit;")
            sb.AppendLine("    set @break = 0")
            ' Example: 47.545 with step .01 gives 4754.5, so @f is 47.54 and @c is 47.55. Each is
            ' .005 away, which is a tie.
            sb.AppendLine("    set @f = floor(@numToRound / @nearestNum) * @nearestNum")
            sb.AppendLine("    set @c = ceiling(@numToRound / @nearestNum) * @nearestNum")
            sb.AppendLine("    set @fdiff = abs(@numToRound - @f)")
            sb.AppendLine("    set @cdiff = abs(@c - @numToRound)")
            sb.AppendLine("")
            ' When the number is already a multiple, floor and ceiling agree and both differences
            ' are zero. The tie branch then returns that same value whichever digit it finds.
            sb.AppendLine("    if @fdiff > @cdiff")
            sb.AppendLine("        set @ret = @c")
            sb.AppendLine("    else if @cdiff > @fdiff")
            sb.AppendLine("        set @ret = @f")
            sb.AppendLine("    else begin")
            ' A zero lower multiple, as for 2.5 with step 5, is returned at once without the digit
            ' test.
            sb.AppendLine("        if @f = 0.0 return @f")
            sb.AppendLine("        --Get the rightmost significant digit and determine if it is even or not.  Casting decimal(21, 7) to nvarchar(100) will always have a trailing '.xxxxxxx' in the string.")
            sb.AppendLine("        set @tmp = cast(@f as nvarchar(100))")
            ' For the tie above, '47.5400000' loses trailing zeros until '47.54' and stops at the
            ' non-zero digit. The '.' is removed at most once, so '50.0000000' ends as '50' with
            ' its zero kept.
            sb.AppendLine("        while right(@tmp, 1) in (N'0', N'.')")
            sb.AppendLine("        begin")
            sb.AppendLine("            if right(@tmp, 1) = N'.' set @break = 1")
            sb.AppendLine("            set @tmp = left(@tmp, len(@tmp) - 1)")
            sb.AppendLine("            if @break = 1 break")
            sb.AppendLine("        end")
            sb.AppendLine("")
            sb.AppendLine("        set @rightmostDigit = right(@tmp, 1)")
            ' The digit 4 in '47.54' is even, so 47.54 is returned. For 42.525 with step .05, @f
            ' is 42.50, which trims to '42.5' ending in an odd 5, so @c, 42.55, is chosen.
            sb.AppendLine("        select @ret = case @rightmostDigit % 2 when 0 then @f else @c end")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    return @ret")
            sb.AppendLine("END")

        End If

        Return sb.ToString
    End Function

End Class
