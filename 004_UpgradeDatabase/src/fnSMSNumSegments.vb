Imports System.Text
Imports UpgradeDatabase.MiroRia

''' <summary>
''' Builds a function estimating how many SMS segments a message needs. Empty or null messages count
''' as 0.
''' </summary>
Public Class fnSMSNumSegments
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnSMSNumSegments", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        ' The gate here is 1.0.173; older versions get an empty string and no Drop_Object call.
        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.173") Then
            Drop_Object()

            ' @msg is nvarchar(4000), so every length below is counted in characters, not bytes.
            ssql.AppendLine("create function dbo.fnSMSNumSegments (@msg nvarchar(4000)) returns integer as")
            ssql.AppendLine("begin")
            ' This block comment is part of the generated function text, so it is stored with the
            ' function. Inside it, each doubled "" becomes one quote in the SQL, and the test
            ' strings double '' so that the literal holds an apostrophe.
            ssql.AppendLine("/*This function's purpose is to approximate the number of message segments required to send the SMS message.")
            ssql.AppendLine("See https://www.twilio.com/docs/glossary/what-sms-character-limit and https://www.twilio.com/docs/glossary/what-is-gsm-7-character-encoding")
            ssql.AppendLine("A clearer definition: https://www.csoft.co.uk/support/character-sets, was used to derive fnIsGSM7.")
            ssql.AppendLine("Here is a clear listing of characters that need escaped: https://www.developershome.com/sms/gsmAlphabet.asp")
            ssql.AppendLine("")
            ssql.AppendLine("My implementation will be this:")
            ssql.AppendLine("For GSM-7, the length of the message will have the number of escape characters needed added to it prior to determining the number of segments.")
            ssql.AppendLine("If the message is GSM-7 and message length > 160, the number of segments = the integer ceiling of message length / 153.0 ")
            ssql.AppendLine("If the message is not GSM-7 (UCS-2) and message length > 70, the number of segments = the integer ceiling of message length / 67.0. ")
            ssql.AppendLine("")
            ssql.AppendLine("select dbo.fnIsGSM7(N'@£$¥èéùìòÇØøÅåΔ_ΦΓΛΩΠΨΣΘΞÆæßÉ !""#¤%&''()*+,-./0123456789:;<=>?¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà€[\]^{|}~  _')")
            ssql.AppendLine("select dbo.fnSMSNumSegments(N'@£$¥èéùìòÇØøÅåΔ_ΦΓΛΩΠΨΣΘΞÆæßÉ !""#¤%&''()*+,-./0123456789:;<=>?¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà€[\]^{|}~  _')")
            ssql.AppendLine("--adding some smart quotes")
            ssql.AppendLine("select dbo.fnIsGSM7(N'""@£$¥èéùìòÇØøÅåΔ_ΦΓΛΩΠΨΣΘΞÆæßÉ !""#¤%&''()*+,-./0123456789:;<=>?¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà€[\]^{|}~  _')")
            ssql.AppendLine("select dbo.fnSMSNumSegments(N'""@£$¥èéùìòÇØøÅåΔ_ΦΓΛΩΠΨΣΘΞÆæßÉ !""#¤%&''()*+,-./0123456789:;<=>?¡ABCDEFGHIJKLMNOPQRSTUVWXYZÄÖÑÜ§¿abcdefghijklmnopqrstuvwxyzäöñüà€[\]^{|}~  _')")
            ssql.AppendLine("*/")
            ' LEN ignores trailing spaces, so a message of only spaces also returns 0, and
            ' trailing spaces are not counted anywhere below.
            ssql.AppendLine("    if len(IsNull(@msg, N'')) = 0 return 0;")
            ssql.AppendLine("")
            ssql.AppendLine("    declare @echars nvarchar(10);")
            ' There are ten escape characters with form feed last, which fills nvarchar(10)
            ' exactly. A longer set would be cut off silently.
            ssql.AppendLine("    set @echars = N'~^{}[]|\€' + char(12);")
            ' These commented-out lines only show how to inspect the form feed at position 10 of
            ' @echars.
            ssql.AppendLine("    --select @echars, substring(@echars, 10, 1), ascii(substring(@echars, 10, 1)), unicode(substring(@echars, 10, 1))")
            ssql.AppendLine("    --, char(ascii(substring(@echars, 10, 1))), nchar(unicode(substring(@echars, 10, 1)))")
            ssql.AppendLine("")
            ssql.AppendLine("    declare @usedechars nvarchar(4000);")
            ' Only the length of whatever dbo.fnFilterCharacters returns is used, and a null
            ' result adds 0 through the IsNull below.
            ssql.AppendLine("    set @usedechars = dbo.fnFilterCharacters(@msg, @echars, default);")
            ssql.AppendLine("")
            ' Because @len is an int, dividing by 153.0 below gives a decimal, and ceiling rounds
            ' any remainder up.
            ssql.AppendLine("    declare @len int;")
            ' Each escape character costs two septets in GSM-7, so it is counted twice: once in
            ' len(@msg) and once here.
            ssql.AppendLine("    set @len = len(@msg) + len(IsNull(@usedechars, ''));")
            ssql.AppendLine("")
            ' Only a result of exactly 1 picks the GSM-7 branch; 0 or null goes to the UCS-2
            ' branch. Under GSM-7, an @len of 160 is one segment and 161 gives ceiling(161 /
            ' 153.0) = 2.
            ssql.AppendLine("    if dbo.fnIsGSM7(@msg) = 1")
            ' Multi-part GSM-7 segments hold 153 characters, not 160. Example: 150 characters with
            ' 12 escapes gives 162, so ceiling(162 / 153.0) = 2.
            ssql.AppendLine("        if @len > 160 return ceiling(@len / 153.0); else return 1;")
            ' The UCS-2 branch measures len(@msg) rather than @len, so escape characters add
            ' nothing there. At the boundary, exactly 70 characters is 1 segment, while 71 gives
            ' ceiling(71 / 67.0) = 2.
            ssql.AppendLine("    else")
            ' UCS-2 segments hold 70 characters alone and 67 when split. For example, 140
            ' characters give ceiling(140 / 67.0) = 3.
            ssql.AppendLine("        if len(@msg) > 70 return ceiling(len(@msg) / 67.0); else return 1;")
            ssql.AppendLine("")
            ssql.AppendLine("    return 1;")
            ssql.AppendLine("end")
        End If

        Return ssql.ToString()
    End Function
End Class
