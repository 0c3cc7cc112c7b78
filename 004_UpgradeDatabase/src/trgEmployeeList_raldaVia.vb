''' <summary>
''' Builds a trigger on tblUser that runs uspiFleetLogSetupChange with the argument 13 after rows
''' are inserted or deleted. For a version below 1.0.143 it returns no SQL.
''' </summary>
Public Class trgEmployeeList_raldaVia
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgEmployeeList_raldaVia", pSource, pTarget)
        IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim lTr As New Text.StringBuilder

        ' System.Version compares each part as a number, so 1.0.143 is newer than 1.0.76 and
        ' 1.0.99 is older than 1.0.143. A string that cannot be parsed throws here.
        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            Drop_Object()

            lTr.AppendLine("CREATE TRIGGER [dbo].[trgEmployeeList_raldaVia]")
            lTr.AppendLine("    ON  [dbo].[tblUser]")
            lTr.AppendLine("    For INSERT, DELETE")
            lTr.AppendLine("AS ")
            lTr.AppendLine("BEGIN")
            lTr.AppendLine("    SET NOCOUNT ON;")
            lTr.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exec the procedure only if records were actually inserted/deleted/updated.")
            lTr.AppendLine("    if (select count(*) from inserted) > 0 or (select count(*) from deleted) > 0")
            lTr.AppendLine("        exec dbo.uspiFleetLogSetupChange 13")
            lTr.AppendLine("END")

        End If

        Return lTr.ToString
    End Function

End Class
