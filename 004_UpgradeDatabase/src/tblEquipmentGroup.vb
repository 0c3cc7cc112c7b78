' Builds the SQL Server script for the equipment group table in two parts. Create_Table_Sql calls
' Drop_Object and returns the CREATE TABLE statement. The Indexes_And_Foreign_Keys override
' returns a separate script that makes CustomerId NOT NULL, adds a plain index and a unique index,
' and links CustomerId to tblCustomer. The base class calls that override, so the key rules arrive
' after the table itself exists.
Imports System.Text

Public Class tblEquipmentGroup
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblEquipmentGroup", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Drop_Object()

        Dim sb As New Text.StringBuilder

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblEquipmentGroup](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblEquipmentGroup_Id] DEFAULT (newid()),")
        ' CustomerId is nullable here and becomes NOT NULL only in Indexes_And_Foreign_Keys, so at
        ' creation the column can hold rows without a customer.
        sb.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [ParentId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [GroupName] [nvarchar](255) NOT NULL,")
        sb.AppendLine("    [IsActive] [smallint] NOT NULL CONSTRAINT [DF_tblEquipmentGroup_IsActive] DEFAULT ((0)),")
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblEquipmentGroup] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        Return sb.ToString

    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sb As New Text.StringBuilder


        ' The ALTER fails if any row still has a NULL CustomerId when it runs, and none of the
        ' later statements in this script depend on it succeeding except through that column.
        sb.AppendLine("ALTER TABLE tblEquipmentGroup ALTER COLUMN CustomerId [uniqueidentifier] NOT NULL;")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipmentGroup_CustomerId] ON [dbo].[tblEquipmentGroup] ([CustomerId] Asc) ON [PRIMARY];")
        ' SQL Server counts NULLs as equal in a unique index, so for the same customer two
        ' top-level groups (ParentId NULL) that are both named "Pumps" are rejected, as are two
        ' children of one parent with the same name.
        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblEquipmentGroup_CustomerId_ParentId_GroupName] ON [dbo].[tblEquipmentGroup] ([CustomerId] Asc, [ParentId] ASC, [GroupName] ASC) ON [PRIMARY];")
        sb.AppendLine("ALTER TABLE [dbo].[tblEquipmentGroup] WITH CHECK ADD CONSTRAINT [FK_tblEquipmentGroup_tblCustomer] FOREIGN KEY([CustomerId])")
        sb.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblEquipmentGroup] CHECK CONSTRAINT [FK_tblEquipmentGroup_tblCustomer];")
        Return sb.ToString

    End Function
End Class
