' Creates tblTimeTracking with a GUID key and a UserId column, converting rows from a source
' tblTimeTracking that names users by login initials and stores date and time apart.
' Select_Data_Sql shapes those rows into the five columns Get_Field_List maps one-to-one.
' Indexes_And_Foreign_Keys then indexes UserId and links it to tblUser.
Imports System.Text

Public Class tblTimeTracking
	Inherits TableBase

	Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
		MyBase.New("tblTimeTracking", pSource, pTarget)
	End Sub

	Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
		Dim sb As New StringBuilder
		Drop_Object()

		sb.AppendLine("SET ANSI_NULLS ON;")
		sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

		sb.AppendLine("CREATE TABLE [dbo].[tblTimeTracking](")
		sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblTimeTracking_Id] DEFAULT (newid()),")
		sb.AppendLine("    [UserId] [int] NOT NULL,")
		sb.AppendLine("    [Status] [nvarchar](50) NULL,")
		sb.AppendLine("    [StatusDescription] [nvarchar](255) NULL,")
		sb.AppendLine("    [CListID] [nvarchar](50) NULL,")
		sb.AppendLine("    [TrackingTimestamp] [DateTime] NOT NULL CONSTRAINT [DF_tblTimeTracking_TrackingTimestamp] DEFAULT (getdate()),")
		sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
		sb.AppendLine("    CONSTRAINT [PK_tblTimeTracking] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

		Return sb.ToString
	End Function

	Protected Overrides Function Select_Data_Sql() As String
		Dim sb As New StringBuilder

		' The source dialect's IsNull takes one argument and IIf picks a value. TTimeStart, or
		' TTimeEnd when the start is null, is added to TDate, so TDate at midnight plus a start of
		' 09:30 gives that date at 09:30.
		sb.AppendLine("SELECT u.UCounter AS UserId, t.TStatus AS Status, t.TDescription AS StatusDescription, t.TCListID AS CListID, [t].[TDate]+IIf(IsNull([t].[TTimeStart]),[t].[TTimeEnd],[t].[TTimeStart]) AS TrackingTimestamp")
		' The inner join drops entries whose TLogin matches no UInitial and repeats an entry once
		' per user sharing those initials.
		sb.AppendLine("FROM tblUser AS u INNER JOIN tblTimeTracking AS t ON u.UInitial = t.TLogin;")

		Return sb.ToString
	End Function

	Protected Overrides Function Get_Field_List() As Hashtable
		Dim f As New Hashtable

		f.Add("UserId", New TxField("UserId", "UserId"))
		f.Add("Status", New TxField("Status", "Status"))
		f.Add("StatusDescription", New TxField("StatusDescription", "StatusDescription"))
		f.Add("CListID", New TxField("CListID", "CListID"))
		f.Add("TrackingTimestamp", New TxField("TrackingTimestamp", "TrackingTimestamp"))

		Return f
	End Function

	Protected Overrides Function Indexes_And_Foreign_Keys() As String
		Dim sb As New StringBuilder

		sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblTimeTracking_UserId] ON [dbo].[tblTimeTracking] ([UserId] ASC) ON [PRIMARY];")
		' WITH CHECK validates the rows already copied, so every UserId must exist in
		' tblUser.UserId or adding the key fails.
		sb.AppendLine("ALTER TABLE [dbo].[tblTimeTracking]  WITH CHECK ADD  CONSTRAINT [FK_tblTimeTracking_tblUser] FOREIGN KEY([UserId])")
		sb.AppendLine("    REFERENCES [dbo].[tblUser]([UserId]);")
		sb.AppendLine("ALTER TABLE [dbo].[tblTimeTracking] CHECK CONSTRAINT [FK_tblTimeTracking_tblUser];")

		Return sb.ToString
	End Function

End Class
