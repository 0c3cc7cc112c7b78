' Returns the script that creates offline_tblAssets, one row per offline user and asset with an
' 8-byte row version. The table is marked new in the constructor, and Drop_Object is called before
' the CREATE text is built.
Imports SSSQL.Tables

Public Class offline_tblAssets
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblAssets", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblAssets](")
    ' PK is the only unique column, so the same AssetId may be stored for several offline users.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblAssets_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [AssetId] [uniqueidentifier] NOT NULL,")
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblAssets] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    ' The two nonclustered indexes serve lookups by user number or by asset independently; neither
    ' enforces uniqueness.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblAssets_OfflineUserId] ON [dbo].[offline_tblAssets] ([OfflineUserId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblAssets_AssetId] ON [dbo].[offline_tblAssets] ([AssetId] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
