''' <summary>
''' Returns the T-SQL for an after-insert-and-update trigger on dbo.tblJobAdditionalTime that
''' rejects non-null values in AddTmDate, AddTmStart or AddTmEnd by raising a severity 14 error and
''' rolling back. For versions below 1.0.132 it returns an empty string without calling Drop_Object.
''' </summary>
Public Class trgJobAdditionalTimeObsoleteTimeFields
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgJobAdditionalTimeObsoleteTimeFields", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.132") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgJobAdditionalTimeObsoleteTimeFields")
            sb1.AppendLine("    ON  dbo.tblJobAdditionalTime")
            sb1.AppendLine("    AFTER INSERT, UPDATE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("    --Older clients may be inserting new records with obsolete timestamp values.  Insert and update must be checked.")
            sb1.AppendLine("    set nocount on;")
            ' UPDATE() is true for every column on an insert, so there the inner row check
            ' decides. An update that sets AddTmStart to null on all rows passes, and an update of
            ' other columns never reaches the row check.
            sb1.AppendLine("    if update(AddTmDate) or update(AddTmStart) or update(AddTmEnd)")
            sb1.AppendLine("        if exists(select * from inserted where AddTmDate is not null or AddTmStart is not null or AddTmEnd is not null)")
            sb1.AppendLine("        begin")
            sb1.AppendLine("            RAISERROR (N'Obsolete time fields are not allowed to be inserted with date values or modified.', 14, 1)")
            sb1.AppendLine("            Rollback")
            sb1.AppendLine("            return")
            sb1.AppendLine("        end")
            sb1.AppendLine("END")
        End If

        Return sb1.ToString

    End Function
End Class
