''' <summary>
''' Returns the T-SQL for a trigger on dbo.tblQBTaxCodes that, for each statement changing at least
''' one row, calls dbo.uspiFleetLogSetupChange with 3. When dbo.tblRtzDeviceSetup has rows, it also
''' queues a 'tax codes' update in dbo.tblRtzSync. Version 1.0.143 and later get the script.
''' </summary>
Public Class trgQBTaxCodes
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgQBTaxCodes", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.143") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgQBTaxCodes")
            sb1.AppendLine("    ON  dbo.tblQBTaxCodes")
            sb1.AppendLine("    For INSERT, UPDATE, DELETE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("    set nocount on;")
            sb1.AppendLine("")
            sb1.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            sb1.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            sb1.AppendLine("")
            ' The log call runs before the device check, so it happens even when no devices are
            ' set up and no sync row is written.
            sb1.AppendLine("    exec dbo.uspiFleetLogSetupChange 3")
            sb1.AppendLine("")
            sb1.AppendLine("    if exists(select * from dbo.tblRtzDeviceSetup)")
            sb1.AppendLine("        insert dbo.tblRtzSync(ItemType, ChangeType) values ('tax codes', 'update')")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
