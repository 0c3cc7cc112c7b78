' Produces the creation script for offline_tblHistoryItem, storing per offline user a history item
' Id and its 8-byte row version. Drop_Object is called before the statements are appended and
' returned.
Imports SSSQL.Tables

Public Class offline_tblHistoryItem
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblHistoryItem", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblHistoryItem](")
    ' The key is a generated GUID, so OfflineUserId together with Id is not enforced as unique.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblHistoryItem_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    ' NOT NULL without a default, so each insert must carry the 8 bytes.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblHistoryItem] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    ' Lets rows for one offline user be found without a full scan.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblHistoryItem_OfflineUserId] ON [dbo].[offline_tblHistoryItem] ([OfflineUserId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblHistoryItem_Id] ON [dbo].[offline_tblHistoryItem] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
