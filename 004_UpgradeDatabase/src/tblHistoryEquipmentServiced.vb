' Has the same shape as tblEquipmentServiced but links to a history row through HistoryId instead
' of to a customer. Create_Table_Sql emits HistoryId and EquipmentId as nullable columns.
' Indexes_And_Foreign_Keys then makes both NOT NULL, indexes them and links them to tblHistory and
' tblEquipment. Both referenced tables must exist, and every existing row must hold valid ids,
' when that script runs.
Imports MiroRia
Imports ObraVan
Imports System.Text

Public Class tblHistoryEquipmentServiced
    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblHistoryEquipmentServiced", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Me.Drop_Object()
        Dim lsb As New StringBuilder()
        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE [dbo].[tblHistoryEquipmentServiced](")
        lsb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblHistoryEquipmentServiced_Id] DEFAULT (newid()),")
        lsb.AppendLine("    [HistoryId] [uniqueidentifier] NULL,")
        lsb.AppendLine("    [EquipmentId] [uniqueidentifier] NULL,")
        lsb.AppendLine("    [Note] [nvarchar](max) NULL,")

        ' Produces the same twelve columns, SEUDF1 to SEUDF12, with the same type as
        ' tblEquipmentServiced, so the two tables share these names one for one.
        For i As Integer = 1 To 12
            lsb.AppendLine("    [SEUDF" + i.ToString() + "] [nvarchar](255) NULL,")
        Next

        lsb.AppendLine("    [CreateDateTime] [datetime] NOT NULL CONSTRAINT [DF_tblHistoryEquipmentServiced_CreateDateTime] DEFAULT (getdate()),")
        lsb.AppendLine("    [CreateUser] [nvarchar](255) NULL,")
        lsb.AppendLine("    [RowVer] [timestamp] NOT NULL,")

        lsb.AppendLine("    CONSTRAINT [PK_tblHistoryEquipmentServiced] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        Return lsb.ToString()
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim lsb As New StringBuilder()

        ' The column is altered to NOT NULL before the index is built, because SQL Server refuses
        ' to alter an indexed column. Any row with a NULL HistoryId makes this statement fail.
        lsb.AppendLine("ALTER TABLE tblHistoryEquipmentServiced ALTER COLUMN HistoryId [uniqueidentifier] NOT NULL;")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryEquipmentServiced_HistoryId] ON [dbo].[tblHistoryEquipmentServiced] ([HistoryId] Asc) ON [PRIMARY];")
        lsb.AppendLine("ALTER TABLE tblHistoryEquipmentServiced ALTER COLUMN EquipmentId [uniqueidentifier] NOT NULL;")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistoryEquipmentServiced_EquipmentId] ON [dbo].[tblHistoryEquipmentServiced] ([EquipmentId] Asc) ON [PRIMARY];")
        ' The key points at tblHistory.HistoryId, not at an Id column. WITH CHECK fails if any
        ' existing HistoryId is missing from that table.
        lsb.AppendLine("ALTER TABLE [dbo].[tblHistoryEquipmentServiced] WITH CHECK ADD CONSTRAINT [FK_tblHistoryEquipmentServiced_tblHistory] FOREIGN KEY([HistoryId])")
        lsb.AppendLine("REFERENCES [dbo].[tblHistory]([HistoryId]);")

        lsb.AppendLine("ALTER TABLE [dbo].[tblHistoryEquipmentServiced] CHECK CONSTRAINT [FK_tblHistoryEquipmentServiced_tblHistory];")
        ' This key has no ON DELETE CASCADE, so deleting a tblEquipment row that is still
        ' referenced here is refused. By contrast, tblEquipmentServiced rows are deleted together
        ' with their equipment.
        lsb.AppendLine("ALTER TABLE [dbo].[tblHistoryEquipmentServiced] WITH CHECK ADD CONSTRAINT [FK_tblHistoryEquipmentServiced_tblEquipment] FOREIGN KEY([EquipmentId])")
        lsb.AppendLine("REFERENCES [dbo].[tblEquipment]([Id]);")
        lsb.AppendLine("ALTER TABLE [dbo].[tblHistoryEquipmentServiced] CHECK CONSTRAINT [FK_tblHistoryEquipmentServiced_tblEquipment];")

        Return lsb.ToString()
    End Function

End Class
