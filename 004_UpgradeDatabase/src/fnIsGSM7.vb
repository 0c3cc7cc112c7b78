' Builds a scalar function that returns 1 when every character of a message belongs to an allowed
' character set, and 0 otherwise. The filtering is delegated to dbo.fnFilterCharacters, so the
' result depends on that function at run time. Create_Table_Sql drops and recreates it from
' version 1.0.173.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnIsGSM7
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnIsGSM7", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.173") Then
            Drop_Object()

            ssql.AppendLine("create function dbo.fnIsGSM7 (@msg nvarchar(4000)) returns bit as")
            ssql.AppendLine("begin")
            ssql.AppendLine("/*This function's purpose is to determine if all the characters in an SMS text message can be encoded as GSM-7 or not.")
            ssql.AppendLine("See https://www.twilio.com/docs/glossary/what-sms-character-limit and https://www.twilio.com/docs/glossary/what-is-gsm-7-character-encoding")
            ssql.AppendLine("A clearer definition: https://www.csoft.co.uk/support/character-sets, what I used to derive acceptable characters below.")
            ssql.AppendLine("Also https://www.developershome.com/sms/gsmAlphabet.asp.")
            ' These selects sit inside the block comment as manual checks and do not run.
            ssql.AppendLine("select dbo.fnIsGSM7(N'@£$¥èéùìòÇØøÅåΔ_ΦΓΛΩΠΨΣΘΞÆæßÉ !""#¤%&''()*+,-./0123456789:;<=>?¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà€[\]^{|}~  _')")
            ssql.AppendLine("select dbo.fnIsGSM7(N'""@£$¥èéùìòÇØøÅåΔ_ΦΓΛΩΠΨΣΘΞÆæßÉ !""#¤%&''()*+,-./0123456789:;<=>?¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà€[\]^{|}~  _')")
            ssql.AppendLine("*/")
            ' NULL or empty input counts as not encodable and returns 0 before any filtering.
            ssql.AppendLine("    if len(IsNull(@msg, N'')) = 0 return 0;")
            ssql.AppendLine("    ")
            ssql.AppendLine("    declare @gsmchars nvarchar(138);")
            ssql.AppendLine("    set @gsmchars = N'@£$¥èéùìòÇØøÅåΔ_ΦΓΛΩΠΨΣΘΞÆæßÉ !""#¤%&''()*+,-./0123456789:;<=>?¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà€[\]^{|}~';")
            ' Line feed, carriage return, escape and form feed are appended to the allowed set as
            ' nchar codes, outside the literal.
            ssql.AppendLine("    set @gsmchars = @gsmchars + nchar(10) + nchar(13) + nchar(27) + nchar(12)")
            ssql.AppendLine("    --select @gsmchars, len(@gsmchars), substring(@gsmchars, 135, 1), substring(@gsmchars, 136, 1), substring(@gsmchars, 137, 1), substring(@gsmchars, 138, 1)")
            ssql.AppendLine("    --    , ascii(substring(@gsmchars, 135, 1)), ascii(substring(@gsmchars, 136, 1)), ascii(substring(@gsmchars, 137, 1)), ascii(substring(@gsmchars, 138, 1))")
            ssql.AppendLine("")
            ssql.AppendLine("    declare @cleanmsg nvarchar(4000);")
            ' The third argument passes the filter's own default.
            ssql.AppendLine("    set @cleanmsg = dbo.fnFilterCharacters(@msg, @gsmchars, default);")
            ' Any character the filter drops shortens the result, so a cleaned message shorter
            ' than the input, or a NULL result, returns 0.
            ssql.AppendLine("    if len(IsNull(@cleanmsg, N'')) < len(@msg) return 0;")
            ssql.AppendLine("")
            ssql.AppendLine("    return 1;")
            ssql.AppendLine("end")
        End If

        Return ssql.ToString()
    End Function
End Class
