''' <summary>
''' tblContractEquipment is a 'join' table.
''' </summary>
Public Class tblContractEquipment
    Inherits TableBase

    ''' <summary>
    ''' Apart from this constructor, the class overrides only Create_Table_Sql.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblContractEquipment", pSource, pTarget)

        '--- Adjust the various flags so that this table is created and treated correctly.
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblContractEquipment](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContractEquipment_Id]  DEFAULT (newid()),")
        ' Both link columns are NOT NULL with no default, so each row must name one contract and
        ' one equipment item; nothing here stops the same pair from appearing twice.
        sb.AppendLine("    [ContractId] [uniqueidentifier] NOT NULL,")
        sb.AppendLine("    [EquipmentId] [uniqueidentifier] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblContractEquipment] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' Each link column has its own index, so lookups can start from either side of the link.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractEquipment_ContractId] ON [dbo].[tblContractEquipment] ([ContractId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractEquipment_EquipmentId] ON [dbo].[tblContractEquipment] ([EquipmentId] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function
End Class
