' Builds the CREATE PROCEDURE text for dbo.uspGetFirstDayOfWeek. The procedure returns the start
' of the week containing @date, using tblSetup2.FirstDayOfWorkWeek as the first weekday. The text
' is emitted, after Drop_Object, only for version 1.0.195 or later.
Imports SSSettings.Settings
Imports System.Version
Public Class uspGetFirstDayOfWeek
    Inherits TableBase

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.195") Then
            Drop_Object()

            sb.AppendLine("CREATE PROCEDURE [dbo].[uspGetFirstDayOfWeek] (@date datetime) AS")
            sb.AppendLine("BEGIN")
            sb.AppendLine("	SET NOCOUNT ON;")
            sb.AppendLine("")
            sb.AppendLine("	DECLARE @FirstDayOfWeek int")
            sb.AppendLine("")
            sb.AppendLine("	SELECT TOP 1 @FirstDayOfWeek = FirstDayOfWorkWeek FROM tblSetup2")
            sb.AppendLine("	SET DATEFIRST @FirstDayOfWeek")
            sb.AppendLine("")
            ' (@@DATEFIRST - 8) % 7 picks an anchor day falling on the configured weekday.
            ' Shifting @date back @@DATEFIRST % 7 days aligns the week count with that weekday.
            ' With DATEFIRST 1 the anchor is 0 and the shift is one day, so a Sunday returns the
            ' preceding Monday at midnight.
            sb.AppendLine("	SELECT DATEADD(week, DATEDIFF(week, (@@DATEFIRST - 8) % 7, @date - (@@DATEFIRST % 7)),")
            sb.AppendLine("		(@@DATEFIRST - 8) % 7);")
            sb.AppendLine("END")

        End If

        Return sb.ToString
    End Function

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspGetFirstDayOfWeek", pSource, pTarget)
        Me.IsProc = True

    End Sub

End Class
