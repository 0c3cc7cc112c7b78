''' <summary>
''' Generates the T-SQL for an insert/update trigger on dbo.tblRtzDeviceAssign that copies each
''' assignment's SalesRep and UserId into dbo.tblRtzDSArchive, keyed by the HandsetNumber of the
''' device it points to. Both branches walk the inserted ids one at a time, look up the handset
''' through dbo.tblRtzDeviceSetup, then update or insert the archive row. The update branch writes
''' only when the stored values differ. Below version 1.0.110 it returns an empty string and skips
''' Drop_Object.
''' </summary>
Public Class trgRtzDeviceAssign_InsertUpdate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgRtzDeviceAssign_InsertUpdate", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.110") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgRtzDeviceAssign_InsertUpdate")
            sb1.AppendLine("    ON  dbo.tblRtzDeviceAssign")
            sb1.AppendLine("    For INSERT, UPDATE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("--This trigger maintains data in tblRtzDSArchive so inbound activity processing can proceed even if a handset number is deleted from setup.")
            sb1.AppendLine("    set nocount on;")
            sb1.AppendLine("    declare @hn nvarchar(255)")
            sb1.AppendLine("    declare @salesRep nvarchar(255)")
            sb1.AppendLine("    declare @userId int")
            sb1.AppendLine("    declare @id uniqueidentifier")
            sb1.AppendLine("    declare @t table(id uniqueidentifier not null)")
            sb1.AppendLine("")
            ' With no deleted rows the statement was an insert, so any existing archive row for
            ' the handset is overwritten without comparing values.
            sb1.AppendLine("    if not exists(select * from deleted)")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        --records added")
            sb1.AppendLine("        insert @t(id) select Id from inserted")
            sb1.AppendLine("        while exists(select 1 from @t)")
            sb1.AppendLine("        begin")
            sb1.AppendLine("            select top 1 @id = id from @t")
            sb1.AppendLine("            delete @t where id = @id")
            sb1.AppendLine("")
            ' The reset is needed because a SELECT that matches no row leaves variables unchanged;
            ' without it, a previous id's SalesRep could be written for the current one.
            sb1.AppendLine("            set @salesRep = null; set @userId = null;")
            sb1.AppendLine("            select top 1 @salesRep = SalesRep, @userId = UserId from inserted where Id = @id")
            ' A scalar subquery gives null when the assignment's DeviceId has no setup row, and
            ' that null then skips this id.
            sb1.AppendLine("            set @hn = (Select top 1 s.HandsetNumber from inserted i join dbo.tblRtzDeviceSetup s on i.DeviceId = s.Id where i.Id = @id)")
            ' Ids with no handset or with a null SalesRep change nothing, but a null UserId is
            ' still written.
            sb1.AppendLine("            if @hn is not null and @salesRep is not null")
            ' HandsetNumber is the archive key, so two assignments for the same handset in one
            ' statement leave the values of whichever is processed last.
            sb1.AppendLine("                if exists(select * from dbo.tblRtzDSArchive where HandsetNumber = @hn)")
            sb1.AppendLine("                    update dbo.tblRtzDSArchive set SalesRep = @salesRep, UserId = @userId where HandsetNumber = @hn")
            sb1.AppendLine("                else")
            sb1.AppendLine("                    insert dbo.tblRtzDSArchive(HandsetNumber, SalesRep, UserId) values(@hn, @salesRep, @userId)")
            sb1.AppendLine("        end")
            sb1.AppendLine("    end else")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        --Records updated")
            sb1.AppendLine("        insert @t(id) select Id from inserted")
            sb1.AppendLine("        while exists(select 1 from @t)")
            sb1.AppendLine("        begin")
            sb1.AppendLine("            select top 1 @id = id from @t")
            sb1.AppendLine("            delete @t where id = @id")
            sb1.AppendLine("")
            sb1.AppendLine("            set @salesRep = null; set @userId = null;")
            sb1.AppendLine("            select top 1 @salesRep = SalesRep, @userId = UserId from inserted where Id = @id")
            sb1.AppendLine("            set @hn = (Select top 1 s.HandsetNumber from inserted i join dbo.tblRtzDeviceSetup s on i.DeviceId = s.Id where i.Id = @id)")
            sb1.AppendLine("            if @hn is not null and @salesRep is not null")
            ' For example, if the archive row holds SalesRep 'Ann' and UserId 5, new values 'Ann'
            ' and 5 write nothing, while 'Ann' with a null UserId matches the null-aware test and
            ' rewrites the row.
            sb1.AppendLine("                if exists(select 1 from dbo.tblRtzDSArchive where HandsetNumber = @hn)")
            sb1.AppendLine("                begin")
            ' On update, an existing archive row is rewritten only when SalesRep or UserId differ
            ' from the values already stored in the archive row.
            sb1.AppendLine("                    if exists(select * from dbo.tblRtzDSArchive where HandsetNumber = @hn and (SalesRep is null or SalesRep <> @salesRep or UserId <> @userId or (UserId is null and @userId is not null) or (UserId is not null and @userId is null)))")
            sb1.AppendLine("                        update dbo.tblRtzDSArchive set SalesRep = @salesRep, UserId = @userId where HandsetNumber = @hn")
            sb1.AppendLine("                end")
            sb1.AppendLine("                else")
            ' A handset with no archive row yet gets one, the same as in the insert branch.
            sb1.AppendLine("                    insert dbo.tblRtzDSArchive(HandsetNumber, SalesRep, UserId) values(@hn, @salesRep, @userId)")
            sb1.AppendLine("        end")
            sb1.AppendLine("    end")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
