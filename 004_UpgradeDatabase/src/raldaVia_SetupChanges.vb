' Creates raldaVia_SetupChanges, which stores one timestamp per integer change type, and fills it
' with change types 1 through 99 once the table exists.
Imports SSSQL.Tables

Public Class raldaVia_SetupChanges
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("raldaVia_SetupChanges", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[raldaVia_SetupChanges](")
    sb.AppendLine("    [ChangeType] [int] NOT NULL CONSTRAINT [DF_raldaViaSetupChanges_ChangeType] DEFAULT ((0)),")
    sb.AppendLine("    [ChangeTimestamp] [datetime] NOT NULL CONSTRAINT [DF_raldaViaSetupChanges_ChangeTimestamp] DEFAULT (getdate()),")
    ' ChangeType is the clustered primary key, so each type can appear only once, and repeating
    ' the seeding loop on an already filled table would fail on a duplicate key.
    sb.AppendLine("    CONSTRAINT [PK_raldaViaSetupChanges] PRIMARY KEY CLUSTERED ([ChangeType] ASC)) ON [PRIMARY];")
    Return sb.ToString()
  End Function

  Protected Overrides Function Indexes_And_Foreign_Keys() As String
    Dim sSql As String
    ' This runs 99 separate inserts, one per type, and each row's ChangeTimestamp takes getdate()
    ' at insert time. The method returns an empty string because the work is done here.
    For idx As Integer = 1 To 99
      sSql = "insert into raldaVia_SetupChanges (ChangeType) values (" & idx & ");"
      m_Target.Execute_Sql(sSql)
    Next
    Return String.Empty
  End Function
End Class
