' Produces trigger trgCorrespondence_Update, which walks each updated correspondence that has
' tblGCalEvents rows. For each one it flags those rows either EventDeleted or EventModified, never
' both in one pass. The script is built only when pCheckVerision is at least 1.0.88. A string that
' System.Version cannot parse, such as a single number, makes Create_Table_Sql throw.
Imports System.Text
Imports ObraVan
Public Class trgCorrespondence_Update
    Inherits TableBase
    '1.0.88
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgCorrespondence_Update", pSource, pTarget)
        IsTrigger = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim x As New StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.88") Then
            Drop_Object()
            x.AppendLine("Create TRIGGER [dbo].[trgCorrespondence_Update]")
            x.AppendLine("    ON  [dbo].[tblCorrespondence]")
            x.AppendLine("    For UPDATE")
            x.AppendLine("AS ")
            x.AppendLine("BEGIN")
            x.AppendLine("    set nocount on;")
            x.AppendLine("    declare @completed smallint")
            x.AppendLine("    declare @id uniqueidentifier")
            x.AppendLine("    declare @t table(id uniqueidentifier)")
            x.AppendLine("    ")
            x.AppendLine("    --We only want to look at records that have an associated record in tblGCalEvents.")
            ' @t gets one row per matching tblGCalEvents row, so a correspondence with two events
            ' appears twice. The delete by id inside the loop removes both copies at once, giving
            ' one pass per correspondence.
            x.AppendLine("    insert @t(id) select d.Id from deleted d join tblGCalEvents g on d.Id = g.SSRefId")
            x.AppendLine("")
            x.AppendLine("    while exists(select 1 from @t)")
            x.AppendLine("    begin")
            x.AppendLine("        select top 1 @id = id from @t")
            x.AppendLine("        delete @t where id = @id")
            x.AppendLine("")
            x.AppendLine("        --If XAssignedTo changed or XType changed to not 1 and not 2, flag to be deleted and do nothing else.")
            ' This test runs first, so a reassignment wins even if the description or due date
            ' also changed. The rows are flagged deleted and EventModified stays as it was.
            x.AppendLine("        if exists(select 1 from deleted d join inserted i on d.Id = i.Id and d.Id = @id  ")
            ' XType moving from 1 to 2, or from 2 to 1, does not count; only leaving the set {1,
            ' 2} does. A row whose old XType was already outside the set never takes this branch.
            x.AppendLine("                where d.XAssignedTo <> i.XAssignedTo or (d.XType in (1, 2) and i.XType not in (1, 2)))")
            x.AppendLine("            --The assigned user changed or the type changed to one we don't want.  Don't touch EventCompleted events that are about to be orphaned.")
            x.AppendLine("            update tblGCalEvents set EventDeleted = 1 where EventDeleted = 0 and EventCompleted = 0 and SSRefId = @id")
            x.AppendLine("")
            x.AppendLine("        --If XComplete, CustomerId, XDescription, XDueDate, XDueTime or XNotes changed, set modified flag.  ")
            x.AppendLine("        --Jobs get EventCompleted when POSTED complete, the posting process changes job properties, so EventCompleted cannot upload changes and code will enforce this.")
            x.AppendLine("        --Correspondences get EventCompleted when XComplete and XDueDate falls outside the managed range so will follow the same policy here about not setting EventModified where EventCompleted.")
            x.AppendLine("        --XComplete is not a factor in what's uploaded unless it ages outside our managed date range.  Changes to XComplete only should not trigger uploading again.")
            ' not exists over an all-equal test is true as soon as any compared column differs,
            ' for example XDueTime going from 600 to 660. XDueDate and XDueTime use plain =, so a
            ' NULL on either side also counts as a difference.
            x.AppendLine("        else if not exists(select 1 from deleted d join inserted i on d.Id = i.Id and d.Id = @id ")
            x.AppendLine("            and isnull(d.CustomerId, '00000000-0000-0000-0000-000000000000') = isnull(i.CustomerId, '00000000-0000-0000-0000-000000000000')")
            x.AppendLine("            and isnull(d.XDescription, '') = isnull(i.XDescription, '') ")
            x.AppendLine("            --Cannot use text, ntext, or image columns in the 'inserted' and 'deleted' tables, not even to cast.  If we need it, probably best done in the UI code that modifies the value.  That or update the column to nvarchar.")
            x.AppendLine("            --and isnull(d.XNotes, '') = isnull(i.XNotes, '')")
            x.AppendLine("            and d.XDueDate = i.XDueDate and d.XDueTime = i.XDueTime")
            x.AppendLine("            )")
            ' Rows that are already modified, deleted or completed are left alone, so repeated
            ' edits while EventModified is 1 write nothing.
            x.AppendLine("                update tblGCalEvents set EventModified = 1 where EventModified = 0 and EventDeleted = 0 and EventCompleted = 0 and SSRefId = @id")
            x.AppendLine("    end")
            x.AppendLine("END;")

        End If
        Return x.ToString
    End Function

End Class
