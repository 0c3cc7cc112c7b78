' Generates the script for a link table that pairs a contract history id with an equipment id,
' giving each pair its own GUID key. Drop_Object is called first. The table and two lookup indexes
' are then returned as one semicolon-separated string. No foreign keys are declared, so neither id
' is checked against another table.
Imports MiroRia
Imports System.Text

Public Class tblContractHistoryEquipment

    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblContractHistoryEquipment", pSource, pTarget)

        Me.IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim lsb As New StringBuilder()
        Me.Drop_Object()

        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE [dbo].[tblContractHistoryEquipment](")
        lsb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContractHistoryEquipment_Id]  DEFAULT (newid()),")
        lsb.AppendLine("    [ContractHistoryId] [uniqueidentifier] NOT NULL,")
        lsb.AppendLine("    [EquipmentId] [uniqueidentifier] NOT NULL,")
        lsb.AppendLine("    CONSTRAINT [PK_tblContractHistoryEquipment] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        ' This index is named for ContractId but its key is ContractHistoryId. Anything that looks
        ' the index up must use the name exactly as written.
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistoryEquipment_ContractId] ON [dbo].[tblContractHistoryEquipment] ([ContractHistoryId] ASC) ON [PRIMARY];")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractHistoryEquipment_EquipmentId] ON [dbo].[tblContractHistoryEquipment] ([EquipmentId] ASC) ON [PRIMARY];")

        Return lsb.ToString()

    End Function

End Class
