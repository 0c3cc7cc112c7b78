''' <summary>
''' Builds the T-SQL text for an update trigger on dbo.tbliFleetDeviceSetup, but only when the
''' version passed to Create_Table_Sql is 1.0.163 or later; otherwise it returns an empty script.
''' The constructor registers the object name with TableBase and marks it as a trigger.
''' Create_Table_Sql calls Drop_Object before it assembles the script. The generated trigger walks
''' each updated device row and reports an invalid new handset number. When the handset number
''' changed, it flags the old number's raldaVia_jobs rows for removal and may log a setup change.
''' </summary>
Public Class trgDeviceSchedule_Update
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgDeviceSchedule_Update", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim mScript As New System.Text.StringBuilder
        ' System.Version compares component by component as integers, so "1.0.99" is below
        ' "1.0.163" while "1.1" is above it. An argument that cannot be parsed makes Version.Parse
        ' throw instead of returning an empty script.
        If (Version.Parse(pCheckVerision) >= Version.Parse("1.0.163")) Then
            Drop_Object()
            mScript.AppendLine("create trigger dbo.trgDeviceSchedule_Update")
            mScript.AppendLine("    on dbo.tbliFleetDeviceSetup")
            mScript.AppendLine("    for update")
            mScript.AppendLine("as begin")
            mScript.AppendLine("    set nocount on;")
            mScript.AppendLine("")
            mScript.AppendLine("   --Update statements that don't update any records still fire the triggers.  Exec the trigger only if records were actually updated.")
            mScript.AppendLine("    if not exists(select * from deleted) return;")
            mScript.AppendLine("")
            mScript.AppendLine("    declare @handsetNumber nvarchar(255)")
            mScript.AppendLine("    declare @check bit")
            mScript.AppendLine("    declare @id uniqueidentifier")
            mScript.AppendLine("    declare @t table(id uniqueidentifier)")
            mScript.AppendLine("    insert @t(id) select Id from deleted")
            mScript.AppendLine("")
            ' Each pass takes one id and deletes it from @t, so the loop runs once per updated row
            ' and stops when @t is empty. The scalar variables below can hold only one row's
            ' values at a time, which is why the rows are walked one by one.
            mScript.AppendLine("    while exists(select * from @t)")
            mScript.AppendLine("    begin")
            mScript.AppendLine("        select top 1 @id = id from @t")
            mScript.AppendLine("        delete @t where id = @id")
            mScript.AppendLine("")
            mScript.AppendLine("        select @check = dbo.fnIsHandsetNumber(HandsetNumber) from inserted where Id = @id")
            mScript.AppendLine("        if @check = 0")
            mScript.AppendLine("        begin")
            ' Severity 14 sends the message to the caller without ending the trigger, so the
            ' change check below still runs for this row.
            mScript.AppendLine("            RAISERROR (N'Invalid Handset number', 14, 1)")
            mScript.AppendLine("            --Do not return at this point.  The handset number did change, flag jobs to be removed for the old number and continue.")
            mScript.AppendLine("            --return")
            mScript.AppendLine("        end")
            mScript.AppendLine("")
            ' Equality on HandsetNumber is unknown when either side is null, so a null old or new
            ' number counts as a change here.
            mScript.AppendLine("        if not exists(select * from deleted d join inserted i on d.Id = i.Id where d.HandsetNumber = i.HandsetNumber and d.Id = @id)")
            mScript.AppendLine("        begin")
            mScript.AppendLine("            --The handset number changed.  Note: Handset number changes have nothing to do with GCal events.")
            mScript.AppendLine("            select @handsetNumber = HandsetNumber from deleted where Id = @id")
            mScript.AppendLine("            update raldaVia_jobs set ToBeRemoved = 1 where HandsetNumber = @handsetNumber and ToBeRemoved = 0")
            mScript.AppendLine("")
            ' If the validity check produced null, @check <> 0 is not true, and no setup change is
            ' logged for this row.
            mScript.AppendLine("            if @check <> 0 and exists(select * from dbo.tblUser where raldaViaDevice = @id and UIsActive <> 0)")
            mScript.AppendLine("                --The new value is valid and it is assigned to an active user.  Resend employee list.")
            mScript.AppendLine("                exec dbo.uspiFleetLogSetupChange 13;")
            mScript.AppendLine("        end")
            mScript.AppendLine("    end")
            mScript.AppendLine("end")
        End If

        Return mScript.ToString

    End Function

End Class
