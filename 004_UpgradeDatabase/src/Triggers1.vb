''' <summary>
''' Logs change 2 when rows are inserted into or deleted from tblAssets. Updates are handled by
''' trigger2_tblAssets_raldaVia.
''' </summary>
Public Class trigger1_tblAssets_raldaVia
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("trigger1_tblAssets_raldaVia", pSource, pTarget)
		Me.IsTrigger = True
	End Sub

	''' <summary>
	''' When pCheckVerision is below 1.0.143, Drop_Object is not called and an empty string is
	''' returned. System.Version compares each part as a number, so 1.0.99 counts as below 1.0.143
	''' even though it sorts after it as text. A null or badly formed string makes the Version
	''' constructor throw.
	''' </summary>
	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New Text.StringBuilder
		Dim checkVersion As New Version(pCheckVerision)

		If checkVersion >= New Version("1.0.143") Then
			Drop_Object()

			sb.AppendLine("CREATE TRIGGER dbo.trigger1_tblAssets_raldaVia")
			sb.AppendLine("   ON  dbo.tblAssets")
			' An AFTER trigger fires once per statement, so a multi-row insert or delete logs
			' change 2 once, not once per row.
			sb.AppendLine("   AFTER INSERT, DELETE")
			sb.AppendLine("AS")
			sb.AppendLine("BEGIN")
			sb.AppendLine("    SET NOCOUNT ON;")
			sb.AppendLine("")
			sb.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
			sb.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
			sb.AppendLine("")
			' trigger2_tblAssets_raldaVia logs the same code 2 for this table, so the two must stay
			' equal.
			sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 2")
			sb.AppendLine("END")
		End If

		Return sb.ToString
	End Function

End Class
'---------------------------------------------------------------------------------------------
Public Class trigger1_tblItemList_raldaVia
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("trigger1_tblItemList_raldaVia", pSource, pTarget)
		Me.IsTrigger = True
	End Sub

	''' <summary>
	''' This uses the same 1.0.143 gate as the other insert/delete triggers, but
	''' trigger2_tblItemList_raldaVia needs 1.0.178. For check versions from 1.0.143 up to below
	''' 1.0.178, only inserts and deletes on tblItemList are scripted.
	''' </summary>
	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New Text.StringBuilder
		Dim checkVersion As New Version(pCheckVerision)

		If checkVersion >= New Version("1.0.143") Then
			Drop_Object()

			sb.AppendLine("CREATE TRIGGER dbo.trigger1_tblItemList_raldaVia")
			sb.AppendLine("   ON  dbo.tblItemList")
			sb.AppendLine("   AFTER INSERT, DELETE")
			sb.AppendLine("AS")
			sb.AppendLine("BEGIN")
			sb.AppendLine("    SET NOCOUNT ON;")
			sb.AppendLine("   --Insert or delete statements that don't insert or delete any records still fire this trigger.  Exec the procedure only if records were actually inserted or deleted.")
			' The counts test the same condition as the exists checks in the tblAssets and
			' tblQBLists triggers: the procedure runs if either table holds at least one row.
			sb.AppendLine("    if (select count(*) from inserted) > 0 or (select count(*) from deleted) > 0")
			' trigger2_tblItemList_raldaVia logs the same code 1 for updates, so change both
			' together.
			sb.AppendLine("        exec dbo.uspiFleetLogSetupChange 1")
			sb.AppendLine("END")
		End If

		Return sb.ToString
	End Function

End Class
'---------------------------------------------------------------------------------------------
Public Class trigger1_tblQBLists_raldaVia
	Inherits TableBase

	''' <summary>
	''' Logs change 6 on insert into or delete from tblQBLists. trigger2_tblQBLists_raldaVia logs the
	''' same code for updates.
	''' </summary>
	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("trigger1_tblQBLists_raldaVia", pSource, pTarget)
		Me.IsTrigger = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New Text.StringBuilder
		Dim checkVersion As New Version(pCheckVerision)

		' The update trigger trigger2_tblQBLists_raldaVia is only scripted from 1.0.180. For a
		' check version from 1.0.143 up to below 1.0.180, inserts and deletes on tblQBLists are
		' logged but updates are not.
		If checkVersion >= New Version("1.0.143") Then
			Drop_Object()

			sb.AppendLine("CREATE TRIGGER dbo.trigger1_tblQBLists_raldaVia")
			sb.AppendLine("   ON  dbo.tblQBLists")
			sb.AppendLine("   AFTER INSERT, DELETE")
			sb.AppendLine("AS")
			sb.AppendLine("BEGIN")
			sb.AppendLine("    SET NOCOUNT ON;")
			sb.AppendLine("")
			sb.AppendLine("   --Insert/delete/update statements that don't insert/delete/update any records still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
			sb.AppendLine("    if not exists(select * from inserted) and not exists(select * from deleted) return;")
			sb.AppendLine("")
			sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 6")
			sb.AppendLine("END")
		End If


		Return sb.ToString
	End Function

End Class
