' Builds the creation script for offline_tblAssetUsage, which pairs an offline user number with a
' row Id and an 8-byte row version. Drop_Object is called before the script is assembled, and the
' returned text is left for the caller to execute.
Imports SSSQL.Tables

Public Class offline_tblAssetUsage
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblAssetUsage", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblAssetUsage](")
    ' The surrogate key defaults to newid(), so inserts may omit it, and Id has no unique
    ' constraint, so it can repeat across offline users.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblAssetUsage_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    ' RowVer has no default, so every insert must supply a value.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblAssetUsage] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblAssetUsage_OfflineUserId] ON [dbo].[offline_tblAssetUsage] ([OfflineUserId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblAssetUsage_Id] ON [dbo].[offline_tblAssetUsage] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
