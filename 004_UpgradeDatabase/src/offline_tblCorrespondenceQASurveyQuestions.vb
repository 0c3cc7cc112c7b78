' Builds the table script for offline_tblCorrespondenceQASurveyQuestions, which stores an offline
' user number, a row Id and an 8-byte row version per entry. The constructor sets IsNewTable, and
' Create_Table_Sql calls Drop_Object before assembling the statements it returns.
Imports SSSQL.Tables

Public Class offline_tblCorrespondenceQASurveyQuestions
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblCorrespondenceQASurveyQuestions", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblCorrespondenceQASurveyQuestions](")
    ' The generated key is a newid() GUID, so rows carry no natural key; the same Id may repeat
    ' for different offline users.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblCorrespondenceQASurveyQuestions_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL,")
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblCorrespondenceQASurveyQuestions] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    ' Indexes on each of the two lookup columns let queries filter by user or by Id without
    ' scanning the clustered key.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblCorrespondenceQASurveyQuestions_OfflineUserId] ON [dbo].[offline_tblCorrespondenceQASurveyQuestions] ([OfflineUserId] ASC) ON [PRIMARY];")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblCorrespondenceQASurveyQuestions_Id] ON [dbo].[offline_tblCorrespondenceQASurveyQuestions] ([Id] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
