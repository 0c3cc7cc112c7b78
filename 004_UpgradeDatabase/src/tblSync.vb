' Creates the empty tblSync table, keyed by a GUID. SyncDateTime defaults to getdate() and
' SyncResult to 0, so an insert needs to supply only UserId.
Imports System.Text

Public Class tblSync
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblSync", pSource, pTarget)
		IsNewTable = True
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New StringBuilder
		Drop_Object()

		sb.AppendLine("SET ANSI_NULLS ON;")
		sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

		sb.AppendLine("CREATE TABLE [dbo].[tblSync](")
		' newid() fills the key on insert, so no identity column is needed.
		sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSync_Id] DEFAULT (newid()),")
		sb.AppendLine("    [UserId] [int] NOT NULL,")
		sb.AppendLine("    [SyncDateTime] [datetime] NOT NULL CONSTRAINT [DF_tblSync_SyncDateTime]DEFAULT (getdate()),")
		sb.AppendLine("    [SyncResult] [tinyint] NOT NULL CONSTRAINT [DF_tblSync_SyncResult] DEFAULT ((0)),")
		sb.AppendLine("    CONSTRAINT [PK_tblSync] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

		Return sb.ToString
	End Function

End Class
