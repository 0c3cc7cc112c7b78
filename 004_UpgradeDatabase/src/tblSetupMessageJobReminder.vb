' Creates tblSetupMessageJobReminder. Create_Table_Sql calls Drop_Object and returns the table
' script, and Indexes_And_Foreign_Keys returns a separate script that drops and recreates a unique
' index on JobTypeRef. The second script references the table, so it is meant to run after the
' first.
Option Explicit On
Option Strict On

Public Class tblSetupMessageJobReminder
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupMessageJobReminder", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON; ")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON; ")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupMessageJobReminder]( ")
    Str.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupMessageJobReminder_Id]  DEFAULT (newid()), ")
    ' JobTypeRef defaults to the empty string rather than NULL. Combined with the unique index,
    ' this means only one row can be inserted without a JobTypeRef; a second such insert fails on
    ' the duplicate empty value.
    Str.AppendLine("[JobTypeRef] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblSetupMessageJobReminder_JobTypeRef]  DEFAULT (''), ")
    Str.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[AutoSend] [smallint] NOT NULL CONSTRAINT [DF_tblSetupMessageJobReminder_AutoSend] DEFAULT ((0)),")
    ' DaysBeforeAutoSend is a tinyint, so it can hold 0 to 255 and starts at 1. AutoSend starts at
    ' 0.
    Str.AppendLine("[DaysBeforeAutoSend] [tinyint] NOT NULL CONSTRAINT [DF_tblSetupMessageJobReminder_DaysBeforeAutoSend] DEFAULT ((1)),")
    Str.AppendLine("[RowVer] [timestamp] NOT NULL ")
    Str.AppendLine("CONSTRAINT [PK_tblSetupMessageJobReminder] PRIMARY KEY CLUSTERED ")
    Str.AppendLine("( [Id] ASC ) ")
    Str.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
    Str.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

    Return Str.ToString
  End Function
  Protected Overrides Function Indexes_And_Foreign_Keys() As String
    Dim Str As New System.Text.StringBuilder

    ' Looks the index up by name in sysindexes so the DROP runs only when the index is present.
    ' The script can then be executed repeatedly without the following CREATE failing on an
    ' existing index.
    Str.AppendLine("if exists(Select * from sysindexes where name ='IX_tblSetupMessageJobReminder_JobTypeRef')")
    Str.AppendLine("begin")
    Str.AppendLine("DROP INDEX IX_tblSetupMessageJobReminder_JobTypeRef ON dbo.tblSetupMessageJobReminder")
    Str.AppendLine("end;")

    Str.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupMessageJobReminder_JobTypeRef] ON [dbo].[tblSetupMessageJobReminder] ([JobTypeRef] Asc) ON [PRIMARY];")

    Return Str.ToString
  End Function

End Class
