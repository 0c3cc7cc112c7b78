''' <summary>
''' Creates a new table of per-contract item rows, flagged through IsNewTable. Each row is keyed by
''' a uniqueidentifier, holds an included unit count and an overage price per unit, and is indexed
''' by contract and by item reference.
''' </summary>
Public Class tblContractItemUsage
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblContractItemUsage", pSource, pTarget)

        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblContractItemUsage](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContractItemUsage_Id]  DEFAULT (newid()),")
        ' ContractId and JItemRef have no defaults, so every insert must supply both.
        sb.AppendLine("    [ContractId] [uniqueidentifier] NOT NULL,")
        sb.AppendLine("    [JItemRef] [nvarchar](255) NOT NULL,")
        ' UnitsIncluded is a float and defaults to -1, not 0, when no value is given.
        sb.AppendLine("    [UnitsIncluded] [float] NOT NULL CONSTRAINT [DF_tblContractItemUsage_UnitsIncluded]  DEFAULT ((-1)),")
        ' decimal(18, 4) keeps four places after the point, so 2.5 is stored as 2.5000.
        sb.AppendLine("    [OveragePricePerUnit] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractItemUsage_OveragePricePerUnit]  DEFAULT ((0)),")
        sb.AppendLine("    CONSTRAINT [PK_tblContractItemUsage] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractItemUsage_ContractId] ON [dbo].[tblContractItemUsage] ([ContractId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractItemUsage_JItemRef] ON [dbo].[tblContractItemUsage] ([JItemRef] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function
End Class
