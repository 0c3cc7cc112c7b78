''' <summary>
''' Builds a view that lists, for each work order in vwtmpCustomWorkOrders, the initials of each
''' user assigned to that customer through tblJobAssigns.
''' </summary>
Public Class vwtmpCustomWorkOrderJobAssigns
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwtmpCustomWorkOrderJobAssigns", pSource, pTarget)
        Me.IsView = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        Drop_Object()
        b.AppendLine("CREATE view [dbo].[vwtmpCustomWorkOrderJobAssigns] ")
        b.AppendLine("as")
        b.AppendLine("SELECT tmp.CListID, u.UInitial AS SchedUser,tmp.CustomerId,tmp.SchedDate ")
        b.AppendLine("        FROM (vwtmpCustomWorkOrders AS tmp INNER JOIN tblJobAssigns AS j ON tmp.CustomerId = j.CustomerId) ")
        b.AppendLine("          INNER JOIN tblUser AS u ON j.UserId = u.UserId ")
        ' GROUP BY without aggregates makes each row unique. Two assignments of the same user to
        ' one customer give one row with that user's initials.
        b.AppendLine("        GROUP BY tmp.CListID, u.UInitial,tmp.CustomerId,tmp.SchedDate ;")
        Return b.ToString()
    End Function
End Class
