''' <summary>
''' Generates the T-SQL for an update trigger on dbo.tblJobItem that flags matching
''' dbo.tblRtzUpEstimateItem rows as modified when a job item changes without its NTEditSeq moving.
''' It returns an empty string below version 1.0.110 and otherwise calls Drop_Object before building
''' the text.
''' </summary>
Public Class trgJobItemBeldara_Update
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgJobItemBeldara_Update", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.110") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgJobItemBeldara_Update")
            sb1.AppendLine("    ON  dbo.tblJobItem")
            sb1.AppendLine("    For UPDATE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("--This trigger presumes if NT is updating a record it will change the NTEditSeq value too.")
            sb1.AppendLine("--This trigger presumes any parent estimate with UploadReady = True may be in the process of being uploaded and current changes may need to be subsequently uploaded to Beldara.")
            sb1.AppendLine("    set nocount on;")
            sb1.AppendLine("")
            sb1.AppendLine("    --If no Beldara devices are set up, this trigger is not relevant.")
            sb1.AppendLine("    if not exists(select * from dbo.tblRtzDeviceSetup) return")
            sb1.AppendLine("")
            sb1.AppendLine("    declare @id uniqueidentifier")
            sb1.AppendLine("    declare @t table(id uniqueidentifier)")
            sb1.AppendLine("    declare @oldNTEditSeq int, @newNTEditSeq int")
            sb1.AppendLine("")
            sb1.AppendLine("    insert @t(id) select Id from deleted")
            sb1.AppendLine("    while exists(select 1 from @t)")
            sb1.AppendLine("    begin")
            sb1.AppendLine("        select top 1 @id = id from @t")
            sb1.AppendLine("        delete @t where id = @id")
            sb1.AppendLine("")
            ' The old and new NTEditSeq for one id come from joining deleted to inserted on Id.
            ' Each loop pass handles one id, which is removed from @t before it is processed.
            sb1.AppendLine("        select @oldNTEditSeq = d.NTEditSeq, @newNTEditSeq = i.NTEditSeq from deleted d join inserted i on d.Id = i.Id and d.Id = @id")
            ' Equal sequence values, such as 7 and 7, fall through to the flagging step, while 7
            ' and 8 skip this id. A null on either side makes <> unknown, so that id is flagged
            ' too.
            sb1.AppendLine("        if @oldNTEditSeq <> @newNTEditSeq continue")
            ' Only rows that are already uploaded, not yet flagged, not marked for removal and not
            ' removed are set, so repeated updates leave already-flagged rows untouched.
            sb1.AppendLine("        update dbo.tblRtzUpEstimateItem set IsModified = 1 where JobItemId = @id and IsModified = 0 and UploadCompleteDate is not null and ToBeRemoved = 0 and RemoveCompleteDate is null")
            sb1.AppendLine("    end")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
