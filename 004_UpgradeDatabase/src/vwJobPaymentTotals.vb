' Builds, for checked versions of 1.0.192 or later, the CREATE VIEW script that sums PmtAmount per
' CustomerId over payments tied to no history, batch invoice or contract. vwPendingForQB and
' vwProspectCenter LEFT JOIN it by CustomerId, so customers with no qualifying payment show a NULL
' PaymentTotal there.
Imports System.Text
Public Class vwJobPaymentTotals
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwJobPaymentTotals", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim vSql As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.192") Then
            Drop_Object()
            vSql.AppendLine("CREATE VIEW [dbo].[vwJobPaymentTotals] AS")
            vSql.AppendLine("SELECT CustomerId, SUM(PmtAmount) AS PaymentTotal")
            vSql.AppendLine("FROM tblPayment")
            vSql.AppendLine("WHERE ((PmtTxnID IS NULL) OR ((Deposit = -1) AND (DepositItemAdded = 0))) AND (HistoryId IS NULL) AND (BatchInvoiceId IS NULL) AND (ContractId IS NULL)")
            vSql.AppendLine("GROUP BY CustomerId")
        End If
        Return vSql.ToString
    End Function
End Class
