''' <summary>
''' Defines a view giving, for each ParentId in tblHistory, the latest history day, using
''' CompleteDate and falling back to ScheduledStart when it is null. It is built only from version
''' 1.0.137 on.
''' </summary>
Public Class vwLastServiceDate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("vwLastServiceDate", pSource, pTarget)

        Me.IsView = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sql As New System.Text.StringBuilder

        If New System.Version(pCheckVerision) >= New System.Version("1.0.137") Then
            Drop_Object()

            sql.AppendLine("CREATE VIEW [dbo].[vwLastServiceDate] AS")
            ' Taking DATEDIFF and then DATEADD from day 0 strips the time part, so a value at
            ' 14:35 becomes midnight of that same day.
            sql.AppendLine("SELECT ParentId, Convert(DateTime,DATEADD(dd, 0, DATEDIFF(dd, 0, MAX(COALESCE(CompleteDate,ScheduledStart))))) AS MaxOfCompleteDate")
            sql.AppendLine("FROM dbo.tblHistory")
            sql.AppendLine("GROUP BY ParentId;")

        End If

        Return sql.ToString()
    End Function

End Class
