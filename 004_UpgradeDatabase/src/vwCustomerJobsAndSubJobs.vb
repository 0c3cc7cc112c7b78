''' <summary>
''' Builds vwCustomerJobsAndSubJobs, which maps each tblCustomer row with RecordType 2 to every
''' ancestor up to four ParentId levels above it, together with that row's CIsActive.
''' Create_Table_Sql calls Drop_Object and returns the script regardless of version.
''' </summary>
Public Class vwCustomerJobsAndSubJobs
   Inherits TableBase

   Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
      MyBase.New("vwCustomerJobsAndSubJobs", pSource, pTarget)
      Me.IsView = True
   End Sub

   Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
      Dim sb As New Text.StringBuilder

      Drop_Object()
      sb.AppendLine("CREATE VIEW [dbo].[vwCustomerJobsAndSubJobs] AS")
      ' Each branch climbs one level further and keeps the row only if that level's ParentId is
      ' set, so no null ancestors are emitted.
      sb.AppendLine("    select c.CustomerId as JobId, c.ParentId, c.CIsActive as JobIsActive")
      sb.AppendLine("    from tblCustomer as c")
      sb.AppendLine("    where c.RecordType = 2 and c.ParentId is not null")
      sb.AppendLine("    union")
      ' Example: job J under A, with A under B and B at the top, gives (J, A) from the first
      ' branch and (J, B) from this one. The deeper branches meet null ParentIds and add nothing.
      sb.AppendLine("    select c.CustomerId as JobId, p1.ParentId, c.CIsActive as JobIsActive")
      sb.AppendLine("    from tblCustomer as c inner join tblCustomer as p1 on c.ParentId = p1.CustomerId")
      sb.AppendLine("    where c.RecordType = 2 and p1.ParentId is not null")
      sb.AppendLine("    union")
      sb.AppendLine("    select c.CustomerId as JobId, p2.ParentId, c.CIsActive as JobIsActive")
      sb.AppendLine("    from tblCustomer as c inner join tblCustomer as p1 on c.ParentId = p1.CustomerId")
      sb.AppendLine("        inner join tblCustomer as p2 on p1.ParentId = p2.CustomerId")
      sb.AppendLine("    where c.RecordType = 2 and p2.ParentId is not null")
      sb.AppendLine("    union")
      sb.AppendLine("    select c.CustomerId as JobId, p3.ParentId, c.CIsActive as JobIsActive")
      sb.AppendLine("    from tblCustomer as c inner join tblCustomer as p1 on c.ParentId = p1.CustomerId")
      sb.AppendLine("        inner join tblCustomer as p2 on p1.ParentId = p2.CustomerId")
      sb.AppendLine("        inner join tblCustomer as p3 on p2.ParentId = p3.CustomerId")
      sb.AppendLine("    where c.RecordType = 2 and p3.ParentId is not null")
      Return sb.ToString
   End Function

End Class
