''' <summary>
''' Defines a view giving the earliest CustomDate in tblJobCustomDates for each CustomerId.
''' </summary>
Public Class vwJobNextCustomDate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.new("vwJobNextCustomDate", pSource, pTarget)

        Me.DependentViews.Add("vwWorkOrderSummary")
        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        Drop_Object()

        sql.AppendLine("CREATE VIEW [dbo].[vwJobNextCustomDate] AS")
        ' MIN skips null CustomDate values, so a customer whose dates are all null gets a null
        ' MinOfCustomDate.
        sql.AppendLine("SELECT CustomerId, MIN(CustomDate) AS MinOfCustomDate")
        sql.AppendLine("FROM dbo.tblJobCustomDates")
        sql.AppendLine("GROUP BY CustomerId")

        Return sql.ToString()
    End Function

End Class
