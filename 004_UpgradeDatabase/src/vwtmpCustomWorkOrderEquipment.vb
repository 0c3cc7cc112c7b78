''' <summary>
''' Builds a view that lists tblEquipment rows for each row of vwtmpCustomWorkOrders. It puts
''' FirstOf aliases on the equipment columns and adds the work order's CListID, CustomerID and
''' SchedDate.
''' </summary>
Public Class vwtmpCustomWorkOrderEquipment
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpCustomWorkOrderEquipment", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("CREATE View [dbo].[vwtmpCustomWorkOrderEquipment]")
        b.AppendLine("as         ")
        ' DISTINCT collapses rows only when every selected column agrees, including CListID and
        ' SchedDate.
        b.AppendLine("SELECT Distinct tmp.CListID, e.Id AS ECounter, e.EItem AS FirstOfEItem, e.EDescription AS FirstOfEDescription, ")
        b.AppendLine("          e.ELocation AS FirstOfELocation, e.EModel AS FirstOfEModel, e.ESerial AS FirstOfESerial, ")
        b.AppendLine("          e.EInstallDate AS FirstOfEInstallDate, e.EWarrantyExpires AS FirstOfEWarrantyExpires, ")
        b.AppendLine("          e.EStatus AS FirstOfEStatus, e.EUDF1 AS FirstOfEUDF1, ")
        b.AppendLine("          e.EUDF2 AS FirstOfEUDF2, e.EUDF3 AS FirstOfEUDF3, e.EUDF4 AS FirstOfEUDF4, ")
        b.AppendLine("          e.EUDF5 AS FirstOfEUDF5, e.EUDF6 AS FirstOfEUDF6, e.EUDF7 AS FirstOfEUDF7, ")
        b.AppendLine("          e.EUDF8 AS FirstOfEUDF8, e.EUDF9 AS FirstOfEUDF9, e.EUDF10 AS FirstOfEUDF10, ")
        b.AppendLine("          e.EUDF11 AS FirstOfEUDF11, e.EUDF12 AS FirstOfEUDF12,tmp.CustomerID,tmp.SchedDate ")
        ' Equipment is matched on the work order's ParentId, not its CustomerId. A row appears
        ' only where e.CustomerId equals tmp.ParentId, and work orders with no such equipment
        ' yield no rows.
        b.AppendLine("        FROM vwtmpCustomWorkOrders AS tmp INNER JOIN tblEquipment AS e ON tmp.ParentId = e.CustomerId ")
        Return b.ToString()
    End Function
End Class
