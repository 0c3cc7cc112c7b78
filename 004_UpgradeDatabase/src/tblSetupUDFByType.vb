''' <summary>
''' Builds the SQL that recreates tblSetupUDFByType. The table has a GUID key, a type reference, a
''' tab label, and twelve each of UDF name, required-flag and format columns. Create_Table_Sql calls
''' Drop_Object and then returns the CREATE TABLE text. Indexes_And_Foreign_Keys returns a second
''' script: it makes TypeId NOT NULL, indexes it and links it to tblSetupEquipmentType.
''' </summary>
Public Class tblSetupUDFByType
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' GetCurrentMethod.DeclaringType.Name evaluates to "tblSetupUDFByType", so the base class
        ' receives the class name itself, and renaming the class renames the object it manages.
        MyBase.New(System.Reflection.MethodInfo.GetCurrentMethod.DeclaringType.Name, pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sbSql As New System.Text.StringBuilder

        Drop_Object()

        sbSql.AppendLine("SET ANSI_NULLS ON;")
        sbSql.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sbSql.AppendLine("CREATE TABLE [dbo].[tblSetupUDFByType](")
        sbSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupUDFByType_Id] DEFAULT (newid()),")
        sbSql.AppendLine("    [TypeId] [uniqueidentifier] NULL,")
        sbSql.AppendLine("    [UDFTab] [nvarchar](50) NULL,")

        ' Each pass emits one column, so i = 3 gives "[UDF3] [nvarchar](50) NULL,"; every line
        ' ends in a comma because the PRIMARY KEY clause always follows the last loop.
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [UDF" & i.ToString & "] [nvarchar](50) NULL,")
        Next
        For i As Integer = 1 To 12
            ' The loop index is also built into the default constraint name, e.g.
            ' DF_tblSetupUDFByType_ReqUDF12, keeping all twelve constraint names distinct.
            sbSql.AppendLine("    [ReqUDF" & i.ToString & "] [smallint] NOT NULL CONSTRAINT [DF_tblSetupUDFByType_ReqUDF" & i.ToString & "] DEFAULT ((0)),")
        Next
        For i As Integer = 1 To 12
            sbSql.AppendLine("    [UDFFormatType" & i.ToString & "] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetupUDFByType_UDFFormatType" & i.ToString & "] DEFAULT ('Text'),")
        Next

        sbSql.AppendLine("    CONSTRAINT [PK_tblSetupUDFByType] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        Return sbSql.ToString()
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String

        ' Need these in a post script so tblSetupEquipmentType below has been created

        Dim sbSql As New System.Text.StringBuilder

        ' TypeId is created nullable and tightened only here, so this ALTER fails if any existing
        ' row still has a NULL TypeId.
        sbSql.AppendLine("alter table tblSetupUDFByType alter column TypeId [uniqueidentifier] NOT NULL;")

        sbSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblSetupUDFByType_TypeId] ON [dbo].[tblSetupUDFByType] ([TypeId] ASC) ON [PRIMARY];")
        ' WITH CHECK validates existing rows against tblSetupEquipmentType.Id when the key is
        ' added, and the CHECK CONSTRAINT that follows leaves the key enabled.
        sbSql.AppendLine("ALTER TABLE [dbo].[tblSetupUDFByType]  WITH CHECK ADD  CONSTRAINT [FK_tblSetupUDFByType_tblSetupEquipmentType] FOREIGN KEY([TypeId])")
        sbSql.AppendLine("REFERENCES [dbo].[tblSetupEquipmentType]([Id]);")
        sbSql.AppendLine("ALTER TABLE [dbo].[tblSetupUDFByType] CHECK CONSTRAINT [FK_tblSetupUDFByType_tblSetupEquipmentType];")

        Return sbSql.ToString()

    End Function

End Class
