''' <summary>
''' Builds the T-SQL for an insert/update trigger on dbo.tblRtzDeviceSetup that checks each new or
''' changed HandsetNumber with dbo.fnIsHandsetNumber and rejects the whole statement if any check
''' fails. Below version 1.0.110 it returns an empty string without calling Drop_Object.
''' </summary>
Public Class trgRtzDeviceSetup_InsertUpdate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgRtzDeviceSetup_InsertUpdate", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.110") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgRtzDeviceSetup_InsertUpdate")
            sb1.AppendLine("    ON  dbo.tblRtzDeviceSetup")
            sb1.AppendLine("    For INSERT, UPDATE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("--fnIsHandsetNumber returns 1 if passed a null but tblRtzDeviceSetup does not allow nulls for HandsetNumber.")
            sb1.AppendLine("    set nocount on;")
            sb1.AppendLine("    declare @check bit")
            sb1.AppendLine("    declare @id uniqueidentifier")
            sb1.AppendLine("    declare @t table(id uniqueidentifier)")
            sb1.AppendLine("")
            sb1.AppendLine("    insert @t(id) select Id from inserted")
            sb1.AppendLine("    while exists(select 1 from @t)")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        select top 1 @id = id from @t")
            sb1.AppendLine("        delete @t where id = @id")
            sb1.AppendLine("")
            ' Each row is checked separately because the function takes one value; ids are popped
            ' from @t one at a time.
            sb1.AppendLine("        set @check = (select dbo.fnIsHandsetNumber(handsetNumber) from inserted where Id = @id)")
            ' Any result other than 1, such as 0, raises a severity 14 error.
            sb1.AppendLine("        if @check <> 1")
            sb1.AppendLine("        begin")
            sb1.AppendLine("                RAISERROR (N'Invalid Handset number', 14, 1)")
            ' Rollback undoes the entire statement, including rows that already passed, and return
            ' stops checking the remaining ids.
            sb1.AppendLine("                Rollback")
            sb1.AppendLine("                return")
            sb1.AppendLine("        end")
            sb1.AppendLine("    end")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
