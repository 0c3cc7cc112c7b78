''' <summary>
''' Generates a stored procedure that soft-deletes a customer row and all its descendants by setting
''' Deleted to -1. The procedure walks the ParentId tree depth first, calling itself for each child
''' still at Deleted = 0, and marks the starting row last.
''' </summary>
Public Class uspCustomerDelete
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("uspCustomerDelete", pSource, pTarget)

        IsProc = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        If New Version(pCheckVerision) >= New Version("1.0.59") Then

            Drop_Object()
            sb.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & DateTime.Now.ToString() & "   Version: " & pCheckVerision & " ******/")
            sb.AppendLine("CREATE procedure [dbo].[uspCustomerDelete]")
            sb.AppendLine("(")
            sb.AppendLine("    @custId uniqueidentifier")
            sb.AppendLine(")")
            sb.AppendLine("as")
            sb.AppendLine("begin")
            sb.AppendLine("")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("    declare @childId as uniqueidentifier;")
            sb.AppendLine("")
            sb.AppendLine("    -- Find first child not deleted.")
            sb.AppendLine("    select top 1 @childId = CustomerId from dbo.tblCustomer where (ParentId = @custId) AND (Deleted = 0);")
            sb.AppendLine("")
            sb.AppendLine("    while @childId IS NOT NULL")
            sb.AppendLine("    begin")
            sb.AppendLine("")
            sb.AppendLine("        -- Set child to deleted.")
            ' The child is marked before the recursive call so that the next lookup in this loop
            ' no longer finds it; otherwise the loop would select the same child forever.
            sb.AppendLine("        update dbo.tblCustomer set Deleted = -1 where CustomerId = @childId;")
            sb.AppendLine("")
            sb.AppendLine("        -- Tell child to set its children to deleted.")
            ' Each level adds one nested EXEC, and SQL Server stops at 32 nesting levels, so a
            ' deeper chain of children makes the call fail.
            sb.AppendLine("        EXEC dbo.uspCustomerDelete @childId;")
            sb.AppendLine("")
            sb.AppendLine("        -- Set childId to NULL then see if we can find another child not deleted and repeat.")
            ' Reset to NULL because a SELECT that finds no row leaves the variable unchanged,
            ' which would keep the loop running on the old child.
            sb.AppendLine("        set @childId = NULL;")
            sb.AppendLine("        select top 1 @childId = CustomerId from dbo.tblCustomer where (ParentId = @custId) AND (Deleted = 0);")
            sb.AppendLine("")
            sb.AppendLine("    end")
            sb.AppendLine("")
            sb.AppendLine("    -- Set this item to deleted.")
            ' Children with a Deleted value other than 0 are neither visited nor changed, and an
            ' unknown @custId updates no rows.
            sb.AppendLine("    update tblCustomer set Deleted = -1 where CustomerId = @custId;")
            sb.AppendLine("")
            sb.AppendLine("end")


        End If

        Return sb.ToString
    End Function

End Class
