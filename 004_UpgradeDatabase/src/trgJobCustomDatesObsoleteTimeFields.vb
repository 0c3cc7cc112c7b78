''' <summary>
''' Produces the T-SQL for an after-update trigger on dbo.tblJobCustomDates that fails any update
''' statement naming one of six obsolete time columns, raising a severity 14 error and rolling back
''' the transaction. From 1.0.132 on it first calls Drop_Object; otherwise it returns an empty
''' string.
''' </summary>
Public Class trgJobCustomDatesObsoleteTimeFields
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgJobCustomDatesObsoleteTimeFields", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.132") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgJobCustomDatesObsoleteTimeFields")
            sb1.AppendLine("    ON  dbo.tblJobCustomDates")
            sb1.AppendLine("    AFTER UPDATE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("    --It is presumed obsolete time fields are null when records are inserted and checking for modifications on update is sufficient.")
            sb1.AppendLine("    set nocount on;")
            ' UPDATE() tests whether a column appears in the SET list, not whether its value
            ' changed, so even setting TmJobStart to its current value or to null is rejected.
            sb1.AppendLine("    if update(TmTravelStart) or update(TmTravelEnd) or update(TmJobStart) or update(TmJobEnd) or update(TmOtherStart) or update(TmOtherEnd)")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        RAISERROR (N'Obsolete time fields are not allowed to be modified.', 14, 1)")
            sb1.AppendLine("        Rollback")
            sb1.AppendLine("        return")
            sb1.AppendLine("    end")
            sb1.AppendLine("END")
        End If

        Return sb1.ToString

    End Function
End Class
