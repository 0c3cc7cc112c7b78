' Builds the CREATE PROCEDURE text for dbo.uspiFleetRemindersForDevice, which returns one device's
' pending rows (DoUpload = 1) from dbo.raldaVia_Reminders. With @isDeleted 1 it returns only the
' CorrespondenceId of deleted entries. With @isDeleted 0 it returns the joined tblCorrespondence
' details, with XDueDate rendered as text. Create_Table_Sql emits the text, after Drop_Object, for
' version 1.0.201 or later; otherwise it returns an empty string.
Imports SSSettings.Settings
Imports System.Version
Public Class uspiFleetRemindersForDevice
    Inherits TableBase
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        'uspiFleetRemindersForDevice
        If New System.Version(pCheckVerision) >= New System.Version("1.0.201") Then
            Drop_Object()

            sb.AppendLine("create procedure dbo.uspiFleetRemindersForDevice (@deviceId uniqueidentifier, @isDeleted bit) as")
            sb.AppendLine("--uspiFleetRemindersRefresh will populate raldaVia_Reminders with correspondences that should be uploaded for the device.  After they are uploaded, NT Service will set DoUpload = 0.")
            sb.AppendLine("set nocount on;")
            ' Any @isDeleted other than 0 or 1, including NULL, matches neither branch, and the
            ' procedure returns no result set.
            sb.AppendLine("if @isDeleted = 1")
            sb.AppendLine("    select CorrespondenceId")
            sb.AppendLine("    from dbo.raldaVia_Reminders where DeviceId = @deviceId and DoUpload = 1 and IsDeleted = 1;")
            sb.AppendLine("else if @isDeleted = 0")
            sb.AppendLine("    select c.Id, c.CustomerId, c.XType, c.XAssignedTo, c.XDescription")
            ' The month is unpadded, while day, hour, minute and second are padded to two digits.
            ' The hour stays on the 0 to 23 scale with AM or PM appended. Hour 14, minute 5 and
            ' second 9 on day 3 of month 7 gives 7/03/yyyy 14:05:09 PM, with the four-digit year
            ' in place of yyyy.
            sb.AppendLine("    , cast(month(c.XDueDate) as varchar) + '/' +  -- Month (M)")
            sb.AppendLine("        right('0' + cast(day(c.XDueDate) as varchar), 2) + '/' + -- Day (dd) with leading zero")
            sb.AppendLine("        cast(year(c.XDueDate) AS varchar) + ' ' +      -- Year (yyyy)")
            sb.AppendLine("        right('0' + cast(datepart(hour, c.XDueDate) as varchar), 2) + ':' + -- Hour (HH) with leading zero")
            sb.AppendLine("        right('0' + cast(datepart(minute, c.XDueDate) as varchar), 2) + ':' + -- Minute (mm) with leading zero")
            sb.AppendLine("        right('0' + cast(datepart(second, c.XDueDate) as varchar), 2) + ' ' + -- Second (ss) with leading zero")
            sb.AppendLine("        case when datepart(hour, c.XDueDate) < 12 then 'AM' else 'PM' end  -- AM/PM (a)")
            sb.AppendLine("    as XDueDate")
            sb.AppendLine("    , c.XDueTime, c.XDueEnd, c.XComplete, c.XNotes")
            ' Only rows whose CorrespondenceId finds a tblCorrespondence Id appear here. The
            ' deleted branch above does not join, so it can return ids no longer present in
            ' tblCorrespondence.
            sb.AppendLine("    from dbo.raldaVia_Reminders r join dbo.tblCorrespondence c on r.CorrespondenceId = c.Id where r.DeviceId = @deviceId and r.DoUpload = 1 and r.IsDeleted = 0;")

        End If

        Return sb.ToString
    End Function

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspiFleetRemindersForDevice", pSource, pTarget)
        Me.IsProc = True

    End Sub
End Class
