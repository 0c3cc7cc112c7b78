''' <summary>
''' Generates the T-SQL that recreates a stored procedure for rows in dbo.tblTSheetJobs that have no
''' CustomerId. For each such job, it matches the name returned by dbo.fnTSheetFullName against
''' CFullName in dbo.tblCustomer. The script makes two update passes: a strict one that also
''' requires CIsActive to equal the job's Active flag, then a looser one for rows still unmatched.
''' </summary>
Public Class uspTSheetJobMatch
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspTSheetJobMatch", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder()
        ' Version compares part by part as numbers, so "1.0.190" passes the 1.0.187 gate and
        ' "1.0.99" does not; below the gate nothing is appended and an empty string is returned.
        If New Version(pCheckVerision) >= New Version("1.0.187") Then
            Drop_Object()
            sb.AppendLine("create procedure dbo.uspTSheetJobMatch as")
            sb.AppendLine("--The purpose of this procedure is to match up imported QB Time jobs with QBO customers/jobs so Smart Service timesheets can be posted properly for QB Time companies.")
            sb.AppendLine("set nocount on;")
            ' Returns early when every job already has a CustomerId, skipping both passes.
            sb.AppendLine("if (select count(*) from dbo.tblTSheetJobs where CustomerId is null) = 0 return;")
            sb.AppendLine("")
            sb.AppendLine("update j set CustomerId = c.CustomerId")
            sb.AppendLine("from dbo.tblTSheetJobs j")
            ' Cross apply drops jobs with no qualifying customer, so their CustomerId stays null
            ' for the second pass; when several customers qualify, top 1 keeps just one.
            sb.AppendLine("cross apply (")
            sb.AppendLine("    select top 1 CustomerId from dbo.tblCustomer")
            sb.AppendLine("    where RecordType <= 2 and CIsActive = j.Active and Deleted = 0 and CFullName = dbo.fnTSheetFullName(j.Id)")
            sb.AppendLine(") c")
            sb.AppendLine("where j.CustomerId is null")
            sb.AppendLine("")
            ' Checked again so the looser pass only runs when the strict pass left some jobs
            ' unmatched.
            sb.AppendLine("if (select count(*) from dbo.tblTSheetJobs where CustomerId is null) = 0 return;")
            sb.AppendLine("")
            sb.AppendLine("--A slightly more permissive match where Active status match is not required.")
            sb.AppendLine("update j set CustomerId = c.CustomerId")
            sb.AppendLine("from dbo.tblTSheetJobs j")
            sb.AppendLine("cross apply (")
            sb.AppendLine("    select top 1 CustomerId from dbo.tblCustomer")
            sb.AppendLine("    where RecordType <= 2 and Deleted = 0 and CFullName = dbo.fnTSheetFullName(j.Id)")
            ' Without the Active requirement, a name can match customers in both states; ascending
            ' order takes the lowest CIsActive value first.
            sb.AppendLine("    order by CIsActive asc")
            sb.AppendLine(") c")
            sb.AppendLine("where j.CustomerId is null")
        End If
        Return sb.ToString
    End Function
End Class
