' Emits the script for a table that attaches job terms to a contract history row for one customer,
' including a per-visit overage amount. Drop_Object runs first. The table and its two lookup
' indexes follow in one string. There are no foreign keys, so ContractHistoryId and CustomerId are
' not checked against other tables.
Imports MiroRia
Imports System.Text

Public Class tblContractHistoryJob

    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblContractHistoryJob", pSource, pTarget)
        Me.IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim lsb As New StringBuilder()
        Me.Drop_Object()

        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE [dbo].[tblContractHistoryJob](")
        lsb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContractHistoryJob_Id]  DEFAULT (newid()),")
        lsb.AppendLine("    [ContractHistoryId] [uniqueidentifier] NOT NULL,")
        lsb.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
        ' VisitsIncluded defaults to -1, not 0, when an insert leaves it out. As a smallint, it is
        ' limited to the range -32768 through 32767.
        lsb.AppendLine("    [VisitsIncluded] [smallint] NOT NULL CONSTRAINT [DF_tblContractHistoryJob_VisitsIncluded]  DEFAULT ((-1)),")
        lsb.AppendLine("    [OverageAmountPerVisit] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractHistoryJob_OverageAmountPerVisit]  DEFAULT ((0)),")
        lsb.AppendLine("    [QBLineItem] [nvarchar](50) NULL,")
        lsb.AppendLine("    CONSTRAINT [PK_tblContractHistoryJob] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistoryJob_ContractHistoryId] ON [dbo].[tblContractHistoryJob] ([ContractHistoryId] ASC) ON [PRIMARY];")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistoryJob_CustomerId] ON [dbo].[tblContractHistoryJob] ([CustomerId] ASC) ON [PRIMARY];")

        Return lsb.ToString()

    End Function

End Class
