' Creates offline_tblJobCommission, pairing an offline user number with a commission row Id and an
' 8-byte version. The constructor marks the table new, and Create_Table_Sql calls Drop_Object
' before building the returned statements.
Imports SSSQL.Tables

Public Class offline_tblJobCommission
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblJobCommission", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblJobCommission](")
    ' The clustered key is a random newid() GUID, so Id may repeat for different offline users.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblJobCommission_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    ' RowVer must be supplied on insert because there is no default.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblJobCommission] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblJobCommission_OfflineUserId] ON [dbo].[offline_tblJobCommission] ([OfflineUserId] ASC) ON [PRIMARY];")
    ' Not unique; it only speeds lookups by Id.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblJobCommission_Id] ON [dbo].[offline_tblJobCommission] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
