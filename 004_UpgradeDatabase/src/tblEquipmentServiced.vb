' Builds the scripts for a service record table keyed by customer and equipment, with a note and
' twelve generated text columns. Create_Table_Sql creates CustomerId and EquipmentId as nullable,
' unindexed columns. Indexes_And_Foreign_Keys then makes them NOT NULL, indexes them and adds
' foreign keys to tblCustomer and tblEquipment. Existing rows must therefore hold valid, non-NULL
' ids before that second script runs.
Imports MiroRia
Imports ObraVan
Imports System.Text

Public Class tblEquipmentServiced
    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblEquipmentServiced", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Me.Drop_Object()
        Dim lsb As New StringBuilder()
        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE [dbo].[tblEquipmentServiced](")
        lsb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblEquipmentServiced_Id] DEFAULT (newid()),")
        lsb.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        lsb.AppendLine("    [EquipmentId] [uniqueidentifier] NULL,")
        lsb.AppendLine("    [Note] [nvarchar](max) NULL,")

        ' This loop emits SEUDF1 through SEUDF12. For example, i = 3 yields "[SEUDF3]
        ' [nvarchar](255) NULL,", and the trailing comma is valid because more columns follow.
        For i As Integer = 1 To 12
            lsb.AppendLine("    [SEUDF" + i.ToString() + "] [nvarchar](255) NULL,")
        Next

        lsb.AppendLine("    [CreateDateTime] [datetime] NOT NULL CONSTRAINT [DF_tblEquipmentServiced_CreateDateTime] DEFAULT (getdate()),")
        lsb.AppendLine("    [CreateUser] [nvarchar](255) NULL,")
        lsb.AppendLine("    [RowVer] [timestamp] NOT NULL,")

        lsb.AppendLine("    CONSTRAINT [PK_tblEquipmentServiced] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        Return lsb.ToString()
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim lsb As New StringBuilder()
        ' Each ALTER COLUMN comes before the index on that column, because SQL Server will not
        ' alter a column that an index depends on. The ALTER fails if any existing row holds NULL
        ' in that column.
        lsb.AppendLine("ALTER TABLE tblEquipmentServiced ALTER COLUMN CustomerId [uniqueidentifier] NOT NULL;")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipmentServiced_CustomerId] ON [dbo].[tblEquipmentServiced] ([CustomerId] Asc) ON [PRIMARY];")
        lsb.AppendLine("ALTER TABLE tblEquipmentServiced ALTER COLUMN EquipmentId [uniqueidentifier] NOT NULL;")
        lsb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipmentServiced_EquipmentId] ON [dbo].[tblEquipmentServiced] ([EquipmentId] Asc) ON [PRIMARY];")
        ' WITH CHECK fails if any row's CustomerId has no match in tblCustomer.CustomerId.
        lsb.AppendLine("ALTER TABLE [dbo].[tblEquipmentServiced] WITH CHECK ADD CONSTRAINT [FK_tblEquipmentServiced_tblCustomer] FOREIGN KEY([CustomerId])")
        lsb.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        lsb.AppendLine("ALTER TABLE [dbo].[tblEquipmentServiced] CHECK CONSTRAINT [FK_tblEquipmentServiced_tblCustomer];")
        ' ON DELETE CASCADE removes service rows when their equipment row is deleted. The customer
        ' key has no cascade, so deleting a customer that still has rows here is refused.
        lsb.AppendLine("ALTER TABLE [dbo].[tblEquipmentServiced] WITH CHECK ADD CONSTRAINT [FK_tblEquipmentServiced_tblEquipment] FOREIGN KEY([EquipmentId]) REFERENCES [dbo].[tblEquipment]([Id]) ON DELETE CASCADE;")
        lsb.AppendLine("ALTER TABLE [dbo].[tblEquipmentServiced] CHECK CONSTRAINT [FK_tblEquipmentServiced_tblEquipment];")
        Return lsb.ToString()
    End Function

End Class
