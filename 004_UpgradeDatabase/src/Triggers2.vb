''' <summary>
''' Builds the CREATE TRIGGER scripts for AFTER UPDATE triggers on tblAssets, tblItemList and
''' tblQBLists. Each trigger joins the inserted and deleted pseudo-tables on the row key and calls
''' dbo.uspiFleetLogSetupChange when at least one row has a listed column whose new value differs
''' from its old one. The codes match the insert/delete triggers for the same tables: 2 for assets,
''' 1 for item list and 6 for QB lists. The item list and QB lists scripts are produced, and
''' Drop_Object called, only from check versions 1.0.178 and 1.0.180; below those they return an
''' empty string.
''' </summary>
Public Class trigger2_tblAssets_raldaVia
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("trigger2_tblAssets_raldaVia", pSource, pTarget)
		Me.IsTrigger = True
	End Sub

	''' <summary>
	''' There is no version gate here: pCheckVerision is never parsed, so this script is returned
	''' for any input, even one the Version constructor would reject.
	''' </summary>
	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New Text.StringBuilder

		Drop_Object()

		sb.AppendLine("CREATE TRIGGER dbo.trigger2_tblAssets_raldaVia")
		sb.AppendLine("   ON  dbo.tblAssets")
		sb.AppendLine("   AFTER UPDATE")
		sb.AppendLine("AS")
		sb.AppendLine("BEGIN")
		sb.AppendLine("    SET NOCOUNT ON;")
		sb.AppendLine("")
		sb.AppendLine("    -- check AName, ADescription, ACategory, AUseable")
		sb.AppendLine("    declare @cnt int")
		sb.AppendLine("")
		' @cnt counts rows that changed in at least one of the four columns. An UPDATE that
		' touches only other columns leaves it at 0 and logs nothing.
		sb.AppendLine("    select @cnt = count(*)")
		sb.AppendLine("    from inserted as i inner join deleted as d on i.AssetID = d.AssetID")
		sb.AppendLine("    where i.AName <> d.AName")
		sb.AppendLine("        or i.ADescription <> d.ADescription")
		sb.AppendLine("        or i.ACategory <> d.ACategory")
		sb.AppendLine("        or i.AUseable <> d.AUseable")
		sb.AppendLine("")
		sb.AppendLine("    if (@cnt > 0) exec dbo.uspiFleetLogSetupChange 2")
		sb.AppendLine("")
		sb.AppendLine("END")

		Return sb.ToString
	End Function

End Class
'---------------------------------------------------------------------------------------------------
Public Class trigger2_tblItemList_raldaVia
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("trigger2_tblItemList_raldaVia", pSource, pTarget)
		Me.IsTrigger = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New Text.StringBuilder
		Dim checkVersion As New Version(pCheckVerision)

		If checkVersion >= New Version("1.0.178") Then
			Drop_Object()

			' Without BEGIN/END, the trigger body runs to the end of the script, so anything
			' appended after the exec would become part of the trigger.
			sb.AppendLine("create trigger dbo.trigger2_tblItemList_raldaVia on dbo.tblItemList after update as")
			sb.AppendLine("set nocount on;")
			sb.AppendLine("")
			sb.AppendLine("if exists(select * from inserted i join deleted d on i.Id = d.Id")
			' The case-sensitive collation makes a change only in letter case, such as 'bolt' to
			' 'Bolt', count as a change.
			sb.AppendLine("where i.FullName <> d.FullName Collate SQL_Latin1_General_CP1_CS_AS")
			sb.AppendLine("    or i.Price <> d.Price")
			sb.AppendLine("    or i.DiscountPercent <> d.DiscountPercent")
			' IsNull turns NULL into '' on both sides, so going from NULL to 'X' counts as a
			' change while NULL to '' does not.
			sb.AppendLine("    or IsNull(i.GroupItem, '') <> IsNull(d.GroupItem, '') Collate SQL_Latin1_General_CP1_CS_AS")
			sb.AppendLine("    or IsNull(i.[Desc], '') <> IsNull(d.[Desc], '') Collate SQL_Latin1_General_CP1_CS_AS")
			sb.AppendLine("    or IsNull(i.Class, '') <> IsNull(d.Class, '') Collate SQL_Latin1_General_CP1_CS_AS")
			sb.AppendLine("    or i.GroupItemOrder <> d.GroupItemOrder")
			sb.AppendLine("    or i.PrintItemInGroup <> d.PrintItemInGroup")
			sb.AppendLine("    or i.GroupItemQty <> d.GroupItemQty")
			sb.AppendLine(") exec dbo.uspiFleetLogSetupChange 1;")
		End If

		Return sb.ToString
	End Function

End Class
'---------------------------------------------------------------------------------------------
Public Class trigger2_tblQBLists_raldaVia
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("trigger2_tblQBLists_raldaVia", pSource, pTarget)
		Me.IsTrigger = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New Text.StringBuilder
		Dim checkVersion As New Version(pCheckVerision)

		If checkVersion >= New Version("1.0.180") Then
			Drop_Object()

			sb.AppendLine("create trigger dbo.trigger2_tblQBLists_raldaVia on dbo.tblQBLists after update as")
			sb.AppendLine("set nocount on;")
			sb.AppendLine("")
			sb.AppendLine("--Insert/delete/update statements that don't insert/delete/update any records because of criteria still fire the triggers.  Exit this trigger if no records were actually inserted/deleted/updated.")
			' The early return only decides statements that updated no rows; when rows exist, the
			' exists test below decides whether to log.
			sb.AppendLine("if not exists(select * from inserted) and not exists(select * from deleted) return;")
			sb.AppendLine("")
			sb.AppendLine("if exists( select * from inserted i join deleted d on i.Id = d.Id where")
			sb.AppendLine("    i.QBName <> d.QBName or i.IsActive <> d.IsActive or i.ListType <> d.ListType or i.OtherData <> d.OtherData or i.QBListID <> d.QBListID or i.QBParentId <> d.QBParentId )")
			sb.AppendLine("    exec dbo.uspiFleetLogSetupChange 6;")
		End If

		Return sb.ToString
	End Function

End Class
