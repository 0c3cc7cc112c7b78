' Builds, for checked versions of 1.0.173 or later, the CREATE VIEW script that pairs each
' RecordType 12 record with the record named by its ConvertedToId. The INNER JOIN drops records
' that have no such match.
Imports System.Text
Public Class vwProspectJobConvertedDate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwProspectJobConvertedDate", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim vSql As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.173") Then
            Drop_Object()
            vSql.AppendLine("CREATE VIEW [dbo].[vwProspectJobConvertedDate] AS")
            vSql.AppendLine("SELECT p.CustomerId, p.ConvertedToId, c.CCreateDateTime AS ConvertedDateTime, ")
            ' DATEDIFF counts day boundaries crossed, so 23:00 on one day to 01:00 the next gives
            ' 1.
            vSql.AppendLine("	   DATEDIFF(day, p.CCreateDateTime, c.CCreateDateTime) AS DaysUntilConverted")
            vSql.AppendLine("FROM tblCustomer AS p INNER JOIN")
            vSql.AppendLine("		tblCustomer AS c ON p.ConvertedToId = c.CustomerId")
            vSql.AppendLine("WHERE (p.RecordType = 12)")
        End If

        Return vSql.ToString
    End Function

End Class
