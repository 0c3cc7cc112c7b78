''' <summary>
''' Generates a delete trigger on tbliFleetDeviceSetup, emitted only when the check version is
''' 1.0.163 or later. For each deleted device, the trigger marks raldaVia_jobs rows with the same
''' handset number for removal. It then calls dbo.uspiFleetLogSetupChange when an active user still
''' points at that device.
''' </summary>
Public Class trgiFleetDeviceSetup_Delete
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim v1_0_163 As New System.Version("1.0.163")
        Dim cv As New System.Version(pCheckVerision)
        Dim sbSql As New System.Text.StringBuilder

        ' For a version such as "1.0.162" the test fails, Drop_Object is not called, and an empty
        ' script is returned, leaving any existing trigger as it is.
        If cv >= v1_0_163 Then

            Me.Drop_Object()

            sbSql.AppendLine("create trigger dbo.trgiFleetDeviceSetup_Delete")
            sbSql.AppendLine("    on dbo.tbliFleetDeviceSetup")
            sbSql.AppendLine("    for delete")
            sbSql.AppendLine("as begin")
            sbSql.AppendLine("    set nocount on;")
            sbSql.AppendLine("   --Delete statements that don't delete any records still fire the triggers.  Exec the trigger only if records were actually deleted.")
            sbSql.AppendLine("    if not exists(select * from deleted) return;")
            sbSql.AppendLine("")
            sbSql.AppendLine("    declare @hn nvarchar(255), @id uniqueidentifier;")
            sbSql.AppendLine("    declare @t table(id uniqueidentifier)")
            ' Copying the deleted Ids into a table variable lets the loop below take them one at a
            ' time, so a multi-row delete is handled row by row.
            sbSql.AppendLine("    insert @t(id) select Id from deleted")
            sbSql.AppendLine("")
            sbSql.AppendLine("    while exists(select * from @t)")
            sbSql.AppendLine("    begin")
            sbSql.AppendLine("        select top 1 @id = id from @t")
            sbSql.AppendLine("        delete @t where id = @id")
            sbSql.AppendLine("")
            ' If HandsetNumber is NULL, the equality test below matches no raldaVia_jobs rows. The
            ' ToBeRemoved = 0 filter keeps already-marked jobs untouched.
            sbSql.AppendLine("        select @hn = HandsetNumber from deleted where Id = @id")
            ' The match is on HandsetNumber, not on device Id, so jobs of any other device that
            ' shares the same handset number are marked as well.
            sbSql.AppendLine("        update raldaVia_jobs set ToBeRemoved = 1 where HandsetNumber = @hn and ToBeRemoved = 0")
            ' The logging procedure runs once for each deleted device that an active user still
            ' references through raldaViaDevice.
            sbSql.AppendLine("        if exists(select * from dbo.tblUser where raldaViaDevice = @id and UIsActive <> 0)")
            ' The procedure gets the fixed argument 13 and nothing identifying the device, so each
            ' call is the same whichever device was removed.
            sbSql.AppendLine("            exec dbo.uspiFleetLogSetupChange 13")
            sbSql.AppendLine("    end")
            sbSql.AppendLine("")
            sbSql.AppendLine("end")

        End If

        Return sbSql.ToString()

    End Function

End Class
