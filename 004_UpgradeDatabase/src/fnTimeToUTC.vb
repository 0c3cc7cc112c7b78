''' <summary>
''' Builds the script for a SQL function that converts a local datetime to UTC. It takes a
''' standard-time offset in minutes and uses dbo.fnIsDST to move the offset 60 minutes toward UTC
''' when the date falls in daylight time. With no offset, it derives one from the server's current
''' difference between local time and UTC. Create_Table_Sql returns an empty string below version
''' 1.0.173. Otherwise it calls Drop_Object and returns the script.
''' </summary>
Public Class fnTimeToUTC
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnTimeToUTC", pSource, pTarget)
        IsFunc = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) < New Version("1.0.173") Then Return sb.ToString() 'early exit function has not changed

        'Drop the Sp
        Drop_Object()

        ' @offset is a plain minute count, so zones off the whole hour are passed directly, for
        ' example -210.
        sb.AppendLine("create function dbo.fnTimeToUTC(@date datetime, @offset integer) returns datetime as")
        sb.AppendLine("begin")
        sb.AppendLine("/*")
        sb.AppendLine("We need SQL Server to compare it's system time to datetime values stored in the database by Smart Service.")
        sb.AppendLine("Some customers run SQL Server in a cloud-hosted environment where the SQL Server system time is in a different time zone than what is configured for their Smart Service client sessions.")
        sb.AppendLine("This function accepts a client time zone offset to convert datetime values from client time zone to UTC for comparison functions.")
        sb.AppendLine("When comparing the results of this function to SQL Server UTC time, equality/inequality operators are preferred.")
        sb.AppendLine("datediff is mostly good but might have inaccuracies when the different times span both standard time and savings time.")
        sb.AppendLine("This function depends on fnIsDST with its caveats.  This function may also be wrong in special time zones that don't observe savings time.")
        sb.AppendLine("")
        sb.AppendLine("@date is the value presumed to be in a local time zone.  If @date is null, this function returns null.")
        sb.AppendLine("@offset must be the minutes offset from UTC for Standard time, not Daylight Savings time.  This function will adjust @offset to account for Daylight Savings time.")
        sb.AppendLine("For example, Eastern Standard Time offset is '-05:00' so pass @offset = -300 minutes always.  Central Standard Time @offset = -360 minutes.")
        sb.AppendLine("If @offset is null, this function will use current SQL Server time zone and daylight savings adjustment to convert to UTC.")
        sb.AppendLine("")
        ' On the end day of daylight time, fnIsDST treats 01:00 as daylight and 02:00 as not. With
        ' -360 these map to 06:00 and 08:00 UTC, so the two inputs end up two hours apart.
        sb.AppendLine("Example usage: select dbo.fnTimeToUTC('2021-11-07 01:00', -360) CentralDaylightTimeToUTC, dbo.fnTimeToUTC('2021-11-07 02:00', -360) CentralStandardTimeToUTC, dbo.fnTimeToUTC('2021-11-07 02:00', null) SystemTimeOffsetToUTC")
        sb.AppendLine("*/")
        sb.AppendLine("    if @date is null return null;")
        sb.AppendLine("")
        sb.AppendLine("    if @offset is null")
        sb.AppendLine("    begin")
        sb.AppendLine("        declare @currentOffset int, @currentDST bit, @inputDST bit, @now datetime;")
        sb.AppendLine("        set @now = getdate();")
        ' datediff from UTC to local time gives the server's present offset in minutes, for
        ' example -240 on a server at UTC-4.
        sb.AppendLine("        select @currentOffset = datediff(minute, getutcdate(), @now), @currentDST = dbo.fnIsDST(@now), @inputDST = dbo.fnIsDST(@date);")
        ' When the server and the input are in the same DST state, the server's present offset
        ' already fits the input. Otherwise it is shifted by 60 minutes.
        sb.AppendLine("        if @currentDST = @inputDST")
        sb.AppendLine("            set @offset = @currentOffset;")
        sb.AppendLine("        else if @currentDST = 1")
        sb.AppendLine("            --If system is currently in DST but the date being converted is not, then presume the offset needed for conversion is one hour further away from UTC, i.e. -04:00 to -05:00.")
        ' For example, a server at -240 during daylight time converting a date outside it uses
        ' -300.
        sb.AppendLine("            set @offset = @currentOffset - 60;")
        sb.AppendLine("        else")
        sb.AppendLine("            --one hour closer to UTC, i.e. -05:00 to -04:00")
        sb.AppendLine("            set @offset = @currentOffset + 60;")
        sb.AppendLine("    end else begin")
        sb.AppendLine("        --DST means passed argument for standard offset should be 60 minutes closer to UTC, i.e. -04:00 instead of -05:00.")
        ' For example, @offset -360 for a July date becomes -300, so 10:00 local returns 15:00
        ' UTC. For a January date, -360 is kept and 10:00 returns 16:00.
        sb.AppendLine("        set @offset = case when dbo.fnIsDST(@date) = 1 then @offset + 60 else @offset end;")
        sb.AppendLine("    end")
        sb.AppendLine("")
        sb.AppendLine("    --Get @date datetime value converted to datetimeoffset type with proper offset accounting for savings time.")
        sb.AppendLine("    declare @dto datetimeoffset;")
        ' todatetimeoffset keeps the clock time as given and only attaches the offset in minutes.
        sb.AppendLine("    set @dto = todatetimeoffset(@date, @offset);")
        sb.AppendLine("")
        sb.AppendLine("    --Return the value switched to UTC and with implicit cast to datetime type.")
        ' switchoffset subtracts the attached offset, for example 01:00 at -300 becomes 06:00 at
        ' +00:00.
        sb.AppendLine("    return switchoffset(@dto, 0)")
        sb.AppendLine("end")

        Return sb.ToString()
    End Function

End Class
