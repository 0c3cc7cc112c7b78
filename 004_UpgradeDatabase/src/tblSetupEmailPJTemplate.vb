''' <summary>
''' Produces the scripts for tblSetupEmailPJTemplate, a table of named message templates keyed by a
''' generated uniqueidentifier. The constructor sets IsNewTable. Create_Table_Sql calls Drop_Object
''' and returns the CREATE TABLE text. Indexes_And_Foreign_Keys returns a separate script that
''' enforces unique TemplateName values.
''' </summary>
Public Class tblSetupEmailPJTemplate
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblSetupEmailPJTemplate", pSource, pTarget)
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON; ")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        sb.AppendLine("CREATE TABLE [dbo].[tblSetupEmailPJTemplate]( ")
        sb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailPJTemplate_Id]  DEFAULT (newid()), ")
        sb.AppendLine("[TemplateName] [nvarchar](255) NOT NULL, ")
        sb.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
        sb.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
        sb.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
        sb.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")
        sb.AppendLine("[RowVer] [timestamp] NOT NULL ")

        sb.AppendLine("CONSTRAINT [PK_tblSetupEmailPJTemplate] PRIMARY KEY CLUSTERED ")
        sb.AppendLine("( [Id] ASC ) ")
        sb.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
        sb.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' If an index with this name is found in sysindexes, the script drops it before recreating it,
    ''' so the script can be run again on a database that already has it; the lookup matches on the
    ''' index name alone.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sb As New System.Text.StringBuilder

        sb.AppendLine("if exists(Select * from sysindexes where name ='IX_tblSetupEmailPJTemplate_TemplateName')")
        sb.AppendLine("begin")
        sb.AppendLine("DROP INDEX IX_tblSetupEmailPJTemplate_TemplateName ON dbo.tblSetupEmailPJTemplate")
        sb.AppendLine("end;")
        ' Because the index is unique, inserting or updating a row to an existing TemplateName
        ' fails.
        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupEmailPJTemplate_TemplateName] ON [dbo].[tblSetupEmailPJTemplate] ([TemplateName] Asc) ON [PRIMARY];")
        Return sb.ToString()
    End Function


End Class
