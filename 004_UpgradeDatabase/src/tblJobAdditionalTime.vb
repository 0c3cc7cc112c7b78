''' <summary>
''' Generates the T-SQL that creates a table of additional time entries keyed by a GUID, and a
''' second script that indexes its CustomerId column and links it to tblCustomer. The constructor
''' passes the table name and both databases to TableBase and sets IsNewTable. Create_Table_Sql
''' calls Drop_Object and then returns the CREATE TABLE text. Indexes_And_Foreign_Keys returns
''' separate text whose index and foreign key name the table that the first script creates.
''' </summary>
Public Class tblJobAdditionalTime
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblJobAdditionalTime", pSource, pTarget)
		IsNewTable = True
	End Sub

	Protected Overrides Function Indexes_And_Foreign_Keys() As String

		Dim lRet As Text.StringBuilder = New Text.StringBuilder

		' The index is dropped when it already exists and is then created again, so this script
		' can run against a database that already has it.
		lRet.AppendLine("if exists(Select * from sysindexes where name ='IX_tblJobAdditionalTime_CustomerId')")
		lRet.AppendLine("begin")
		lRet.AppendLine("	DROP INDEX IX_tblJobAdditionalTime_CustomerId ON dbo.tblJobAdditionalTime")
		lRet.AppendLine("end;")

		lRet.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobAdditionalTime_CustomerId] ON [dbo].[tblJobAdditionalTime] ([CustomerId] ASC) ON [PRIMARY];")

		' CustomerId is nullable, so rows with no customer satisfy this key. WITH CHECK validates
		' existing rows when the constraint is added, and the CHECK CONSTRAINT that follows leaves
		' the constraint enabled.
		lRet.AppendLine("ALTER TABLE [dbo].[tblJobAdditionalTime] WITH CHECK ADD CONSTRAINT [FK_tblJobAdditionalTime_tblCustomer] FOREIGN KEY([CustomerId])")
		lRet.AppendLine("    REFERENCES [dbo].[tblCustomer]([CustomerId]);")
		lRet.AppendLine("ALTER TABLE [dbo].[tblJobAdditionalTime] CHECK CONSTRAINT [FK_tblJobAdditionalTime_tblCustomer];")

		Return lRet.ToString

	End Function

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim lSql As System.Text.StringBuilder = New System.Text.StringBuilder()
		Drop_Object()
		lSql.AppendLine("SET ANSI_NULLS ON; ")
		lSql.AppendLine("SET QUOTED_IDENTIFIER ON; ")
		lSql.AppendLine("CREATE TABLE [dbo].[tblJobAdditionalTime]( ")
		lSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblJobAdditionalTime_Id]  DEFAULT (newid()), ")
		lSql.AppendLine("    [CustomerId] [uniqueidentifier] NULL, ")
		lSql.AppendLine("    [AddTmDate] [datetime] NOT NULL CONSTRAINT [DF_tblJobAdditionalTime_AddTmDate] DEFAULT (getdate()), ")
		lSql.AppendLine("    [AddTmStart] [datetime] NULL, ")
		lSql.AppendLine("    [AddTmEnd] [datetime] NULL, ")
		lSql.AppendLine("    [AddTmMins] [smallint] NOT NULL CONSTRAINT [DF_tblJobAdditionalTime_AddTmMins] DEFAULT ((0)), ")
		lSql.AppendLine("    [CustomUserId] [int] NOT NULL, ")
		lSql.AppendLine("    [AddTmPayrollItem] [nvarchar](255) NULL, ")
		lSql.AppendLine("    [AddTmServiceItem] [nvarchar](255) NULL, ")
		lSql.AppendLine("    [AddTmType] [nvarchar](50) NOT NULL, ")
		lSql.AppendLine("    [AddTmDesc] [nvarchar](255) NULL, ")
		lSql.AppendLine("    [TimePosted] [smallint] NOT NULL CONSTRAINT [DF_tblJobAdditionalTime_TimePosted] DEFAULT ((0)), ")
		' RowVer is a timestamp column that the server fills on every insert and update, so
		' inserts must leave it out.
		lSql.AppendLine("    [RowVer] [timestamp] NOT NULL, ")
		lSql.AppendLine("CONSTRAINT [PK_tblJobAdditionalTime] PRIMARY KEY CLUSTERED ")
		lSql.AppendLine("    ( [Id] ASC ) ")
		lSql.AppendLine("    WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
		lSql.AppendLine("    ON [PRIMARY] ) ON [PRIMARY]; ")
		Return lSql.ToString
	End Function

End Class
