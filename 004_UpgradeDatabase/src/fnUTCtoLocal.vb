''' <summary>
''' Builds, for version 1.0.147 or later, a scalar function that converts a UTC datetime to local
''' time using the server's current UTC offset. The offset is shifted by an hour when dbo.fnIsDST
''' reports a different daylight saving state for the input date than for now.
''' </summary>
Public Class fnUTCtoLocal
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnUTCtoLocal", pSource, pTarget)
        Me.IsFunc = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder

        ' Below 1.0.147, nothing is dropped and an empty script is returned.
        If New Version(pCheckVerision) >= New Version("1.0.147") Then
            Drop_Object()
            strSql.AppendLine("create function dbo.fnUTCtoLocal(@date datetime) returns datetime as")
            strSql.AppendLine("begin")
            strSql.AppendLine("    --Use case: CYLEREX is shut down on Friday, customer sends text message to our server on Saturday, whether system is in daylight savings time or not changes on Sunday, CYLEREX is loaded on Monday.")
            strSql.AppendLine("    --Converting the UTC time the message was received on our server on Saturday requires using the offset from UTC on Saturday, not the offset from UTC on Monday.")
            strSql.AppendLine("    --Notes: fnIsDST has certain limitations that would affect using this function on older dates.")
            strSql.AppendLine("    --This function and fnIsDST will be wrong in certain special time zones for the use case above.")
            strSql.AppendLine("    --When SQL 2005 is no longer supported, there may be better ways of doing this that would eliminate those limitations.")
            strSql.AppendLine("    --Example usage: select dbo.fnUTCtoLocal('2018-02-01 12:00'), dbo.fnUTCtoLocal('2018-07-01 12:00')")
            strSql.AppendLine("")
            strSql.AppendLine("    if @date is null return null")
            strSql.AppendLine("")
            strSql.AppendLine("    declare @currentOffset int")
            strSql.AppendLine("    declare @currentDST bit, @inputDST bit")
            ' The current offset is the minutes between the server's local and UTC clocks at call
            ' time, so the same input can give a different result once the server's clock or time
            ' zone changes.
            strSql.AppendLine("    select @currentOffset = datediff(minute, GETUTCDATE(), getdate()), @currentDST = dbo.fnIsDST(getdate()), @inputDST = dbo.fnIsDST(@date)")
            strSql.AppendLine("")
            strSql.AppendLine("    --just for reference: select GETUTCDATE(), getdate(), datediff(minute, GETUTCDATE(), getdate())")
            strSql.AppendLine("    --datediff for EST is -5 hours, EDT is -4 hours.")
            ' When both states match, the current offset applies unchanged: at -240 minutes, 12:00
            ' UTC becomes 08:00.
            strSql.AppendLine("    if @currentDST = @inputDST")
            strSql.AppendLine("        return dateadd(minute, @currentOffset, @date)")
            strSql.AppendLine("    else if @currentDST = 1")
            strSql.AppendLine("        --If system is currently in DST but the date being converted is not, then presume the offset for conversion is one hour more than the current offset.")
            ' If the server is currently in DST at -240, an input outside DST uses -300, so 12:00
            ' UTC becomes 07:00; the next branch is the mirror case.
            strSql.AppendLine("        return dateadd(minute, @currentOffset - 60, @date)")
            strSql.AppendLine("    else")
            strSql.AppendLine("        --one hour less")
            ' If fnIsDST returns null for either date, the equality test fails. A null input state
            ' with current DST then takes -60, and a null current state takes +60.
            strSql.AppendLine("        return dateadd(minute, @currentOffset + 60, @date)")
            strSql.AppendLine("")
            strSql.AppendLine("    return null --last line of function must be a return statement")
            strSql.AppendLine("end")
        End If

        Return strSql.ToString
    End Function

End Class
