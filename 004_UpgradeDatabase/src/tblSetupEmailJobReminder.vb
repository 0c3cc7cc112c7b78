''' <summary>
''' Defines a new table, tblSetupEmailJobReminder, holding one email reminder setup per JobTypeRef.
''' The constructor marks it as new, and Create_Table_Sql calls Drop_Object and then returns the
''' CREATE TABLE script. Indexes_And_Foreign_Keys returns the script for a unique index on
''' JobTypeRef.
''' </summary>
Public Class tblSetupEmailJobReminder
  Inherits TableBase

  Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
    MyBase.New("tblSetupEmailJobReminder", pSource, pTarget)
    IsNewTable = True
  End Sub

  ''' <summary>
  ''' pCheckVerision is ignored, so the script is built whatever version is passed.
  ''' </summary>
  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    '*****************************************************
    Drop_Object()
    '*****************************************************
    sb.AppendLine("SET ANSI_NULLS ON; ")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
    sb.AppendLine("CREATE TABLE [dbo].[tblSetupEmailJobReminder]( ")
    sb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailJobReminder_Id]  DEFAULT (newid()), ")
    ' JobTypeRef defaults to an empty string. Because of the unique index, only one row can keep
    ' that default.
    sb.AppendLine("[JobTypeRef] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblSetupEmailJobReminder_JobTypeRef]  DEFAULT (''), ")
    sb.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
    sb.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
    sb.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
    sb.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")
    sb.AppendLine("[AutoSend] [smallint] NOT NULL CONSTRAINT [DF_tblSetupEmailJobReminder_AutoSend] DEFAULT ((0)),")
    ' tinyint limits DaysBeforeAutoSend to the range 0 to 255.
    sb.AppendLine("[DaysBeforeAutoSend] [tinyint] NOT NULL CONSTRAINT [DF_tblSetupEmailJobReminder_DaysBeforeAutoSend] DEFAULT ((1)),")
    sb.AppendLine("[RowVer] [timestamp] NOT NULL ")
    sb.AppendLine("CONSTRAINT [PK_tblSetupEmailJobReminder] PRIMARY KEY CLUSTERED ")
    sb.AppendLine("( [Id] ASC ) ")
    sb.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
    sb.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")
    '*****************************************************
    Return sb.ToString
  End Function

  Protected Overrides Function Indexes_And_Foreign_Keys() As String
    Dim sb As New System.Text.StringBuilder

    ' The script drops any index with this name before creating it, so it can be run again. The
    ' lookup matches on the name alone, not on the table.
    sb.AppendLine("if exists(Select * from sysindexes where name ='IX_tblSetupEmailJobReminder_JobTypeRef')")
    sb.AppendLine("begin")
    sb.AppendLine("DROP INDEX IX_tblSetupEmailJobReminder_JobTypeRef ON dbo.tblSetupEmailJobReminder")
    sb.AppendLine("end;")

    ' If the table already holds duplicate JobTypeRef values, this CREATE UNIQUE INDEX fails.
    sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupEmailJobReminder_JobTypeRef] ON [dbo].[tblSetupEmailJobReminder] ([JobTypeRef] Asc) ON [PRIMARY];")

    Return sb.ToString
  End Function
End Class
