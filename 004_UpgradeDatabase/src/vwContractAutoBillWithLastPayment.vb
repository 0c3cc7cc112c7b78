' Builds the view script that lists every auto-billed contract of a non-deleted customer together
' with its most recent payment, if there is one. A CTE collects payments linked either directly
' through ContractRecordId or through a tblContractHistory row, then ranks them by PmtDate within
' each contract. The outer query right-joins the contracts onto the CTE so that contracts without
' payments still appear. The script is returned after Drop_Object from version 1.0.190; otherwise
' it is empty.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class vwContractAutoBillWithLastPayment
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwContractAutoBillWithLastPayment", pSource, pTarget)
        IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        '1.0.190 vwContractAutoBillWithLastPayment  Replacement for vwContractAutoBill.  Has been modified to use a common table expression, 
        'rather than a temp table to mitigate concurrency issues when more than one user is running the HM dialog at the same time.
        '1.0.190 vwContractAutoBillWithLastPayment Corrected spelling error.
        If New Version(pCheckVerision) >= New Version("1.0.190") Then
            Drop_Object()
            sb.AppendLine("CREATE view [dbo].[vwContractAutoBillWithLastPayment] AS")
            sb.AppendLine("--Get latest payment for the contract")
            sb.AppendLine("WITH cte AS (")
            ' ORDER BY PmtDate DESC puts the newest payment first. RANK gives tied rows the same
            ' number, so two payments sharing the latest PmtDate both get rank 1 and the contract
            ' appears twice in the view.
            sb.AppendLine(vbTab & "SELECT RANK() OVER (PARTITION BY ContractRecordId ORDER BY PmtDate DESC) AS PaymentRank, ")
            sb.AppendLine(vbTab & vbTab & "   PaymentId, ContractRecordId, PmtDate, PmtAmount, PmtMethod, CCRetref, CCAccount, ")
            sb.AppendLine(vbTab & vbTab & "   CCRespstat, CCResptext")
            sb.AppendLine(vbTab & "FROM (--All payments that are tied to the contract record that the contract is set as auto bill")
            sb.AppendLine(vbTab & vbTab & "  SELECT tblPayment.Id AS PaymentId, tblContract.Id AS ContractRecordId, tblPayment.PmtDate, ")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & " tblPayment.PmtAmount, tblPayment.PmtMethod, tblPayment.CCRetref, tblPayment.CCAccount, ")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & " tblPayment.CCRespstat, tblPayment.CCResptext")
            sb.AppendLine(vbTab & vbTab & "  FROM   tblPayment INNER JOIN")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & " tblContract ON tblPayment.ContractRecordId = tblContract.Id")
            sb.AppendLine(vbTab & vbTab & "  WHERE  (tblContract.AutoBill = - 1)")
            ' UNION, not UNION ALL, collapses a payment reached through both the direct link and
            ' the history link, so it is ranked once.
            sb.AppendLine(vbTab & vbTab & "  UNION")
            sb.AppendLine(vbTab & vbTab & "  --All payments that are tied to the contract history record that the contract is set as auto bill")
            sb.AppendLine(vbTab & vbTab & "  SELECT tblPayment.Id AS PaymentId, tblContract.Id AS ContractRecordId, tblPayment.PmtDate, ")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & " tblPayment.PmtAmount, tblPayment.PmtMethod, tblPayment.CCRetref, tblPayment.CCAccount, ")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & " tblPayment.CCRespstat, tblPayment.CCResptext")
            sb.AppendLine(vbTab & vbTab & "  FROM   tblPayment INNER JOIN")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & " tblContractHistory ON tblPayment.ContractId = tblContractHistory.Id INNER JOIN")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & " tblContract ON tblContractHistory.ContractId = tblContract.Id")
            sb.AppendLine(vbTab & vbTab & "  WHERE  (tblContract.AutoBill = - 1)) AS p")
            sb.AppendLine(")")
            sb.AppendLine("SELECT Id AS ContractRecordId, CustomerId, CName, ContractName, InceptionDate, LastRenewed, ContractExpiry, ")
            ' StatusText is derived for each row by dbo.fnContractStatusToString from the numeric
            ' Status, and NextBillDate is exposed under the name NextInvoice.
            sb.AppendLine(vbTab & "   ContractType, [Status], dbo.fnContractStatusToString([Status]) AS StatusText, LastInvoice, NextBillDate AS NextInvoice, MonthsBetweenBills, ContractLengthMonths, ")
            sb.AppendLine(vbTab & "   PaymentId, PmtDate, PmtAmount, PmtMethod, CCRetref, CCAccount, ")
            sb.AppendLine(vbTab & "   CCRespstat, CCResptext")
            ' With the RIGHT JOIN every qualifying contract is kept; for a contract without
            ' payments all CTE columns, including PaymentRank, are NULL.
            sb.AppendLine("FROM cte RIGHT JOIN (--Display only contracts that is marked as auto bill")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & " SELECT t.Id, t.CustomerId, c.CName, t.ContractName, t.InceptionDate, t.LastRenewed, t.ContractExpiry, ")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "t.ContractType, t.Status, t.LastInvoice, t.NextBillDate, t.MonthsBetweenBills, t.ContractLengthMonths, t.AutoBill")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & " FROM   tblContract AS t INNER JOIN")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "tblCustomer AS c ON t.CustomerId = c.CustomerId")
            sb.AppendLine(vbTab & vbTab & vbTab & vbTab & vbTab & " WHERE  (t.AutoBill = - 1) AND (c.Deleted = 0)) AS c ON cte.ContractRecordId = c.Id")
            ' PaymentRank IS NULL keeps the contracts that have no payments, which a rank filter
            ' alone would drop; rank 1 keeps only the latest payment of the others.
            sb.AppendLine("WHERE PaymentRank = 1 OR PaymentRank IS NULL")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
