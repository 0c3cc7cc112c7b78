' Builds the T-SQL for a procedure that duplicates a customer's history under another customer. It
' copies each history row whose ParentId is the source customer, along with that row's line items,
' asset usage, assignments and commissions. The outer loop handles one history record at a time.
' An inner loop walks the record's items and keeps group headers linked to their sub-items through
' a freshly generated group key. The script is produced, and Drop_Object called, only when the
' version passed in is at least 1.0.168. Otherwise an empty string is returned.
Imports SSDBTypes
Imports System.Text
Public Class uspCopyHistory
	Inherits UpgradeDatabase.TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("uspCopyHistory", pSource, pTarget)
		Me.IsProc = True
	End Sub
	Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
		Dim newTable = New StringBuilder
		' System.Version compares each component as a number, so "1.0.170" passes and "1.0.99"
		' fails because 99 < 168. A string it cannot parse throws here, before any drop.
		If New System.Version(pCheckVerision) >= New System.Version("1.0.168") Then
			Drop_Object()
			newTable.AppendLine("CREATE PROCEDURE [dbo].[uspCopyHistory](")
			newTable.AppendLine("       @SourceCustomerId [uniqueidentifier],")
			newTable.AppendLine("       @DestinCustomerId [uniqueidentifier])")
			newTable.AppendLine("   AS")
			newTable.AppendLine("BEGIN")
			newTable.AppendLine("  SET NOCOUNT ON;")
			newTable.AppendLine("	Declare @HistoryId [uniqueidentifier]")
			newTable.AppendLine("	Declare @CListID nvarchar(50)")
			' The destination's CListID is read once and stamped on every copied history row. If
			' no tblCustomer row matches, it stays NULL.
			newTable.AppendLine("	Select @CListID = CListID from tblCustomer where CustomerId = @DestinCustomerId")
			newTable.AppendLine("	Declare @Id [uniqueidentifier]")
			newTable.AppendLine("	Declare @t table(Id [uniqueidentifier])")
			' History ids are selected by ParentId, not CustomerId. The copies get ParentId =
			' destination, and the snapshot in @t keeps them out of the current run even when
			' source equals destination.
			newTable.AppendLine("	insert @t Select HistoryId from dbo.tblHistory where ParentId = @SourceCustomerId ")
			newTable.AppendLine("	Declare @newItemId [uniqueidentifier]")
			newTable.AppendLine("	Declare @itemId [uniqueidentifier]")
			newTable.AppendLine("	Declare @group [uniqueidentifier]")
			newTable.AppendLine("	Declare @groupType nvarchar(50)")
			' @i is declared once, outside the outer loop. The inner loop drains it completely on
			' each pass, so it is empty again before the next history record loads its items.
			newTable.AppendLine("	Declare @i table(Id [uniqueidentifier], JItemGroupType nvarchar(50), JItemGroup [uniqueidentifier])")
			newTable.AppendLine("	while exists(Select * from @t)")
			newTable.AppendLine("	begin")
			newTable.AppendLine("		Select top 1 @id = id from @t")
			' The new history id is generated before any insert so that the record and all of its
			' child rows share it.
			newTable.AppendLine("		Set @HistoryId = NEWID()")
			newTable.AppendLine("		Delete @t where id = @id")
			newTable.AppendLine("		--Insert history record")
			newTable.AppendLine("		INSERT INTO tblHistory")
			newTable.AppendLine("							  (HistoryId, CustomerId, ParentId, CListID, CName, CClass, CCompanyName, CSalutation, CFirstName, CMiddleName, CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, ")
			newTable.AppendLine("							  CBPostalCode, CBCountry, CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, CPhone, CAltPhone, CFax, CEMail, CSEMail, CContact, CAltContact, CTypeRef, CTermsRef, ")
			newTable.AppendLine("							  CSalesRepRef, CPreferredSendMethod, CSalesTaxCodeRef, CItemSalesTaxRef, CResaleNumber, CAccountNumber, CCreditLimit, CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, ")
			newTable.AppendLine("							  CJobPO, CJobDesc, CJobTypeRef, CJobInvoice, CJobInstructions, CMemo, CTargetPest, CMktgAllow, CMktgCampaign, CompleteUser, CompleteDate, CompleteStart, CompleteEnd, CompleteRecur, ")
			newTable.AppendLine("							  CompleteRecurOpt1, CompleteRecurOpt2, CompleteRecurDesc, CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12, JUDF1, JUDF2, JUDF3, JUDF4, ")
			newTable.AppendLine("							  JUDF5, JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12, CJobBillType, CJobBillTypePosted, TmTravelStart, TmTravelEnd, TmTravelMins, TmTravelDesc, TmJobStart, TmJobEnd, ")
			newTable.AppendLine("							  TmJobMins, TmJobDesc, TmOtherStart, TmOtherEnd, TmOtherMins, TmOtherDesc, CLocation, CMapCode, CSignature, HistoryTimestamp, CPriceLevel, GlobalTaxCalc, PostedBy, ScheduledStart, ")
			newTable.AppendLine("							  ScheduledEnd)")
			' CustomerId and ParentId both become the destination customer, whatever the source
			' row held.
			newTable.AppendLine("		SELECT     @HistoryId, @DestinCustomerId, @DestinCustomerId, @CListID, CName, CClass, CCompanyName, CSalutation, CFirstName, CMiddleName, CLastName, CBAddr1, CBAddr2, CBAddr3, CBAddr4, CBCity, CBState, ")
			newTable.AppendLine("							  CBPostalCode, CBCountry, CSAddr1, CSAddr2, CSAddr3, CSAddr4, CSCity, CSState, CSPostalCode, CSCountry, CPhone, CAltPhone, CFax, CEMail, CSEMail, CContact, CAltContact, CTypeRef, CTermsRef, ")
			newTable.AppendLine("							  CSalesRepRef, CPreferredSendMethod, CSalesTaxCodeRef, CItemSalesTaxRef, CResaleNumber, CAccountNumber, CCreditLimit, CNote, CJobStatus, CJobStartDate, CJobProjEndDate, CJobEndDate, ")
			newTable.AppendLine("							  CJobPO, CJobDesc, CJobTypeRef, CJobInvoice, CJobInstructions, CMemo, CTargetPest, CMktgAllow, CMktgCampaign, CompleteUser, CompleteDate, CompleteStart, CompleteEnd, CompleteRecur, ")
			newTable.AppendLine("							  CompleteRecurOpt1, CompleteRecurOpt2, CompleteRecurDesc, CUDF1, CUDF2, CUDF3, CUDF4, CUDF5, CUDF6, CUDF7, CUDF8, CUDF9, CUDF10, CUDF11, CUDF12, JUDF1, JUDF2, JUDF3, JUDF4, ")
			newTable.AppendLine("							  JUDF5, JUDF6, JUDF7, JUDF8, JUDF9, JUDF10, JUDF11, JUDF12, CJobBillType, CJobBillTypePosted, TmTravelStart, TmTravelEnd, TmTravelMins, TmTravelDesc, TmJobStart, TmJobEnd, ")
			newTable.AppendLine("							  TmJobMins, TmJobDesc, TmOtherStart, TmOtherEnd, TmOtherMins, TmOtherDesc, CLocation, CMapCode, CSignature, HistoryTimestamp, CPriceLevel, GlobalTaxCalc, PostedBy, ScheduledStart, ")
			newTable.AppendLine("							  ScheduledEnd")
			newTable.AppendLine("		FROM         tblHistory WHERE HistoryId = @ID")
			newTable.AppendLine("		--Insert history items to temp")
			' Only the items of the history record being copied (@ID) are queued, ordered by group
			' and then type.
			newTable.AppendLine("		insert @i Select Id, JItemGroupType, JItemGroup from tblHistoryItem where HistoryId = @ID order by JItemGroup, JItemGroupType")
			newTable.AppendLine("		while exists(Select * from @i)")
			newTable.AppendLine("		begin")
			newTable.AppendLine("			Select top 1 @itemId = id, @groupType = JItemGroupType, @group = JItemGroup from @i")
			newTable.AppendLine("			Set @newItemId = NEWID()")
			newTable.AppendLine("			Delete @i where id = @itemId")
			' There are three cases. 'Group' rows copy the header and its whole group. NULL rows
			' are plain items copied one by one. Any other type, such as 'GroupSub', is only
			' removed from @i, because those rows are inserted through their header's branch.
			newTable.AppendLine("			If @groupType = 'Group'")
			newTable.AppendLine("			Begin")
			newTable.AppendLine("				--Insert history group header item ")
			newTable.AppendLine("				INSERT INTO tblHistoryItem")
			newTable.AppendLine("									  (Id, HistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemClass, JItemSite, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, JItemUDF5, JItemUDF6, ")
			newTable.AppendLine("									  JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, JItemGroupType, JItemGroup, JItemGroupPrint, JItemSortOrder, JItemCost, JItemTotalCost)")
			newTable.AppendLine("				SELECT     @newItemId, @HistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemClass, JItemSite, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, JItemUDF5, JItemUDF6, ")
			' The header's JItemGroup is set to its own new id @newItemId. For example, a header
			' in group G copied as N gets JItemGroup = N, and its sub-items below also get N, so
			' the new group is linked only to the new header.
			newTable.AppendLine("									  JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, JItemGroupType, @newItemId, JItemGroupPrint, JItemSortOrder, JItemCost, JItemTotalCost")
			newTable.AppendLine("				FROM         tblHistoryItem WHERE Id = @itemId")
			newTable.AppendLine("				--Insert history group sub items")
			' Id is left out of this column list, so the sub-item rows take whatever the table
			' itself supplies for it.
			newTable.AppendLine("				INSERT INTO tblHistoryItem")
			newTable.AppendLine("									  (HistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemClass, JItemSite, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, JItemUDF5, JItemUDF6, ")
			newTable.AppendLine("									  JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, JItemGroupType, JItemGroup, JItemGroupPrint, JItemSortOrder, JItemCost, JItemTotalCost)")
			newTable.AppendLine("				SELECT     @HistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemClass, JItemSite, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, JItemUDF5, JItemUDF6, ")
			newTable.AppendLine("									  JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, JItemGroupType, @newItemId, JItemGroupPrint, JItemSortOrder, JItemCost, JItemTotalCost")
			' Sub-items are chosen by type 'GroupSub' and the original group value @group read
			' from the header.
			newTable.AppendLine("				FROM         tblHistoryItem WHERE JItemGroupType = 'GroupSub' AND JItemGroup = @group")
			newTable.AppendLine("				--Delete group sub items that were inserted from the temp table")
			' This clears the rest of the group from the queue so that its 'GroupSub' rows are not
			' visited again by the inner loop.
			newTable.AppendLine("				Delete @i where JItemGroup = @group")
			newTable.AppendLine("			End")
			' Is Null is needed here, because comparing with = against NULL would never be true
			' for ungrouped items.
			newTable.AppendLine("			Else IF @groupType Is Null")
			newTable.AppendLine("			Begin")
			newTable.AppendLine("				--Insert history item record")
			newTable.AppendLine("				INSERT INTO tblHistoryItem")
			newTable.AppendLine("									  (Id, HistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemClass, JItemSite, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, JItemUDF5, JItemUDF6, ")
			newTable.AppendLine("									  JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, JItemGroupType, JItemGroup, JItemGroupPrint, JItemSortOrder, JItemCost, JItemTotalCost)")
			newTable.AppendLine("				SELECT     @newItemId, @HistoryId, JItemRef, JItemDesc, JItemQuantity, JItemRate, JItemAmount, JItemSalesTaxCode, JItemClass, JItemSite, JItemUDF1, JItemUDF2, JItemUDF3, JItemUDF4, JItemUDF5, JItemUDF6, ")
			newTable.AppendLine("									  JItemUDF7, JItemUDF8, JItemUDF9, JItemUDF10, JItemUDF11, JItemUDF12, JItemGroupType, JItemGroup, JItemGroupPrint, JItemSortOrder, JItemCost, JItemTotalCost")
			newTable.AppendLine("				FROM         tblHistoryItem WHERE Id = @itemId")
			newTable.AppendLine("			End")
			newTable.AppendLine("		End")
			newTable.AppendLine("		--Insert history asset usage records")
			' The remaining child tables are copied after the items, each re-keyed from the source
			' @ID to the new @HistoryId. Their own keys are not listed, so the table fills them
			' in.
			newTable.AppendLine("		INSERT INTO tblHistoryAssetUsage")
			newTable.AppendLine("							  (HistoryId, AssetName, ULocation, UNotes, UServiced, AUUDF1, AUUDF2, AUUDF3, AUUDF4, AUUDF5, AUUDF6, AUUDF7, AUUDF8, AUUDF9, AUUDF10, AUUDF11, AUUDF12)")
			newTable.AppendLine("		SELECT     @HistoryId, AssetName, ULocation, UNotes, UServiced, AUUDF1, AUUDF2, AUUDF3, AUUDF4, AUUDF5, AUUDF6, AUUDF7, AUUDF8, AUUDF9, AUUDF10, AUUDF11, AUUDF12")
			newTable.AppendLine("		FROM         tblHistoryAssetUsage WHERE HistoryId = @ID")
			newTable.AppendLine("		--Insert history assign records")
			newTable.AppendLine("		INSERT INTO tblHistoryAssigns")
			newTable.AppendLine("							  (HistoryId, SchedUser)")
			newTable.AppendLine("		SELECT     @HistoryId, SchedUser")
			newTable.AppendLine("		FROM         tblHistoryAssigns WHERE HistoryId = @ID")
			newTable.AppendLine("		--Insert history commission records")
			newTable.AppendLine("		INSERT INTO tblHistoryCommission")
			newTable.AppendLine("							  (HistoryId, CUser, CType, CComm, CTotal)")
			newTable.AppendLine("		SELECT     @HistoryId, CUser, CType, CComm, CTotal")
			newTable.AppendLine("		FROM         tblHistoryCommission WHERE HistoryId = @ID")
			newTable.AppendLine("	End")
			newTable.AppendLine("End")
		End If
		' When the version check fails, the builder is still empty, so an empty string is
		' returned.
		Return newTable.ToString
	End Function
End Class
