''' <summary>
''' Builds vwCorrespondenceDue, which lists correspondence items with their due dates, the assigned
''' user's initials and, where linked, customer contact fields. Create_Table_Sql rebuilds the view
''' only for versions at or above 1.0.177; for older versions it calls nothing and returns an empty
''' string. The view is the union of items tied to a customer and items with a null CustomerId,
''' which get empty customer fields and RecordType -1.
''' </summary>
Public Class vwCorrespondenceDue
   Inherits TableBase

   Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
      MyBase.New("vwCorrespondenceDue", pSource, pTarget)
      Me.IsView = True
   End Sub

   Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
      Dim sb As New Text.StringBuilder

      ' Compared as System.Version, so "1.0.176" yields an empty script while "1.0.1000" passes,
      ' and an unparsable string throws.
      If New Version(pCheckVerision) >= New Version("1.0.177") Then
         Drop_Object()
         sb.AppendLine("CREATE VIEW [dbo].[vwCorrespondenceDue] AS")
         sb.AppendLine("select co.Id, co.XDescription, c.CName, c.CPhone, c.CContact, c.CAltPhone, c.CAltContact, c.RecordType,")
         sb.AppendLine("    co.XDueDate, co.XDueTime, co.XType, co.XAssignedTo, u.UInitial,")
         sb.AppendLine("convert(nvarchar(25), co.XDueDate, 101) + ' ' + dbo.fnFormatTime12Hour(co.XDueTime) as DueDateTime, co.XNotes, co.XComplete")
         sb.AppendLine("from tblCorrespondence as co inner join")
         sb.AppendLine("    tblCustomer as c on co.CustomerId = c.CustomerId left outer join")
         sb.AppendLine("    tbluser as u on co.XAssignedTo = u.UserId")
         sb.AppendLine("union")
         sb.AppendLine("select co.Id, co.XDescription, '' as CName, '' as CPhone, '' as CContact, '' as CAltPhone, '' as CAltContact, -1 as RecordType,")
         sb.AppendLine("    co.XDueDate, co.XDueTime, co.XType, co.XAssignedTo, u.UInitial,")
         sb.AppendLine("convert(nvarchar(25), co.XDueDate, 101) + ' ' + dbo.fnFormatTime12Hour(co.XDueTime) as DueDateTime, co.XNotes, co.XComplete")
         sb.AppendLine("from tblCorrespondence as co left outer join")
         sb.AppendLine("    tbluser as u on co.XAssignedTo = u.UserId")
         sb.AppendLine("where co.CustomerId is null")
      End If
      Return sb.ToString
   End Function

End Class
