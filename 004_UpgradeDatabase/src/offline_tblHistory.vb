' Builds offline_tblHistory, mapping an offline user number to a HistoryId with an 8-byte version
' stamp. The constructor flags the table as new, and Drop_Object runs before the CREATE text is
' generated.
Imports SSSQL.Tables

Public Class offline_tblHistory
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblHistory", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblHistory](")
    ' A newid() default on the clustered key means no two inserts collide even when the same user
    ' and HistoryId are stored twice.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblHistory_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [HistoryId] [uniqueidentifier] NOT NULL,")
    ' No default, so RowVer must be given on every insert.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblHistory] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblHistory_OfflineUserId] ON [dbo].[offline_tblHistory] ([OfflineUserId] ASC) ON [PRIMARY];")
    ' Nonclustered and not unique, so this index only speeds lookups.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblHistory_HistoryId] ON [dbo].[offline_tblHistory] ([HistoryId] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
