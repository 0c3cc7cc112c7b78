' Creates the offline_tblIPMIntegration table script: offline user number, integration row Id and
' 8-byte row version per row. Drop_Object runs first, and the returned SQL is executed by the
' caller.
Imports SSSQL.Tables

Public Class offline_tblIPMIntegration
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblIPMIntegration", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    ' Set ahead of CREATE TABLE so that both settings apply while the table is created.
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblIPMIntegration](")
    ' PK defaults to newid(), so inserts may leave it out; it is the only unique column.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblIPMIntegration_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    ' RowVer has no default value, so every insert must include it.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblIPMIntegration] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblIPMIntegration_OfflineUserId] ON [dbo].[offline_tblIPMIntegration] ([OfflineUserId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblIPMIntegration_Id] ON [dbo].[offline_tblIPMIntegration] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
