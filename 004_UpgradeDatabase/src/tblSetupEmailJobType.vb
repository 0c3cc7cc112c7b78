' Defines the tblSetupEmailJobType table, which holds one message template (sender, subject, body,
' signature logo) per job type reference. Create_Table_Sql ignores the check version. It always
' drops the object and returns the CREATE TABLE script, with a GUID key and a timestamp RowVer.
' Indexes_And_Foreign_Keys then adds a unique index on JobTypeRef, so each job type can have only
' one row.
Imports System.Text
Imports SSDB

Public Class tblSetupEmailJobType

    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("tblSetupEmailJobType", pSource, pTarget)

        IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON; ")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        sb.AppendLine("CREATE TABLE [dbo].[tblSetupEmailJobType]( ")
        sb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailJobType_Id]  DEFAULT (newid()), ")
        ' JobTypeRef is NOT NULL and has a default. Because of the unique index, only one row may
        ' hold the default value.
        sb.AppendLine("[JobTypeRef] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblSetupEmailJobType_JobTypeRef]  DEFAULT (''), ")
        sb.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
        sb.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
        sb.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")

        sb.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")

        sb.AppendLine("[RowVer] [timestamp] NOT NULL ")
        sb.AppendLine("CONSTRAINT [PK_tblSetupEmailJobType] PRIMARY KEY CLUSTERED ")
        sb.AppendLine("( [Id] ASC ) ")
        sb.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
        sb.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

        Return sb.ToString

    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String

        Dim sb As New StringBuilder

        ' The index is dropped by name if it already exists, so the script can be run again
        ' without failing on CREATE INDEX. The sysindexes lookup matches that name on any table.
        sb.AppendLine("if exists(Select * from sysindexes where name ='IX_tblSetupEmailJobType_JobTypeRef')")
        sb.AppendLine("begin")
        sb.AppendLine("DROP INDEX IX_tblSetupEmailJobType_JobTypeRef ON dbo.tblSetupEmailJobType")
        sb.AppendLine("end;")
        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupEmailJobType_JobTypeRef] ON [dbo].[tblSetupEmailJobType] ([JobTypeRef] Asc) ON [PRIMARY];")

        Return sb.ToString

    End Function

End Class
