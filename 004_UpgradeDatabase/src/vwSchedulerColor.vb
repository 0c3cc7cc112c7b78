''' <summary>
''' Generates the script for vwSchedulerColor: the type-0 scheduler colors ordered by ColorKey, then
''' one fixed 'Custom Color' row, numbered in ListOrder.
''' </summary>
Public Class vwSchedulerColor
    Inherits TableBase

#Region "Constructor"

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwSchedulerColor", pSource, pTarget)
        Me.IsView = True
    End Sub

#End Region

#Region "Create_Table_Sql"

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        ' Below 1.0.143 nothing is dropped and an empty string comes back.
        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            Drop_Object()
            sb.AppendLine("Create view [dbo].[vwSchedulerColor]")
            sb.AppendLine("as ")
            sb.AppendLine("SELECT c.ColorKey, c.ColorValue, ROW_NUMBER() OVER(ORDER BY c.SortOrder ASC) AS ListOrder ")
            sb.AppendLine("FROM ")
            ' This inner numbering sorts the stored colors by ColorKey, so the lowest key gets
            ' SortOrder 1.
            sb.AppendLine("(SELECT ColorKey, ColorValue, ROW_NUMBER() OVER(ORDER BY ColorKey ASC) AS SortOrder FROM tblSetupSchedulerColor WHERE ColorType = 0 ")
            sb.AppendLine("UNION ALL ")
            ' SortOrder 99999 keeps this row last unless 99999 or more colors exist. With 3 colors
            ' it gets ListOrder 4.
            sb.AppendLine("SELECT 'Custom Color' AS ColorKey, -1 AS ColorValue, 99999 AS SortOrder) AS c")
        End If
        Return sb.ToString
    End Function

#End Region

End Class
