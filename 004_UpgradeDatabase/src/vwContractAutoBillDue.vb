' Builds the view script that lists the Ids of contracts due for automatic billing. It is produced
' after Drop_Object from version 1.0.190; otherwise the result is empty.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class vwContractAutoBillDue
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwContractAutoBillDue", pSource, pTarget)
        IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        '1.0.190 vwContractAutoBillDue Replacement for vwUpdateContractsForAutoBill.  It contains only the query that selects the contracts to be billed.
        If New Version(pCheckVerision) >= New Version("1.0.190") Then
            Drop_Object()
            sb.AppendLine("CREATE view dbo.vwContractAutoBillDue as")
            sb.AppendLine("SELECT Id")
            sb.AppendLine("FROM tblContract s INNER JOIN tblCustomer c ON s.CustomerId = c.CustomerId")
            ' A contract qualifies when Status is 0, AutoBill is -1, NextBillDate is on or before
            ' dbo.fnToday(), ContractExpiry is later than today or NULL, and its customer's
            ' Deleted is 0. A contract that expires today is therefore excluded.
            sb.AppendLine("WHERE s.Status = 0 AND s.AutoBill = -1 AND s.NextBillDate <= dbo.fnToday() AND ((s.ContractExpiry > dbo.fnToday()) OR (s.ContractExpiry IS NULL)) AND c.Deleted = 0")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
