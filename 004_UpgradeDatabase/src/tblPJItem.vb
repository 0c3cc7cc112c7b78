''' <summary>
''' Generates the T-SQL for tblPJItem, a tree of items in which ParentId points at another row's Id,
''' and a script that indexes ParentId and adds the self-referencing foreign key. The constructor
''' adds the names of a delete trigger and several procedures to DependentTriggers and
''' DependentProcs. Create_Table_Sql calls Drop_Object and then returns the CREATE TABLE text.
''' </summary>
Public Class tblPJItem
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblPJItem", pSource, pTarget)
		DependentTriggers.Add("trgtblPJItem_Delete")
		DependentProcs.Add("uspPJGetCollection")
		DependentProcs.Add("uspPJCopyCollection")
		DependentProcs.Add("uspPJDelete")
		DependentProcs.Add("uspPJRefresh")
		DependentProcs.Add("uspPJInsertUpdate")
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lSql As New Text.StringBuilder

		Drop_Object()
		lSql.AppendLine("SET ANSI_NULLS ON; ")
		lSql.AppendLine("SET QUOTED_IDENTIFIER ON; ")
		lSql.AppendLine("CREATE TABLE [dbo].[tblPJItem]( ")
		' Rows whose ParentId is NULL are roots, and uspPJGetProjectList selects exactly those.
		' The recursive queries in the trigger and the procedures walk down from an item by
		' matching ParentId to the Id of rows already found.
		lSql.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPJItem_Id]  DEFAULT (newid()), ")
		lSql.AppendLine("[ParentId] [uniqueidentifier] NULL, ")
		lSql.AppendLine("[IType] [tinyint] NOT NULL CONSTRAINT [DF_tblPJItem_IType] DEFAULT ((0)), ")
		lSql.AppendLine("[ILabel] [nvarchar](255) NULL, ")
		lSql.AppendLine("[IValue] [nvarchar](max) NULL, ")
		lSql.AppendLine("[ISort] [smallint] NOT NULL CONSTRAINT [DF_tblPJItem_ISort] DEFAULT ((0)), ")
		lSql.AppendLine("[IEnabled] [bit] NOT NULL CONSTRAINT [DF_tblPJItem_IEnabled] DEFAULT ((1)), ")
		lSql.AppendLine("[IReqOr] [bit] NOT NULL CONSTRAINT [DF_tblPJItem_IReqOr] DEFAULT ((0)), ")
		lSql.AppendLine("[RowVer] [timestamp] NOT NULL, ")
		lSql.AppendLine("[IExtraInfo] [nvarchar](max) NULL, ")
		lSql.AppendLine("CONSTRAINT [PK_tblPJItem] PRIMARY KEY CLUSTERED ")
		lSql.AppendLine("( [Id] ASC ) ")
		lSql.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
		lSql.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

		Return lSql.ToString

	End Function

	Protected Overrides Function Indexes_And_Foreign_Keys() As String
		Dim lIndx As New Text.StringBuilder

		lIndx.AppendLine("if exists(Select * from sysindexes where name ='IX_tblPJItem_ParentId') ")
		lIndx.AppendLine("begin ")
		lIndx.AppendLine("DROP INDEX IX_tblPJItem_ParentId ON dbo.tblPJItem ")
		lIndx.AppendLine("end; ")

		' Those recursive joins on a.ParentId = b.Id look up children by ParentId, which this
		' index serves. The index is dropped first when it exists, so the script can run again.
		lIndx.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPJItem_ParentId] ON [dbo].[tblPJItem] ([ParentId] Asc) ON [PRIMARY]; ")
		lIndx.AppendLine("ALTER TABLE [dbo].[tblPJItem] WITH CHECK ADD CONSTRAINT [FK_tblPJItem_tblPJItem_ParentId] FOREIGN KEY([ParentId]) ")
		lIndx.AppendLine("REFERENCES [dbo].[tblPJItem] ([Id]); ")
		lIndx.AppendLine("ALTER TABLE [dbo].[tblPJItem] CHECK CONSTRAINT [FK_tblPJItem_tblPJItem_ParentId]; ")

		Return lIndx.ToString

	End Function

End Class
