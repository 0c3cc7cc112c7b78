' Returns the CREATE script for offline_tblEquipment: offline user number, equipment row Id and an
' 8-byte row version. Drop_Object is called before the SQL is assembled.
Imports SSSQL.Tables

Public Class offline_tblEquipment
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblEquipment", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblEquipment](")
    ' PK is filled by newid() when omitted, so callers only need to supply OfflineUserId, Id and
    ' RowVer.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblEquipment_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblEquipment] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    ' Set after the table definition, this option leaves the columns above unaffected.
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblEquipment_OfflineUserId] ON [dbo].[offline_tblEquipment] ([OfflineUserId] ASC) ON [PRIMARY];")
    ' Id is indexed for lookups but may repeat across users.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblEquipment_Id] ON [dbo].[offline_tblEquipment] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
