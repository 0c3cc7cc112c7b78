' Builds, for checked versions of 1.0.190 or later, the CREATE VIEW script that lists each
' tblBatchInvoice row having a TxnId and TxnType 'Invoice', with its applied amount as
' PaymentTotal; older versions get an empty string.
Imports System.Text
Public Class vwBatchInvoicePaymentTotals
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwBatchInvoicePaymentTotals", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim vSql As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.190") Then  ' added PaymentTotal
            Drop_Object()
            vSql.AppendLine("CREATE VIEW [dbo].[vwBatchInvoicePaymentTotals] AS")
            ' ABS makes an applied amount of -150 read as 150.
            vSql.AppendLine("SELECT BatchInvoiceId, ABS(TxnAppliedAmount) AS PaymentTotal")
            vSql.AppendLine("FROM tblBatchInvoice")
            vSql.AppendLine("WHERE (TxnId IS NOT NULL) AND (TxnType = 'Invoice')")
        End If

        Return vSql.ToString
    End Function

End Class
