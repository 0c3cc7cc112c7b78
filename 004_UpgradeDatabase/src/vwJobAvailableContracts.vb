''' <summary>
''' Builds a view that pairs each job (a tblCustomer row with RecordType 2) with every contract held
''' by a customer one to four ParentId levels above it. Drop_Object is called first, and the CREATE
''' VIEW text is then returned for the caller to run.
''' </summary>
Public Class vwJobAvailableContracts
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwJobAvailableContracts", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        Drop_Object()

        sql.AppendLine("CREATE VIEW [dbo].[vwJobAvailableContracts] AS")
        ' Each branch walks ParentId links down from the contract's customer p to the job j. This
        ' first branch covers a job whose parent is p itself.
        sql.AppendLine("    select j.CustomerId as JobId, c.Id as ContractId")
        sql.AppendLine("    from tblContract as c inner join tblCustomer as p on c.CustomerId = p.CustomerId")
        sql.AppendLine("        inner join tblCustomer as j on p.CustomerId = j.ParentId")
        sql.AppendLine("    where j.RecordType = 2")
        ' UNION rather than UNION ALL removes duplicate JobId/ContractId pairs across the
        ' branches.
        sql.AppendLine("    union")
        sql.AppendLine("    select j.CustomerId as JobId, c.Id as ContractId")
        sql.AppendLine("    from tblContract as c inner join tblCustomer as p on c.CustomerId = p.CustomerId")
        sql.AppendLine("        inner join tblCustomer as loc1 on p.CustomerId = loc1.ParentId")
        sql.AppendLine("        inner join tblCustomer as j on loc1.CustomerId = j.ParentId")
        sql.AppendLine("    where j.RecordType = 2")
        sql.AppendLine("    union")
        sql.AppendLine("    select j.CustomerId as JobId, c.Id as ContractId")
        sql.AppendLine("    from tblContract as c inner join tblCustomer as p on c.CustomerId = p.CustomerId")
        sql.AppendLine("        inner join tblCustomer as loc1 on p.CustomerId = loc1.ParentId")
        sql.AppendLine("        inner join tblCustomer as loc2 on loc1.CustomerId = loc2.ParentId")
        sql.AppendLine("        inner join tblCustomer as j on loc2.CustomerId = j.ParentId")
        sql.AppendLine("    where j.RecordType = 2")
        sql.AppendLine("    union")
        ' The deepest branch passes through three intermediate rows. A job nested five or more
        ' levels below the contract's customer matches no branch and gets no rows. The
        ' intermediate rows are not filtered by RecordType.
        sql.AppendLine("    select j.CustomerId as JobId, c.Id as ContractId")
        sql.AppendLine("    from tblContract as c inner join tblCustomer as p on c.CustomerId = p.CustomerId")
        sql.AppendLine("        inner join tblCustomer as loc1 on p.CustomerId = loc1.ParentId")
        sql.AppendLine("        inner join tblCustomer as loc2 on loc1.CustomerId = loc2.ParentId")
        sql.AppendLine("        inner join tblCustomer as loc3 on loc2.CustomerId = loc3.ParentId")
        sql.AppendLine("        inner join tblCustomer as j on loc3.CustomerId = j.ParentId")
        sql.AppendLine("    where j.RecordType = 2")

        Return sql.ToString()
    End Function

End Class
