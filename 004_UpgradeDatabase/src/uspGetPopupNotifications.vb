' Emits the CREATE PROCEDURE text for dbo.uspGetPopupNotifications. The procedure returns Id and
' XType of incomplete correspondence with XType 1 or 2, assigned to @assignedto, due today and
' within a time window. The text is produced, after Drop_Object, for version 1.0.177 or later.
Imports SSSettings.Settings
Imports System.Version
Public Class uspGetPopupNotifications
    Inherits TableBase

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.177") Then
            Drop_Object()

            sb.AppendLine("CREATE PROCEDURE [dbo].[uspGetPopupNotifications](@assignedto int, @timerangestart smallint, @timerangeend smallint)")
            sb.AppendLine("AS")
            sb.AppendLine("")
            sb.AppendLine("SET NOCOUNT ON")
            sb.AppendLine("")
            sb.AppendLine("--Get the reminders and phone calls records for popup notifications. ")
            sb.AppendLine("--Reminders and phone calls for today within the time range specified.")
            sb.AppendLine("SELECT     Id, XType")
            sb.AppendLine("FROM         tblCorrespondence")
            sb.AppendLine("WHERE     (XType = 1 OR XType = 2) AND ")
            ' DATEADD(day, 0, DATEDIFF(day, 0, x)) drops the time of day, so an XDueDate at any
            ' hour today matches. A NULL XDueDate never matches.
            sb.AppendLine("		  (DATEADD(day, 0, DATEDIFF(day, 0, XDueDate)) = DATEADD(day, 0, DATEDIFF(day, 0, getdate()))) AND ")
            ' BETWEEN includes both ends, so a row whose XDueTime equals @timerangeend is
            ' returned.
            sb.AppendLine("		  (XDueTime BETWEEN @timerangestart AND @timerangeend) AND")
            sb.AppendLine("		  (XComplete = 0) AND")
            sb.AppendLine("		  (XAssignedTo = @assignedto)")
            sb.AppendLine("")

        End If

        Return sb.ToString
    End Function

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetPopupNotifications", pSource, pTarget)
        Me.IsProc = True

    End Sub

End Class
