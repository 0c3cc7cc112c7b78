''' <summary>
''' Builds the T-SQL for an after insert/update/delete trigger on dbo.tblQBNames that calls
''' dbo.uspiFleetLogSetupChange with the argument 17 once per statement that affects at least one
''' row. Versions below 1.0.143 get an empty string and no Drop_Object call.
''' </summary>
Public Class trgQBNames
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgQBNames", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.143") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("CREATE TRIGGER dbo.trgQBNames")
            sb1.AppendLine("   ON  dbo.tblQBNames")
            sb1.AppendLine("   AFTER INSERT, UPDATE, DELETE")
            sb1.AppendLine("AS")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("    SET NOCOUNT ON;")
            sb1.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exec the procedure only if records were actually inserted/deleted/updated.")
            ' Counting both pseudo-tables covers inserts (inserted only), deletes (deleted only)
            ' and updates (both).
            sb1.AppendLine("    if (select count(*) from inserted) > 0 or (select count(*) from deleted) > 0")
            sb1.AppendLine("        exec dbo.uspiFleetLogSetupChange 17")
            sb1.AppendLine("END")
        End If

        Return sb1.ToString

    End Function
End Class
