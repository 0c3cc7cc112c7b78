' Returns the CREATE script for offline_tblJobAssigns: offline user number, job assignment Id and
' 8-byte row version. Drop_Object runs before the SQL is assembled.
Imports SSSQL.Tables

Public Class offline_tblJobAssigns
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblJobAssigns", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblJobAssigns](")
    ' newid() fills PK when an insert omits it, leaving OfflineUserId, Id and RowVer for the
    ' caller.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblJobAssigns_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    ' binary(8) NOT NULL with no default, so an insert without it fails.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblJobAssigns] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    ' Supports finding every row held for one offline user.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblJobAssigns_OfflineUserId] ON [dbo].[offline_tblJobAssigns] ([OfflineUserId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblJobAssigns_Id] ON [dbo].[offline_tblJobAssigns] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
