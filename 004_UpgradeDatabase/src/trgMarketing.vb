''' <summary>
''' Emits the T-SQL for a trigger on dbo.tblMarketing that queues a 'proposal source' update in
''' dbo.tblRtzSync whenever rows are added or deleted, or when an update changes MCampaign. Below
''' version 1.0.110 it returns an empty string and skips Drop_Object.
''' </summary>
Public Class trgMarketing
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trgMarketing", pSource, pTarget)
        Me.IsTrigger = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb1 As New System.Text.StringBuilder
        Dim checkVersion As New System.Version(pCheckVerision)

        If checkVersion >= New System.Version("1.0.110") Then
            'Drop the object if it exists
            Drop_Object()

            sb1.AppendLine("Create TRIGGER dbo.trgMarketing")
            sb1.AppendLine("    ON  dbo.tblMarketing")
            sb1.AppendLine("    For INSERT, UPDATE, DELETE")
            sb1.AppendLine("AS ")
            sb1.AppendLine("BEGIN")
            sb1.AppendLine("    --This trigger sets a flag for Beldara if a record was deleted or added, or if one was modified and the specified field value changed.")
            sb1.AppendLine("    set nocount on;")
            sb1.AppendLine("    if not exists(select * from dbo.tblRtzDeviceSetup) return")
            sb1.AppendLine("")
            ' At most one tblRtzSync row is written per statement, with no ItemId, however many
            ' marketing rows the statement touched.
            sb1.AppendLine("    if not exists(select * from inserted) or not exists(select * from deleted)")
            sb1.AppendLine("        --records deleted or added")
            sb1.AppendLine("        insert dbo.tblRtzSync(ItemType, ChangeType) values ('proposal source', 'update')")
            sb1.AppendLine("    else")
            sb1.AppendLine("        --records updated")
            ' Updates are matched on MarketingId and MCampaign is compared through IsNull, so null
            ' changed to '' queues nothing, while 'Spring' changed to 'Fall' queues one row.
            sb1.AppendLine("        if exists(select 1 from deleted d join inserted i on d.MarketingId = i.MarketingId where IsNull(d.MCampaign, '') <> IsNull(i.MCampaign, ''))")
            sb1.AppendLine("            insert dbo.tblRtzSync(ItemType, ChangeType) values ('proposal source', 'update')")
            sb1.AppendLine("END;")
        End If

        Return sb1.ToString

    End Function
End Class
