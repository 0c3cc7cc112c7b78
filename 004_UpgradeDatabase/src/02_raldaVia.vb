''' <summary>
''' Produces CREATE TABLE scripts for two tables, each class marked with IsNewTable and calling
''' Drop_Object before building its text. The handset table is keyed by HandsetNumber, and the jobs
''' table carries one row per scheduled job with send and removal tracking columns. The second class
''' names two stored procedures in DependentProcs.
''' </summary>
Public Class raldaVia_Handsets
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("raldaVia_Handsets", pSource, pTarget)
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sql.AppendLine("CREATE TABLE [dbo].[raldaVia_Handsets](")
        sql.AppendLine("    [HandsetNumber] [nvarchar](255) NOT NULL,")
        sql.AppendLine("    UFullName nvarchar(255) NULL,")
        ' Rows inserted without a timestamp get the server time through this named default.
        sql.AppendLine("    [RecordTimestamp] [datetime] NOT NULL CONSTRAINT [DF_raldaVia_Handsets_RecordTimestamp] DEFAULT (getdate()),")
        ' The clustered primary key makes HandsetNumber unique, so inserting a duplicate number
        ' fails.
        sql.AppendLine("    CONSTRAINT [PK_raldaVia_Handsets] PRIMARY KEY CLUSTERED ([HandsetNumber] ASC)) ON [PRIMARY];")

        Return sql.ToString
    End Function
End Class

''' <summary>
''' Builds the jobs table. Each row holds a customer's schedule, address and value, plus the
''' timestamps and flags that track sending and removal.
''' </summary>
Public Class raldaVia_Jobs
    Inherits Updates.TableBase
    Public Sub New(ByRef pSource As SSSQL.Database, ByRef pTarget As SSSQL.Database)
        MyBase.New("raldaVia_Jobs", pSource, pTarget)
        ' Both procedures are registered as dependents of this table.
        DependentProcs.Add("uspiFleetJobsNew")
        DependentProcs.Add("uspiFleetJobsToRemove")
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New Text.StringBuilder

        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sql.AppendLine("CREATE TABLE [dbo].[raldaVia_Jobs](")
        ' Id defaults to NEWID(), so inserts may omit it. It is also the clustered primary key.
        sql.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_raldaVia_Jobs_Id] DEFAULT (newid()),")
        sql.AppendLine("[CustomerId] [uniqueidentifier] NOT NULL,")
        sql.AppendLine("[ParentId] [uniqueidentifier] NULL,")
        sql.AppendLine("[HandsetNumber] [nvarchar](255) NOT NULL,")
        sql.AppendLine("[SchedDate] [datetime] NOT NULL,")
        sql.AppendLine("[SchedStart] [smallint] NOT NULL,")
        sql.AppendLine("[CJobTypeRef] [nvarchar](255) NOT NULL,")
        sql.AppendLine("[CSAddr1] [nvarchar](255) NOT NULL,")
        sql.AppendLine("[CSAddr2] [nvarchar](255) NOT NULL,")
        sql.AppendLine("[CSAddr3] [nvarchar](255) NOT NULL,")
        sql.AppendLine("[CSCity] [nvarchar](255) NOT NULL,")
        sql.AppendLine("[CSState] [nvarchar](255) NOT NULL,")
        sql.AppendLine("[CSPostalCode] [nvarchar](50) NOT NULL,")
        sql.AppendLine("[TotalValue] [decimal](18, 4) NOT NULL,")
        sql.AppendLine("[SchedEnd] [smallint] NULL,")
        sql.AppendLine("[CPriceLevel] [nvarchar](50) NULL,")
        sql.AppendLine("[CreateID] [uniqueidentifier] NULL,")
        sql.AppendLine("[CreateTable] [nvarchar](50) NULL,")
        sql.AppendLine("[JobInstructions] [nvarchar](1000) NOT NULL,")
        sql.AppendLine("[RecordTimestamp] [datetime] NOT NULL CONSTRAINT [DF_raldaVia_Jobs_RecordTimestamp] DEFAULT (getdate()),")
        sql.AppendLine("[SentTimestamp] [datetime] NULL,")
        sql.AppendLine("[SentRemovedTimestamp] [datetime] NULL,")
        sql.AppendLine("JobExceptionId uniqueidentifier NULL,")
        ' ToBeRemoved defaults to 0 through a named constraint, so new rows start as not marked
        ' for removal.
        sql.AppendLine("[ToBeRemoved] [tinyint] NOT NULL CONSTRAINT [DF_raldaVia_Jobs_ToBeRemoved] DEFAULT (0),")
        sql.AppendLine("ForceResend bit NULL,")
        sql.AppendLine("CustomDateId uniqueidentifier NULL,")
        sql.AppendLine("CONSTRAINT [PK_raldaVia_Jobs] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")

        Return sql.ToString
    End Function
End Class
