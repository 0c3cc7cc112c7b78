' Builds the CREATE VIEW script for vwAuditLog from version 1.0.57 onward and returns an empty
' string below it. The view exposes tblAuditLog rows with the timestamp split into date and time
' text, and it passes both old and new values through fnAduitLogString together with their field
' name.
Imports System.Text

Public Class vwAuditLog
    Inherits TableBase
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwAuditLog", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim l_sb As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.57") Then


            Drop_Object()

            l_sb.AppendLine("Create view [dbo].[vwAuditLog]")
            l_sb.AppendLine("as ")

            ' Style 101 gives mm/dd/yyyy. Style 100 puts the hh:miAM time from position 13, so the
            ' Substring keeps only the time.
            l_sb.AppendLine("SELECT id,ARecordID,ARecordField,ARecordType,CONVERT(varchar(30),[AuditTimestamp],101) AS [Date], Substring(Convert(varchar(40),[AuditTimestamp],100),13,8) AS [Time],")
            l_sb.AppendLine(" 	tblAuditLog.ALogin AS [ALogin], ")
            l_sb.AppendLine("		[dbo].[fnAduitLogString](AOldValue,ARecordField) as [AOldValue],")
            l_sb.AppendLine("		[dbo].[fnAduitLogString](ANewValue ,ARecordField) AS [ANewValue], AuditTimestamp")
            l_sb.AppendLine("        FROM tblAuditLog ")

        End If
        Return l_sb.ToString()
    End Function
End Class
