' Generates a stored procedure that runs at most once per calendar day and only while the setup
' flag ServiceAgreementPendingRenewal is -1. It sets CJobStatus to 7 on matching jobs tied to
' expired contracts, then stamps the check time. Below version 1.0.168, Create_Table_Sql returns
' an empty string and never calls Drop_Object.
Option Strict Off
Option Explicit On

Imports System.Text
Imports SSSettings.AppSettings
Imports ObraVan.Validate


Public Class uspContractExpirationCheck
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("uspContractExpirationCheck", pSource, pTarget)

        IsProc = True

    End Sub


    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        ' new procedure
        If New Version(pCheckVerision) >= New Version("1.0.168") Then

            Drop_Object()

            sb.AppendLine("CREATE PROCEDURE dbo.uspContractExpirationCheck")
            sb.AppendLine("AS")
            sb.AppendLine("BEGIN")

            sb.AppendLine("")
            sb.AppendLine("    SET NOCOUNT ON;")
            sb.AppendLine("")
            sb.AppendLine("    -- initialize")
            sb.AppendLine("    declare @Today datetime")
            sb.AppendLine("    declare @LastChecked datetime")
            sb.AppendLine("    declare @PendingRenewal smallint")
            sb.AppendLine("    ")
            sb.AppendLine("    select top 1 @PendingRenewal = ServiceAgreementPendingRenewal from tblSetup2")
            sb.AppendLine(vbTab)
            sb.AppendLine(vbTab & "if @PendingRenewal = -1 begin")
            sb.AppendLine(vbTab)
            ' Counting whole days from zero and adding them back drops the time part, so a run at
            ' 14:30 gives midnight of that day.
            sb.AppendLine(vbTab & vbTab & "set @Today = DATEADD(day, DATEDIFF(day, 0, GETDATE()), 0)")
            sb.AppendLine(vbTab & vbTab & "select top 1 @LastChecked = ServiceAgreementExpirationLastChecked from tblSetup2")
            sb.AppendLine("")
            ' LastChecked keeps the full time of the previous run, so an earlier run today leaves
            ' it at or after midnight and the block is skipped. A null means no run has been
            ' recorded.
            sb.AppendLine(vbTab & vbTab & "if (@LastChecked < @Today) or (@LastChecked is null) begin")
            sb.AppendLine("")
            sb.AppendLine(vbTab & vbTab & vbTab & "-- update jobs to pending renewal")
            sb.AppendLine(vbTab & vbTab & vbTab & "UPDATE j SET CJobStatus = 7")
            sb.AppendLine(vbTab & vbTab & vbTab & "FROM tblCustomer AS c INNER JOIN ")
            sb.AppendLine(vbTab & vbTab & vbTab & "  tblContract AS s ON c.CustomerId = s.CustomerId INNER JOIN ")
            sb.AppendLine(vbTab & vbTab & vbTab & "  tblContractJob AS sj ON s.Id = sj.ContractId INNER JOIN ")
            sb.AppendLine(vbTab & vbTab & vbTab & "  tblCustomer AS j ON sj.CustomerId = j.CustomerId ")
            ' c is the contract's customer and j is the job reached through tblContractJob. Both
            ' need Deleted other than -1, the contract needs Status 0 and the job CJobStatus 1,
            ' and an expiry at or before today's midnight counts.
            sb.AppendLine(vbTab & vbTab & vbTab & "WHERE (c.Deleted <> - 1) AND (s.Status = 0) AND (j.Deleted <> - 1) AND (j.CJobStatus = 1) AND (s.ContractExpiry <= @Today)")
            sb.AppendLine("")
            sb.AppendLine(vbTab & vbTab & vbTab & "-- update last checked date")
            ' With no WHERE clause, every row of tblSetup2 gets the new time.
            sb.AppendLine(vbTab & vbTab & vbTab & "UPDATE tblSetup2 SET ServiceAgreementExpirationLastChecked = GETDATE()")
            sb.AppendLine("")
            sb.AppendLine(vbTab & vbTab & "end")
            sb.AppendLine("    ")
            sb.AppendLine("    end ")
            sb.AppendLine("")
            sb.AppendLine("END")

        End If

        Return sb.ToString

    End Function

End Class
