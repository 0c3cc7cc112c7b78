' Builds the view script that shows tblPayment rows with a readable request type, a detected card
' type, a masked account number and a posted flag. The script is returned after Drop_Object from
' version 1.0.182; otherwise it is empty.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class vwPayment
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwPayment", pSource, pTarget)
        IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        '1.0.182 Storing Credit Card JSON response message in CCJsonResp
        'Added CardType field to view.  
        If New Version(pCheckVerision) >= New Version("1.0.182") Then
            Drop_Object()
            sb.AppendLine("CREATE VIEW [dbo].[vwPayment] AS")
            sb.AppendLine("    SELECT Id, CustomerId, ParentId, HistoryId, BatchInvoiceId, ContractId, ContractRecordId, ")
            sb.AppendLine("    " & vbTab & "PmtDate, PmtAmount, PmtMethod, PmtNumber, PmtTxnID, ")
            sb.AppendLine("    " & vbTab & "CASE")
            ' Only the three listed CCReqType codes get text; any other value, including NULL,
            ' gives NULL.
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CCReqType = 'auth' THEN 'Authorization'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CCReqType = 'void' THEN 'Void'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CCReqType = 'refund' THEN 'Refund'")
            sb.AppendLine("    " & vbTab & vbTab & "ELSE NULL")
            sb.AppendLine("    " & vbTab & "END AS CCReqTypeText, ")
            sb.AppendLine("    " & vbTab & "CASE")
            ' CASE stops at the first true branch, so the first digit of CCAccount is checked
            ' before its length: a 17-digit account beginning with 4 is still Visa. The CCJsonResp
            ' checks are reached only when CCAccount is NULL or matches neither a prefix nor the
            ' length rule.
            sb.AppendLine("    " & vbTab & vbTab & "WHEN LEFT(CCAccount, 1) = '2' THEN 'Master Card'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN LEFT(CCAccount, 1) = '5' THEN 'Master Card'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN LEFT(CCAccount, 1) = '3' THEN 'AMEX'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN LEFT(CCAccount, 1) = '4' THEN 'Visa'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN LEFT(CCAccount, 1) = '6' THEN 'Discover'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN LEN(CCAccount) >= 17 THEN 'E-Check'")
            ' The doubled quotes in the VB literal become single double-quote characters in SQL,
            ' so the search text is exactly "cardType":"Mastercard" with no spaces. JSON with
            ' whitespace after the colon would not match.
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CHARINDEX('""cardType"":""Mastercard""', CCJsonResp) <> 0 THEN 'Master Card'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CHARINDEX('""cardType"":""Visa""', CCJsonResp) <> 0 THEN 'Visa'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CHARINDEX('""cardType"":""American Express""', CCJsonResp) <> 0 THEN 'AMEX'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CHARINDEX('""cardType"":""Discover""', CCJsonResp) <> 0 THEN 'Discover'")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CHARINDEX('""paymentType"":""ACH""', CCJsonResp) <> 0 THEN 'E-Check'")
            sb.AppendLine("    " & vbTab & vbTab & "ELSE NULL")
            sb.AppendLine("    " & vbTab & "END AS CardType, ")
            sb.AppendLine("    " & vbTab & "CASE ")
            sb.AppendLine("    " & vbTab & vbTab & "WHEN CCAccount IS NULL THEN NULL")
            ' Only the last four characters are kept: '1234567890' becomes '****7890'.
            sb.AppendLine("    " & vbTab & vbTab & "ELSE '****' + RIGHT(CCAccount, 4)")
            sb.AppendLine("    " & vbTab & "END AS CCAccountText, ")
            sb.AppendLine("    " & vbTab & "CCRetref, CCResptext, CCReqType, CCRespstat, CardConnect, Deposit, ")
            sb.AppendLine("    " & vbTab & "CASE")
            ' Posted is -1 when PmtTxnID has a value and 0 when it is NULL.
            sb.AppendLine("    " & vbTab & vbTab & "WHEN PmtTxnID IS NULL THEN 0")
            sb.AppendLine("    " & vbTab & vbTab & "ELSE -1")
            sb.AppendLine("    " & vbTab & "END AS Posted")
            sb.AppendLine("    FROM tblPayment")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
