Public Class fnSmsPhoneFormat
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnSmsPhoneFormat", pSource, pTarget)
        IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sb As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.147") Then

            Drop_Object()

            sb.AppendLine("create function dbo.fnSmsPhoneFormat(@ph nvarchar(50), @returnE164 bit) returns char(14) as")
            sb.AppendLine("begin")
            sb.AppendLine("    --This function is designed to not produce unexpected results from unexpected arguments.  Unexpected arguments produce a null result.")
            sb.AppendLine("    --Example: select dbo.fnSmsPhoneFormat('+11234567890', 0) OurMask, dbo.fnSmsPhoneFormat('(123) 456-7890', 1) E164Mask")
            sb.AppendLine("    if @returnE164 is null return null")
            ' This length counts all characters, punctuation included, so it rejects only inputs
            ' too short to hold ten digits. The digit-count checks below do the real validation.
            sb.AppendLine("    if len(IsNull(@ph, '')) < 10 return null")
            sb.AppendLine("")
            sb.AppendLine("    --Technically speaking, E.164 allows 1-3 digits for the country code.")
            sb.AppendLine("    --This function is not that capable and always presumes US Country code '1'.")
            sb.AppendLine("")
            sb.AppendLine("    --Remove all but digits from @ph.")
            sb.AppendLine("    declare @ret char(14)")
            ' @ret is char(14), so shorter digit strings are padded with spaces. LEN ignores
            ' trailing spaces, which keeps the length tests below on the digit count.
            sb.AppendLine("    select @ret = dbo.fnFilterCharacters(@ph, '0123456789', default)")
            sb.AppendLine("")
            sb.AppendLine("    if @returnE164 = 0")
            sb.AppendLine("    begin")
            sb.AppendLine("        --Return our mask: (123) 456-7890 from E.164 mask: +11234567890")
            sb.AppendLine("        --If the first digit <> 1 or the len of the digits <> 11, it is an unexpected format, return null.")
            sb.AppendLine("        if len(IsNull(@ret, '')) <> 11 or substring(@ret, 1, 1) <> '1' return null")
            ' Example: '+11234567890' filters to '11234567890', loses the leading 1 to become
            ' '1234567890', and is then masked as '(123) 456-7890', exactly 14 characters.
            sb.AppendLine("        set @ret = substring(@ret, 2, 10)")
            sb.AppendLine("        set @ret = '(' + substring(@ret, 1, 3) + ') ' + substring(@ret, 4, 3) + '-' + substring(@ret, 7, 4)")
            sb.AppendLine("    end else begin")
            sb.AppendLine("        --Return E.164 mask: +11234567890 from our mask: (123) 456-7890")
            sb.AppendLine("        --If it is not exactly 10 digits, it is an unexpected format, return null.")
            sb.AppendLine("        if len(IsNull(@ret, '')) <> 10 return null")
            ' The ten digits still carry their padding, so '+1' plus them is cut back to 14
            ' characters with the 12 real characters first.
            sb.AppendLine("        set @ret = '+1' + @ret")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    return @ret")
            sb.AppendLine("end")

        End If

        Return sb.ToString
    End Function

End Class
