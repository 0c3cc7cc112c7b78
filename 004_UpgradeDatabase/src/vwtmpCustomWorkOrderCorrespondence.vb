''' <summary>
''' Builds a view that joins each row of vwtmpCustomWorkOrders to the tblCorrespondence rows with
''' the same CustomerId. It gives one output row per matching pair, without DISTINCT.
''' </summary>
Public Class vwtmpCustomWorkOrderCorrespondence
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpCustomWorkOrderCorrespondence", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwtmpCustomWorkOrderCorrespondence] ")
        b.AppendLine("   as")
        ' c.Id is exposed twice, as Id and as XCounter, so either name can be selected.
        b.AppendLine("    SELECT  tmp.CListID, c.CustomerId, c.Id, c.Id AS XCounter, ")
        b.AppendLine("          c.XType, c.XAssignedTo, c.XDescription, c.XNotes, c.XFileName, ")
        b.AppendLine("          c.XDueDate, c.XDueTime, c.XDueEnd, c.XComplete,tmp.SchedDate  ")
        b.AppendLine("        FROM vwtmpCustomWorkOrders AS tmp INNER JOIN tblCorrespondence AS c ON tmp.CustomerId = c.CustomerId")
        Return b.ToString()
    End Function
End Class
