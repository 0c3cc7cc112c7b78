''' <summary>
''' Generates, for versions 1.0.158 and later, the update trigger on tblJobAssigns, and returns an
''' empty string for older versions. The trigger visits the updated rows one Id at a time. Only
''' where an assignment's Id or UserId changed does it flag that customer's jobs and mark as deleted
''' the uncompleted calendar events that reference the Id.
''' </summary>
Public Class trgJobAssigns_Update
   Inherits TableBase

   Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
     MyBase.New("trgJobAssigns_Update", pSource, pTarget)
     Me.IsTrigger = True
   End Sub

   Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
     Dim sb As New System.Text.StringBuilder

     If New Version(pCheckVerision) >= New Version("1.0.158") Then
       Me.Drop_Object()

       sb.AppendLine("Create TRIGGER [dbo].[trgJobAssigns_Update]")
       sb.AppendLine("    ON  [dbo].[tblJobAssigns]")
       sb.AppendLine("    For UPDATE")
       sb.AppendLine("AS ")
       sb.AppendLine("BEGIN")
       sb.AppendLine("    set nocount on;")
       sb.AppendLine("    declare @handsetNumber nvarchar(255)")
       sb.AppendLine("    declare @id uniqueidentifier; declare @custid uniqueidentifier")
       sb.AppendLine("    declare @t table(id uniqueidentifier)")
       sb.AppendLine("    insert @t(id) select Id from deleted")
       sb.AppendLine("")
       ' Each pass takes one Id and removes it from @t, so the loop runs once per updated row and
       ' then ends.
       sb.AppendLine("    while exists(select * from @t)")
       sb.AppendLine("    begin")
       sb.AppendLine("        select top 1 @id = id from @t")
       sb.AppendLine("        delete @t where id = @id")
       sb.AppendLine("")
       ' The join matches only when Id and UserId are unchanged. For example, changing UserId from
       ' A to B finds no match and flags the old CustomerId, while editing only another column
       ' matches and is skipped.
       sb.AppendLine("        if not exists(select * from deleted d join inserted i on d.Id = i.Id and d.UserId = i.UserId and d.Id = @id)")
       sb.AppendLine("        begin")
       sb.AppendLine("            set @custid = (select CustomerId from deleted where Id = @id)")
       sb.AppendLine("            update raldaVia_jobs set ToBeRemoved = 1 where CustomerId = @custid and ToBeRemoved = 0")
       sb.AppendLine("")
       sb.AppendLine("            update tblGCalEvents set EventDeleted = 1 where EventDeleted = 0 and EventCompleted = 0 and SSRefId = @id")
       sb.AppendLine("        end")
       sb.AppendLine("    end")
       sb.AppendLine("END;")
     End If

     Return sb.ToString

   End Function

 End Class
