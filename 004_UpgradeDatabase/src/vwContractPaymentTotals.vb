''' <summary>
''' Defines a view listing, for each contract history row with a transaction of type Invoice, the
''' contract Id and the absolute applied amount, produced only for version 1.0.190 or later. Rows
''' are not summed, so a contract can appear more than once.
''' </summary>
Public Class vwContractPaymentTotals
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwContractPaymentTotals", pSource, pTarget)
        IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version(1, 0, 190) Then
            Drop_Object()
            b.AppendLine("CREATE VIEW [dbo].[vwContractPaymentTotals] AS")
            b.AppendLine("SELECT Id AS ContractId, ABS(TxnAppliedAmount) AS PaymentTotal")
            b.AppendLine("FROM tblContractHistory")
            b.AppendLine("WHERE (TxnId IS NOT NULL) AND (TxnType = 'Invoice')")
        End If
        Return b.ToString
    End Function
End Class
