' Builds the view script that lists the payments flagged SaveProfileOnFile = -1 that have no
' SaveProfileOnFileProcessedDate yet, with their Id, contract and batch invoice references. The
' script is produced after Drop_Object from version 1.0.188; otherwise it is empty.
Imports SSSettings
Imports MiroRia
Imports ObraVan

Public Class vwSaveProfileOnFile
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSaveProfileOnFile", pSource, pTarget)
        IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb = New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.188") Then
            Drop_Object()
            sb.AppendLine("CREATE VIEW [dbo].[vwSaveProfileOnFile] AS ")
            sb.AppendLine("SELECT Id, ContractRecordId, ContractId, BatchInvoiceId")
            sb.AppendLine("FROM tblPayment")
            ' Once a processed date is set, the payment drops out of this view.
            sb.AppendLine("WHERE (SaveProfileOnFile = - 1) AND (SaveProfileOnFileProcessedDate IS NULL)")
        End If
        'return the final sql
        Return sb.ToString
    End Function

End Class
