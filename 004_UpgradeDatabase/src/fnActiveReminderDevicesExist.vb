' Generates a scalar bit function that reports whether reminder data or reminder-enabled users
' exist in the target database. From version 1.0.177 on, Create_Table_Sql calls Drop_Object and
' rebuilds the full script. Below that version it returns an empty string.
Imports System.Text
Imports UpgradeDatabase.MiroRia

Public Class fnActiveReminderDevicesExist
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("fnActiveReminderDevicesExist", pSource, pTarget)
        Me.IsFunc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim ssql As New StringBuilder

        If Version.Parse(pCheckVerision) >= Version.Parse("1.0.177") Then
            Drop_Object()

            ssql.AppendLine("create function dbo.fnActiveReminderDevicesExist() returns bit as")
            ssql.AppendLine("begin")
            ssql.AppendLine("    --If the last permission was turned off but data exists in raldaVia_Reminders, it's possible those reminders could be changed and then the permission turned back on")
            ssql.AppendLine("    --before the normal NT sync cycle would have removed all data in raldaVia_Reminders.  Cover the bases.  This condition is a good, fast indicator regardless.")
            ssql.AppendLine("    if exists(select * from dbo.raldaVia_Reminders)")
            ssql.AppendLine("        return 1;")
            ssql.AppendLine("")
            ' The inner join requires a matching tbliFleetDeviceSetup row, so a user whose
            ' raldaViaDevice matches no setup row does not count, even when active and enabled.
            ssql.AppendLine("    if exists(select * from dbo.tbliFleetDeviceSetup s join dbo.tblUser u on s.Id = u.raldaViaDevice where u.UDeleted = 0 and u.UIsActive <> 0 and u.raldaViaEnabledPhoneCallsReminders <> 0)")
            ssql.AppendLine("        return 1;")
            ssql.AppendLine("")
            ' Zero is reached only when both checks find nothing.
            ssql.AppendLine("   return 0;")
            ssql.AppendLine("end")
        End If

        Return ssql.ToString()
    End Function
End Class
