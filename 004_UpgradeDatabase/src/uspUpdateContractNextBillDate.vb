Public Class uspUpdateContractNextBillDate
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspUpdateContractNextBillDate", pSource, pTarget)
        Me.IsProc = True
    End Sub

    Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder()
        If New Version(pCheckVerision) >= New Version("1.0.182") Then
            ' Drop_Object is called only when the version is at least 1.0.182, before the create
            ' text is built.
            Drop_Object()
            sb.AppendLine("/****** Object:  StoredProcedure " + MyBase.TableName + "    Script Date: " + Date.Now.ToString + "   Version: " + pCheckVerision + " ******/")
            sb.AppendLine("Create procedure [dbo].[uspUpdateContractNextBillDate](@ContractId uniqueidentifier)")
            sb.AppendLine("as")
            sb.AppendLine("Begin")
            sb.AppendLine("		UPDATE tblContract")
            sb.AppendLine("		SET NextBillDate = dbo.fnNextContractAutoBillDate(@ContractId)")
            sb.AppendLine("		WHERE Id = @ContractId")
            sb.AppendLine("End")
        End If
        Return sb.ToString
    End Function
End Class
