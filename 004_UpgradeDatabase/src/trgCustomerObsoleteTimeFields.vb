' Returns the script for an AFTER UPDATE trigger on tblCustomer that rejects changes to six
' obsolete time columns. IsTrigger marks this TableBase object as a trigger rather than a table.
Imports SSSQL.Database

Public Class trgCustomerObsoleteTimeFields
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgCustomerObsoleteTimeFields", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        ' System.Version compares each part as a number, so for "1.0.99" this check is false:
        ' Drop_Object is skipped and an empty string is returned. From "1.0.132" up, the trigger
        ' script is built. A string that is not a valid version throws.
        If New System.Version(pCheckVerision) >= New System.Version("1.0.132") Then
            Drop_Object()
            sb.AppendLine("Create TRIGGER dbo.trgCustomerObsoleteTimeFields")
            sb.AppendLine("    ON  dbo.tblCustomer")
            sb.AppendLine("    AFTER UPDATE")
            sb.AppendLine("AS ")
            sb.AppendLine("BEGIN")
            sb.AppendLine("    --It is presumed obsolete time fields are null when records are inserted and checking for modifications on update is sufficient.")
            sb.AppendLine("    set nocount on;")
            sb.AppendLine("    if update(TmTravelStart) or update(TmTravelEnd) or update(TmJobStart) or update(TmJobEnd) or update(TmOtherStart) or update(TmOtherEnd)")
            sb.AppendLine("    begin")
            sb.AppendLine("        RAISERROR (N'Obsolete time fields are not allowed to be modified.', 14, 1)")
            sb.AppendLine("        Rollback")
            sb.AppendLine("        return")
            sb.AppendLine("    end")
            sb.AppendLine("END")
        End If

        Return sb.ToString
    End Function

End Class
