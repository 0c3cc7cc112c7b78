' Builds the T-SQL script that creates the offline_Attachments table, which links an offline user
' number and a customer to an attachment's file name, size and modification date. The constructor
' passes the table name and both databases to the base class. Create_Table_Sql returns the script
' for the caller to run.
Imports SSSQL.Tables

Public Class offline_Attachments
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_Attachments", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    ' Drop_Object runs as soon as this method is called, before any SQL text is built, rather than
    ' as part of the returned script.
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_Attachments](")
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_Attachments_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
    sb.AppendLine("    [AttachmentId] [uniqueidentifier] NOT NULL,")
    sb.AppendLine("    [XFileName] [nvarchar](255) NOT NULL,")
    ' Rows inserted without a size or a date get 0 and 1900-01-01 here instead of failing the NOT
    ' NULL rule.
    sb.AppendLine("    [FileSize] [bigint] NOT NULL CONSTRAINT [DF_offline_Attachments_FileSize] DEFAULT ((0)),")
    sb.AppendLine("    [FileModDate] [datetime] NOT NULL CONSTRAINT [DF_offline_Attachments_FileModDate] DEFAULT ('1900-01-01'),")
    sb.AppendLine("    CONSTRAINT [PK_offline_Attachments] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    ' Because this comes after CREATE TABLE, it does not change how the columns above were
    ' created; it only affects later statements in the same session.
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_Attachments_OfflineUserId] ON [dbo].[offline_Attachments] ([OfflineUserId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_Attachments_CustomerId] ON [dbo].[offline_Attachments] ([CustomerId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_Attachments_AttachmentId] ON [dbo].[offline_Attachments] ([AttachmentId] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
