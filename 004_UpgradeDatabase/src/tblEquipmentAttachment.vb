' Builds the SQL Server script that creates the equipment attachment table: a GUID key, a type
' code, description and file name columns, a row version, an index on EquipmentId and a cascading
' foreign key to tblEquipment. The constructor passes the table name and both Database objects to
' TableBase. Create_Table_Sql calls the inherited Drop_Object first and then returns every
' statement as one string.
Imports System.Text

Public Class tblEquipmentAttachment
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblEquipmentAttachment", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        ' Drop_Object is called every time the script is requested, before any statement is added
        ' to the builder.
        Drop_Object()

        Dim sb As New Text.StringBuilder

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblEquipmentAttachment](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblEquipmentAttachment_Id] DEFAULT (newid()),")
        sb.AppendLine("    [EquipmentId] [uniqueidentifier] NOT NULL,")
        sb.AppendLine("    [Type] [smallint] NOT NULL CONSTRAINT [DF_tblEquipmentAttachment_Type] DEFAULT ((0)),")
        sb.AppendLine("    [Description] [nvarchar](255) NULL,")
        sb.AppendLine("    [FileName] [nvarchar](255) NULL,")
        ' A timestamp column is a rowversion that SQL Server fills and changes on each insert and
        ' update, so callers never supply it.
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblEquipmentAttachment] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipmentAttachment_EquipmentId] ON [dbo].[tblEquipmentAttachment] ([EquipmentId] Asc) ON [PRIMARY];")
        ' ON DELETE CASCADE means that deleting one tblEquipment row also deletes all of its
        ' attachment rows, so no attachment is left with an EquipmentId that matches no equipment.
        sb.AppendLine("ALTER TABLE [dbo].[tblEquipmentAttachment] WITH CHECK ADD CONSTRAINT [FK_tblEquipmentAttachment_EquipmentId] FOREIGN KEY([EquipmentId]) REFERENCES [dbo].[tblEquipment] ([Id]) ON DELETE CASCADE;")
        sb.AppendLine("ALTER TABLE [dbo].[tblEquipmentAttachment] CHECK CONSTRAINT [FK_tblEquipmentAttachment_EquipmentId];")

        Return sb.ToString

    End Function

End Class
