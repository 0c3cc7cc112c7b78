''' <summary>
''' Generates the T-SQL for tblPJItemPreReq, whose rows link an item (ItemId) to another item it
''' refers to (RItemId), both rows of tblPJItem, plus a script that adds the two foreign keys. The
''' constructor adds the names of procedures to DependentProcs. Create_Table_Sql calls Drop_Object
''' and then returns the CREATE TABLE text.
''' </summary>
Public Class tblPJItemPreReq
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblPJItemPreReq", pSource, pTarget)
		DependentProcs.Add("uspPJGetCollection")
		DependentProcs.Add("uspPJCopyCollection")
		DependentProcs.Add("uspPJReqDelete")
		DependentProcs.Add("uspPJReqInsertUpdate")
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lSql As New Text.StringBuilder

		Drop_Object()
		lSql.AppendLine("SET ANSI_NULLS ON; ")
		lSql.AppendLine("SET QUOTED_IDENTIFIER ON; ")
		lSql.AppendLine("CREATE TABLE [dbo].[tblPJItemPreReq]( ")
		lSql.AppendLine("[ItemId] [uniqueidentifier] NOT NULL, ")
		lSql.AppendLine("[RItemId] [uniqueidentifier] NOT NULL, ")
		lSql.AppendLine("[RSort] [smallint] NOT NULL CONSTRAINT [DF_tblPJItemPreReq_RSort] DEFAULT ((0)), ")
		lSql.AppendLine("[ROperator] [tinyint] NOT NULL CONSTRAINT [DF_tblPJItemPreReq_ROperator] DEFAULT ((0)), ")
		lSql.AppendLine("[RNot] [bit] NOT NULL CONSTRAINT [DF_tblPJItemPreReq_RNot] DEFAULT ((0)), ")
		lSql.AppendLine("[RValue] [nvarchar](255) NULL, ")
		lSql.AppendLine("[RowVer] [timestamp] NOT NULL, ")
		' The key is the pair (ItemId, RItemId), so one item holds at most one row per referenced
		' item, and uspPJReqDelete removes a row by that pair.
		lSql.AppendLine("CONSTRAINT [PK_tblPJItemPreReq] PRIMARY KEY CLUSTERED ")
		lSql.AppendLine("( [ItemId] ASC, [RItemId] ASC ) ")
		lSql.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
		lSql.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

		Return lSql.ToString

	End Function

	Protected Overrides Function Indexes_And_Foreign_Keys() As String
		Dim lIndx As New Text.StringBuilder

		' Neither key cascades, so rows here must be removed before the tblPJItem rows they name.
		' The delete trigger on tblPJItem does that for both ItemId and RItemId.
		lIndx.AppendLine("ALTER TABLE [dbo].[tblPJItemPreReq] WITH CHECK ADD CONSTRAINT [FK_tblPJItemPreReq_tblPJItem_ItemId] FOREIGN KEY([ItemId]) ")
		lIndx.AppendLine("REFERENCES [dbo].[tblPJItem] ([Id]); ")
		lIndx.AppendLine("ALTER TABLE [dbo].[tblPJItemPreReq] CHECK CONSTRAINT [FK_tblPJItemPreReq_tblPJItem_ItemId]; ")
		lIndx.AppendLine("ALTER TABLE [dbo].[tblPJItemPreReq] WITH CHECK ADD CONSTRAINT [FK_tblPJItemPreReq_tblPJItem_RItemId] FOREIGN KEY([RItemId]) ")
		lIndx.AppendLine("REFERENCES [dbo].[tblPJItem]([Id]); ")
		lIndx.AppendLine("ALTER TABLE [dbo].[tblPJItemPreReq] CHECK CONSTRAINT [FK_tblPJItemPreReq_tblPJItem_RItemId]; ")

		Return lIndx.ToString

	End Function

End Class
