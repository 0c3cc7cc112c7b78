''' <summary>
''' Generates, for versions 1.0.158 and later, the delete trigger on tblJobCustomDates, and returns
''' an empty string for older versions. The trigger makes two passes over one table variable. First
''' it flags the jobs whose CreateID equals a deleted Id. Then, for each deleted Id, it flags the
''' 'AssignCustomDates' jobs with a matching CustomDateId and the uncompleted calendar events that
''' reference that Id.
''' </summary>
Public Class trgJobCustomDates_Delete
       Inherits TableBase

       Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
           MyBase.New("trgJobCustomDates_Delete", pSource, pTarget)
           Me.IsTrigger = True
       End Sub

       Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
           Dim sb As New System.Text.StringBuilder

           If New Version(pCheckVerision) >= New Version("1.0.158") Then
               Me.Drop_Object()

               sb.AppendLine("Create TRIGGER [dbo].[trgJobCustomDates_Delete]")
               sb.AppendLine("    ON  [dbo].[tblJobCustomDates]")
               sb.AppendLine("    For Delete")
               sb.AppendLine("AS ")
               sb.AppendLine("BEGIN")
               sb.AppendLine("    set nocount on;")
               sb.AppendLine("    declare @id uniqueidentifier")
               sb.AppendLine("    declare @t Table(id uniqueidentifier)")
               sb.AppendLine("")
               sb.AppendLine("    --There may be Additional Dates for the same CustomerId, SchedDate and SchedStart that are for different handsets.")
               ' Collecting the job Ids first lets one update statement flag them all, whatever
               ' number of rows was deleted.
               sb.AppendLine("    insert @t (id) Select j.Id from deleted d join raldaVia_Jobs j on d.Id = j.CreateID")
               sb.AppendLine("    update raldaVia_jobs set Toberemoved = 1 where (Id in (Select id from @T)) and (Toberemoved = 0)")
               sb.AppendLine("")
               sb.AppendLine("    --There may also be raldaVia_Jobs records with CreateTable = 'AssignCustomDates' that were derived in uspiFleetJobsNew from the record being deleted.")
               ' @t must be emptied before it is reused; otherwise the job Ids from the first pass
               ' would reach the loop as if they were custom date Ids.
               sb.AppendLine("    delete from @t")
               sb.AppendLine("    insert @t (id) select Id from deleted")
               sb.AppendLine("    while exists(Select * from @t)")
               sb.AppendLine("    begin")
               sb.AppendLine("        Select top 1 @id = id from @t")
               sb.AppendLine("        Delete @t where id = @id")
               sb.AppendLine("")
               sb.AppendLine("        update raldaVia_Jobs set ToBeRemoved = 1 where ToBeRemoved = 0 and CreateTable = 'AssignCustomDates' and CustomDateId = @id;")
               sb.AppendLine("")
               sb.AppendLine("        --Events derived from custom dates records may be related to either the custom date user or additional employees.  See uspGCalEventsNew.")
               ' Matching SSRefId2 as well as SSRefId also catches events whose second reference
               ' points at the deleted record.
               sb.AppendLine("        update tblGCalEvents set EventDeleted = 1 where EventDeleted = 0 and EventCompleted = 0 and (SSRefId = @id or SSRefId2 = @id)")
               sb.AppendLine("    end")
               sb.AppendLine("END;")
           End If

           Return sb.ToString

       End Function

   End Class
