''' <summary>
''' Creates a new table, flagged through IsNewTable, that links contracts to customers. Each row is
''' keyed by a uniqueidentifier and holds an included visit count, an overage amount per visit and
''' an optional line item text, with an index on each link column.
''' </summary>
Public Class tblContractJob
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblContractJob", pSource, pTarget)

        '--- Adjust the various flags so that this table is created and treated correctly.
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblContractJob](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContractJob_Id]  DEFAULT (newid()),")
        ' ContractId and CustomerId are NOT NULL without defaults, so inserts must supply both;
        ' only indexes are declared on them, not foreign keys.
        sb.AppendLine("    [ContractId] [uniqueidentifier] NOT NULL,")
        sb.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
        ' VisitsIncluded is a smallint, so it holds -32768 to 32767, and it defaults to -1 when
        ' left out.
        sb.AppendLine("    [VisitsIncluded] [smallint] NOT NULL CONSTRAINT [DF_tblContractJob_VisitsIncluded]  DEFAULT ((-1)),")
        sb.AppendLine("    [OverageAmountPerVisit] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractJob_OverageAmountPerVisit]  DEFAULT ((0)),")
        sb.AppendLine("    [QBLineItem] [nvarchar](50) NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblContractJob] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractJob_ContractId] ON [dbo].[tblContractJob] ([ContractId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractJob_CustomerId] ON [dbo].[tblContractJob] ([CustomerId] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function
End Class
