Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class vwContractRecordPaymentTotals
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwContractRecordPaymentTotals", pSource, pTarget)
        IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        '1.0.195 vwContractRecordPaymentTotals Changed to not include the contract history id in the group clause since there can be more than one contract history for the same contract record id.
        If New Version(pCheckVerision) >= New Version("1.0.195") Then
            Drop_Object()
            sb.AppendLine("CREATE VIEW [dbo].[vwContractRecordPaymentTotals] AS")
            sb.AppendLine("SELECT ContractRecordId, SUM(PmtAmount) AS PaymentTotal")
            sb.AppendLine("FROM tblPayment")
            ' Takes payments not yet posted (no PmtTxnID) plus deposits. Payments without a
            ' ContractRecordId are left out.
            sb.AppendLine("WHERE ((PmtTxnID IS NULL) OR (Deposit = -1)) AND (ContractRecordId IS NOT NULL)")
            ' Grouping by ContractRecordId alone merges all histories of a contract: payments of
            ' 100 and 50 under two histories give one row of 150.
            sb.AppendLine("GROUP BY ContractRecordId")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
