''' <summary>
''' Defines a view listing the Id and CustomerId of every tblJobItem row whose JItemPrintOnWo flag
''' is set.
''' </summary>
Public Class vwIncludedJobItems
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwIncludedJobItems", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        Drop_Object()

        sql.AppendLine("CREATE VIEW [dbo].[vwIncludedJobItems] AS")
        sql.AppendLine("SELECT Id, CustomerId")
        sql.AppendLine("FROM dbo.tblJobItem")
        ' Any nonzero value passes this test, so both -1 and 1 count as included.
        sql.AppendLine("WHERE JItemPrintOnWo <> 0")

        Return sql.ToString()
    End Function

End Class
