' Produces the CREATE script for offline_tblCorrespondence, recording per offline user which
' correspondence Id is held and at which 8-byte version. Drop_Object is called first, and the SQL
' is returned for the caller to run.
Imports SSSQL.Tables

Public Class offline_tblCorrespondence
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblCorrespondence", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    ' Both options are set before CREATE TABLE so they are in effect when the table is created.
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblCorrespondence](")
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblCorrespondence_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    ' binary(8) with NOT NULL and no default means an insert that leaves out RowVer fails.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblCorrespondence] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblCorrespondence_OfflineUserId] ON [dbo].[offline_tblCorrespondence] ([OfflineUserId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblCorrespondence_Id] ON [dbo].[offline_tblCorrespondence] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
