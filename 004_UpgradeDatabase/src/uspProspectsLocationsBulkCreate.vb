''' <summary>
''' Builds the T-SQL for a procedure that turns every undeleted customer (RecordType 0) and location
''' (RecordType 1) into a prospect or prospect location, skipping records already referenced by a
''' ConvertedToId, and then copies their contacts to the new record. Qualifying ids are queued in a
''' table variable and handled one at a time. Each one goes to the conversion procedure that matches
''' its record type, and the new id that procedure returns decides where the contacts go.
''' </summary>
Public Class uspProspectsLocationsBulkCreate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("uspProspectsLocationsBulkCreate", pSource, pTarget)

        IsProc = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim pStr As New System.Text.StringBuilder

        Select Case New Version(pCheckVerision)
            ' Versions from 1.0.127 up get the script; older versions get an empty string.
            Case >= New Version("1.0.127")

                Drop_Object()

                ' The header embeds the current local time and the checked version, so the
                ' generated text differs on every call.
                pStr.AppendLine("/****** Object:  StoredProcedure " & TableName & "    Script Date: " & Now.ToString & "   Version: " & pCheckVerision & " ******/")
                pStr.AppendLine("create procedure dbo.uspProspectsLocationsBulkCreate as")
                pStr.AppendLine("--ConvertedToId is the link between Customer/Location and Prospect/Prospect Location and it is stored with the Prospect/Prospect Location.")
                pStr.AppendLine("--This procedure creates Prospects/Prospect Locations from all Customers/Locations that are not deleted and are not linked to a Prospect/Prospect Location.")
                pStr.AppendLine("set nocount on;")
                pStr.AppendLine("declare @UserName nvarchar(255); set @UserName = 'Tools References';")
                pStr.AppendLine("declare @tmpId uniqueidentifier, @tmpNewId uniqueidentifier;")
                pStr.AppendLine("declare @tmpType tinyint;")
                pStr.AppendLine("declare @tmp table (tOrder int identity(1,1) not null, CustomerId uniqueidentifier not null, RecordType tinyint not null);")
                pStr.AppendLine("declare @tmpResult table (CustomerId uniqueidentifier not null);")
                pStr.AppendLine("")
                pStr.AppendLine("--customers must be converted before their child locations can be converted, hence the order by")
                pStr.AppendLine("insert @tmp(CustomerId, RecordType)")
                pStr.AppendLine("select c.CustomerId, c.RecordType")
                ' The self join matches rows whose CustomerId appears as some row's ConvertedToId.
                ' Keeping only unmatched rows leaves out records that are already converted.
                pStr.AppendLine("from dbo.tblCustomer c left join dbo.tblCustomer p on c.CustomerId = p.ConvertedToId")
                pStr.AppendLine("where c.Deleted = 0 and c.RecordType in (0, 1) and p.ConvertedToId is null")
                ' Identity values follow this order by, so tOrder places all type 0 rows ahead of
                ' all type 1 rows.
                pStr.AppendLine("order by c.RecordType")
                pStr.AppendLine("")
                pStr.AppendLine("while (select count(*) from @tmp) > 0")
                pStr.AppendLine("begin")
                ' A select that matches no row leaves its variables unchanged, so they are cleared
                ' first to avoid reusing the previous record's values.
                pStr.AppendLine("    set @tmpId = null; set @tmpType = null;")
                pStr.AppendLine("    select top 1 @tmpId = CustomerId, @tmpType = RecordType from @tmp order by tOrder")
                ' Deleting by CustomerId removes every queued row for that id, so the loop ends
                ' once each distinct id has been handled.
                pStr.AppendLine("    delete @tmp where CustomerId = @tmpId")
                pStr.AppendLine("")
                ' Clearing both keeps the previous iteration's new id from being read again.
                pStr.AppendLine("    delete @tmpResult; set @tmpNewId = null;")
                pStr.AppendLine("    if @tmpType = 0")
                pStr.AppendLine("        insert @tmpResult exec dbo.uspProspectFromCustomer @tmpId, @UserName")
                pStr.AppendLine("    else if @tmpType = 1")
                pStr.AppendLine("        insert @tmpResult exec dbo.uspProspectLocationFromLocation @tmpId, @UserName")
                pStr.AppendLine("")
                pStr.AppendLine("    select top 1 @tmpNewId = CustomerId from @tmpResult")
                pStr.AppendLine("")
                pStr.AppendLine("    --uspProspectFromCustomer and uspProspectLocationFromLocation do not copy contacts as some similar procedures such as uspProspectLocationOrJobAdd do.")
                ' When the conversion procedure returns no row, nothing is copied for that record
                ' and the loop moves on.
                pStr.AppendLine("    if @tmpNewId is not null")
                pStr.AppendLine("        insert dbo.tblContact(CustomerId, ACName, ACType, ACPhone)")
                pStr.AppendLine("        select @tmpNewId, ACName, ACType, ACPhone")
                pStr.AppendLine("        from dbo.tblContact where CustomerId = @tmpId")
                pStr.AppendLine("end")

        End Select

        Return pStr.ToString
    End Function

End Class
