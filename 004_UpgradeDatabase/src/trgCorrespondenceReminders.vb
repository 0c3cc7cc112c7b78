''' <summary>
''' Generates an update trigger on tblCorrespondence. It flags raldaVia_Reminders rows as changed
''' when a correspondence row of XType 1 or 2 has a tracked field edited. Create_Table_Sql emits the
''' script only when the check version is 1.0.177 or later; otherwise it returns no text and skips
''' Drop_Object. Inside the trigger the affected Ids are handled one at a time. Comparing old and
''' new NTEditSeq decides whether every linked device is flagged or all but the editing user's
''' device.
''' </summary>
Public Class trgCorrespondenceReminders
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim v1_0_177 As New System.Version("1.0.177")
        ' System.Version compares part by part as numbers, so "1.0.1000" counts as newer than
        ' "1.0.177", although a plain string comparison would put it first; a malformed
        ' pCheckVerision throws here.
        Dim cv As New System.Version(pCheckVerision)
        Dim sbSql As New System.Text.StringBuilder

        ' Drop_Object sits inside the branch, so for versions below 1.0.177 this method leaves any
        ' existing trigger untouched.
        If cv >= v1_0_177 Then

            Me.Drop_Object()

            sbSql.AppendLine("create trigger dbo.trgCorrespondenceReminders on dbo.tblCorrespondence for update as")
            sbSql.AppendLine("/* Choose is 1-based, select where r.XType in (1, 2):")
            sbSql.AppendLine("    Choose([XType],'Phone Call','Reminder','Letter/Post Card','Picture','Text Message','Attachment','QA Survey','Fax','','E-Mail')")
            sbSql.AppendLine("*/")
            sbSql.AppendLine("begin")
            sbSql.AppendLine("    set nocount on;")
            ' When dbo.fnActiveReminderDevicesExist() returns 0, the trigger exits before reading
            ' inserted or deleted.
            sbSql.AppendLine("    if dbo.fnActiveReminderDevicesExist() = 0 return;")
            sbSql.AppendLine("")
            sbSql.AppendLine("    declare @oldNTEditSeq int, @newNTEditSeq int, @NTEditSeqUserId int;")
            sbSql.AppendLine("    declare @id uniqueidentifier;")
            sbSql.AppendLine("    declare @t table(id uniqueidentifier);")
            ' A row qualifies if its XType is 1 or 2 either before or after the update, so
            ' switching a correspondence into or out of those types is still handled.
            sbSql.AppendLine("    insert @t(id) select d.Id from deleted d join inserted i on d.Id = i.Id where d.XType in (1, 2) or i.XType in (1, 2)")
            sbSql.AppendLine("")
            ' Each pass takes one Id and removes it from @t, so the loop ends when every collected
            ' Id has been processed once.
            sbSql.AppendLine("    while exists(select * from @t)")
            sbSql.AppendLine("    begin")
            sbSql.AppendLine("        select top 1 @id = id from @t")
            sbSql.AppendLine("        delete @t where id = @id")
            sbSql.AppendLine("")
            sbSql.AppendLine("        if exists(select * from deleted d join inserted i on d.Id = i.Id and d.Id = @id where")
            ' IsNull maps a NULL CustomerId to the all-zero GUID and NULL text to '', so a change
            ' between NULL and a value counts; unwrapped columns that are NULL on either side
            ' compare as unknown and do not count by themselves.
            sbSql.AppendLine("                        IsNull(d.CustomerId, '00000000-0000-0000-0000-000000000000') <> IsNull(i.CustomerId, '00000000-0000-0000-0000-000000000000')")
            sbSql.AppendLine("                        or d.XType <> i.XType")
            sbSql.AppendLine("                        or d.XAssignedTo <> i.XAssignedTo")
            sbSql.AppendLine("                        or IsNull(d.XDescription, '') <> IsNull(i.XDescription, '')")
            sbSql.AppendLine("                        or d.XDueDate <> i.XDueDate")
            sbSql.AppendLine("                        or d.XDueTime <> i.XDueTime")
            sbSql.AppendLine("                        or d.XDueEnd <> i.XDueEnd")
            sbSql.AppendLine("                        or d.XComplete <> i.XComplete")
            sbSql.AppendLine("                        or IsNull(d.XNotes, '') <> IsNull(i.XNotes, '')")
            sbSql.AppendLine("                    )")
            sbSql.AppendLine("        begin")
            sbSql.AppendLine("            select @oldNTEditSeq = d.NTEditSeq, @newNTEditSeq = i.NTEditSeq, @NTEditSeqUserId = i.NTEditSeqUserId from deleted d join inserted i on d.Id = i.Id and d.Id = @id;")
            ' Equal values, e.g. 4 and 4, flag every unflagged reminder for this correspondence; a
            ' change such as 4 to 5 takes the else branch, and a NULL on either side also falls to
            ' else.
            sbSql.AppendLine("            if @oldNTEditSeq = @newNTEditSeq")
            sbSql.AppendLine("                update dbo.raldaVia_Reminders set IsChanged = 1 where CorrespondenceId = @id and IsChanged = 0;")
            sbSql.AppendLine("            else begin")
            sbSql.AppendLine("                --Do not set IsChanged for the device this correspondence activity originated from, but do set IsChanged for any other devices associated with this correspondence.")
            ' The inner joins reach only reminders whose device is linked to a user through
            ' raldaViaDevice; rows for user @NTEditSeqUserId are excluded, and if that variable is
            ' NULL the <> test matches no rows.
            sbSql.AppendLine("                update r set IsChanged = 1 ")
            sbSql.AppendLine("                from dbo.tblCorrespondence c join dbo.raldaVia_Reminders r on c.Id = r.CorrespondenceId")
            sbSql.AppendLine("                join dbo.tbliFleetDeviceSetup s on r.DeviceId = s.Id")
            sbSql.AppendLine("                join dbo.tblUser u on s.Id = u.raldaViaDevice")
            sbSql.AppendLine("                where c.Id = @id and r.IsChanged = 0 and u.UserId <> @NTEditSeqUserId;")
            sbSql.AppendLine("            end")
            sbSql.AppendLine("        end")
            sbSql.AppendLine("    end")
            sbSql.AppendLine("end")

        End If

        Return sbSql.ToString()

    End Function

End Class
