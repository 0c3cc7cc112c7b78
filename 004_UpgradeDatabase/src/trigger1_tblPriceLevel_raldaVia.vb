''' <summary>
''' Builds the script for an AFTER INSERT, DELETE, UPDATE trigger on tblPriceLevel, produced only
''' for schema version 1.0.143 and later. The trigger calls dbo.uspiFleetLogSetupChange with 9
''' unless no rows were affected or an update left every compared column unchanged.
''' </summary>
Public Class trigger1_tblPriceLevel_raldaVia
    Inherits TableBase
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("trigger1_tblPriceLevel_raldaVia", pSource, pTarget)
        Me.IsTrigger = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim b As New System.Text.StringBuilder
        If New Version(pCheckVerision) >= New Version("1.0.143") Then
            Drop_Object()
            b.AppendLine("CREATE TRIGGER [dbo].[trigger1_tblPriceLevel_raldaVia]")
            b.AppendLine("   ON  [dbo].[tblPriceLevel]")
            b.AppendLine("   AFTER INSERT, DELETE, UPDATE")
            b.AppendLine("AS")
            b.AppendLine("BEGIN")
            b.AppendLine("    SET NOCOUNT ON;")
            b.AppendLine("")
            b.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
            b.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
            b.AppendLine("")
            b.AppendLine("   --If this trigger was fired by an update statement and all the rows are getting updated with identical values, do not resend to raldaVia.")
            b.AppendLine("    declare @cnt int")
            ' Rows pair up on Id across inserted and deleted only for an update. For a plain
            ' insert or delete, @cnt stays 0 and the equality test is skipped.
            b.AppendLine("    select @cnt = count(*) from inserted i join deleted d on i.Id = d.Id")
            b.AppendLine("    if @cnt > 0")
            ' The update is ignored only when every paired row matches. For 3 updated rows with
            ' identical QBName, QBType, QBValue and QBItem, the count is 3 = @cnt and the trigger
            ' returns. If one QBName changes from 'abc' to 'ABC', the case-sensitive collation
            ' treats them as different, the count is 2, and the procedure runs. A null QBValue
            ' matches 0.0 and a null QBItem matches ''.
            b.AppendLine("        if (select count(*) from inserted i join deleted d on i.Id = d.Id")
            b.AppendLine("        where i.QBName = d.QBName Collate SQL_Latin1_General_CP1_CS_AS")
            b.AppendLine("            and i.QBType = d.QBType and IsNull(i.QBValue, 0.0) = IsNull(d.QBValue, 0.0)")
            b.AppendLine("            and IsNull(i.QBItem, '') = IsNull(d.QBItem, '') Collate SQL_Latin1_General_CP1_CS_AS) = @cnt return;")
            b.AppendLine("")
            b.AppendLine("    exec dbo.uspiFleetLogSetupChange 9")
            b.AppendLine("END")
        End If
        Return b.ToString()
    End Function
End Class
