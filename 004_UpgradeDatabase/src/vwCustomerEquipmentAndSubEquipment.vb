''' <summary>
''' Builds vwCustomerEquipmentAndSubEquipment, which pairs each equipment row with its own customer
''' and with up to four ancestor customers reached through tblCustomer.ParentId. Create_Table_Sql
''' calls Drop_Object and returns the CREATE VIEW script for any version passed.
''' </summary>
Public Class vwCustomerEquipmentAndSubEquipment
   Inherits TableBase

   Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
      MyBase.New("vwCustomerEquipmentAndSubEquipment", pSource, pTarget)
      Me.IsView = True
   End Sub

   Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
      Dim sb As New Text.StringBuilder

      Drop_Object()
      sb.AppendLine("CREATE VIEW [dbo].[vwCustomerEquipmentAndSubEquipment] AS")
      ' Equipment whose CustomerId is null still appears here once, paired with a null CustomerId.
      sb.AppendLine("    SELECT e.Id AS EquipId, e.CustomerId")
      sb.AppendLine("    FROM tblEquipment AS e")
      ' UNION removes duplicate pairs. Each later branch adds one more ParentId hop, and its inner
      ' joins drop equipment whose ancestor chain ends sooner.
      sb.AppendLine("    union")
      sb.AppendLine("    SELECT e.Id AS EquipId, p1.CustomerId")
      sb.AppendLine("    FROM tblEquipment AS e INNER JOIN tblCustomer as c on e.CustomerId = c.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p1 on c.ParentId = p1.CustomerId")
      sb.AppendLine("    union")
      sb.AppendLine("    SELECT e.Id AS EquipId, p2.CustomerId")
      sb.AppendLine("    FROM tblEquipment AS e INNER JOIN tblCustomer as c on e.CustomerId = c.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p1 on c.ParentId = p1.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p2 on p1.ParentId = p2.CustomerId")
      sb.AppendLine("    union")
      sb.AppendLine("    SELECT e.Id AS EquipId, p3.CustomerId")
      sb.AppendLine("    FROM tblEquipment AS e INNER JOIN tblCustomer as c on e.CustomerId = c.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p1 on c.ParentId = p1.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p2 on p1.ParentId = p2.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p3 on p2.ParentId = p3.CustomerId")
      sb.AppendLine("    union")
      ' Deepest level: equipment E on customer C, with parents P1 and P2 above it, yields (E,C),
      ' (E,P1) and (E,P2) from the first three branches. A fifth ancestor above P4 never appears.
      sb.AppendLine("    SELECT e.Id AS EquipId, p4.CustomerId")
      sb.AppendLine("    FROM tblEquipment AS e INNER JOIN tblCustomer as c on e.CustomerId = c.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p1 on c.ParentId = p1.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p2 on p1.ParentId = p2.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p3 on p2.ParentId = p3.CustomerId")
      sb.AppendLine("        INNER JOIN tblCustomer as p4 on p3.ParentId = p4.CustomerId")
      Return sb.ToString
   End Function

End Class
