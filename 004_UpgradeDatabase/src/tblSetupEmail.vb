''' <summary>
''' Generates the T-SQL for a table of SMTP and token settings and seeds it with a first row.
''' Create_Table_Sql calls Drop_Object and then returns the CREATE TABLE text. Insert_Initial_Data
''' runs its insert on m_Target, so the table must already exist there.
''' </summary>
Public Class tblSetupEmail
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblSetupEmail", pSource, pTarget)
		IsNewTable = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

		Dim lTb As New Text.StringBuilder
		Drop_Object()
		lTb.AppendLine("SET ANSI_NULLS ON; ")
		lTb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
		lTb.AppendLine("CREATE TABLE [dbo].[tblSetupEmail]( ")
		lTb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmail_Id]  DEFAULT (newid()), ")
		lTb.AppendLine("[SMTPEnabled] [bit] NOT NULL, ")
		lTb.AppendLine("[SMTPHost] [nvarchar](MAX) NULL, ")
		lTb.AppendLine("[SMTPPort] [int] NOT NULL, ")
		lTb.AppendLine("[SMTPUserName] [nvarchar](255) NULL, ")
		lTb.AppendLine("[SMTPPassword] [nvarchar](255) NULL, ")
		lTb.AppendLine("[UseSMTPForTxtMsg] [bit] NOT NULL CONSTRAINT [DF_tblSetupEmail_UseSMTPForTxtMsg] DEFAULT ((0)), ")
		lTb.AppendLine("[ConnectionEncryption] [nvarchar](15) NULL, ")
		lTb.AppendLine("[RefreshToken] [nvarchar](4000) NULL, ")
		lTb.AppendLine("[AuthenticationType] [nvarchar](15) NULL, ")
		lTb.AppendLine("TokenCache varbinary(max) NULL, ")
		lTb.AppendLine("TokenCacheDate datetime NULL, ")
		lTb.AppendLine("TokenCacheId nvarchar(4000) NULL, ")
		lTb.AppendLine("[RowVer] [timestamp] NOT NULL ")
		lTb.AppendLine("CONSTRAINT [PK_tblSetupEmail] PRIMARY KEY CLUSTERED ")
		lTb.AppendLine("( [Id] ASC ) ")
		lTb.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
		lTb.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

		Return lTb.ToString
	End Function

	Public Overrides Sub Insert_Initial_Data()
		Dim lSQL As New Text.StringBuilder

		' SMTPEnabled and SMTPPort are NOT NULL with no default, so the insert must supply them.
		' Id gets newid(), UseSMTPForTxtMsg gets 0, RowVer is filled by the server, and every
		' other column is left NULL.
		lSQL.AppendLine("insert into tblSetupEmail (SMTPEnabled, SMTPPort) ")
		lSQL.AppendLine("values (0, 0)")

		m_Target.Execute_Sql(lSQL.ToString)

	End Sub
End Class
