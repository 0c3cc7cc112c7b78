' Produces trigger trgCorrespondence_Delete, which flags linked tblGCalEvents rows EventDeleted
' instead of removing them. The text and the Drop_Object call happen only when pCheckVerision is
' at least 1.0.88. The check compares as System.Version, so 1.0.100 qualifies even though it sorts
' before 1.0.88 as text.
Imports System.Text
Imports ObraVan
Public Class trgCorrespondence_Delete
    Inherits TableBase
    '1.0.88
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgCorrespondence_Delete", pSource, pTarget)
        IsTrigger = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.88") Then
            Drop_Object()
            x.AppendLine("Create TRIGGER [dbo].[trgCorrespondence_Delete]")
            x.AppendLine("    ON  [dbo].[tblCorrespondence]")
            x.AppendLine("    For Delete")
            x.AppendLine("AS ")
            x.AppendLine("BEGIN")
            x.AppendLine("    set nocount on;")
            x.AppendLine("    --Do not delete completed events.  The EventModified flag is irrelevant.  SSEventType = 5 is the case where tblCorrespondence.Id is used in tblGCalEvents.SSRefId.")
            ' There is no SSEventType filter, so any row whose SSRefId matches a deleted Id is
            ' flagged. Rows already flagged are skipped.
            x.AppendLine("    update tblGCalEvents set EventDeleted = 1 where EventDeleted = 0 and EventCompleted = 0 and SSRefId in (select Id from deleted)")
            x.AppendLine("END;")

        End If
        Return x.ToString
    End Function

End Class
