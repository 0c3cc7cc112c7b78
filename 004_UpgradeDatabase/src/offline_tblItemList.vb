' Builds offline_tblItemList, which records per offline user an item list Id and its 8-byte row
' version. The table is flagged new, and Drop_Object is called before the script text is built.
Imports SSSQL.Tables

Public Class offline_tblItemList
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblItemList", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblItemList](")
    ' A generated GUID key means the same item list Id may be stored for many offline users.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblItemList_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    ' Inserts must provide RowVer, as no default is defined.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblItemList] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblItemList_OfflineUserId] ON [dbo].[offline_tblItemList] ([OfflineUserId] ASC) ON [PRIMARY];")
    ' Neither index is unique; each only supports lookups on its single column.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblItemList_Id] ON [dbo].[offline_tblItemList] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
