' Returns the script for an update trigger on tblGCalEvents that sets RecordModified to the
' current time. When pCheckVerision is below 1.0.106, it returns an empty string and does not call
' Drop_Object.
Imports SSSQL.Database

Public Class trgGCalEventsUpdate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgGCalEventsUpdate", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        If New System.Version(pCheckVerision) >= New System.Version("1.0.106") Then
            Drop_Object()
            sb.AppendLine("CREATE TRIGGER dbo.trgGCalEventsUpdate ON dbo.tblGCalEvents For Update")
            sb.AppendLine("AS ")
            sb.AppendLine("BEGIN ")
            sb.AppendLine("    SET NOCOUNT ON;")
            ' Joining inserted on Id touches only the rows that were updated. This inner update
            ' fires the trigger again only if the database's RECURSIVE_TRIGGERS option is on.
            sb.AppendLine("    update g set RecordModified = getdate()")
            sb.AppendLine("    from inserted i join dbo.tblGCalEvents g on i.Id = g.Id")
            sb.AppendLine("END;")
        End If

        Return sb.ToString
    End Function

End Class
