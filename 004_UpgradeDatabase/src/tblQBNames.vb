''' <summary>
''' Describes the tblQBNames table to the upgrade: the constructor passes the table name and both
''' databases to the base class and marks the table new. Create_Table_Sql drops any existing copy
''' and then builds the CREATE TABLE script. Indexes_And_Foreign_Keys returns the index script
''' separately, so the index is not part of the table script.
''' </summary>
Public Class tblQBNames
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQBNames", pSource, pTarget)
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim strSql As New System.Text.StringBuilder

        ' Drop it because it is a new table in this version. It may exist from some testing.
        Me.Drop_Object()

        ' Both SET options come before CREATE TABLE, so the table is created with ANSI_NULLS and
        ' QUOTED_IDENTIFIER on.
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblQBNames](")
        ' Inserts may omit Id, which then comes from newid(); it is also the clustered primary
        ' key.
        strSql.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblQBNames_Id]  DEFAULT (newid()),")
        strSql.AppendLine("    [QBName] [nvarchar](255) NOT NULL,")
        strSql.AppendLine("    [QBListID] [nvarchar](50) NOT NULL,")
        ' NameType is 0 when an insert leaves it out.
        strSql.AppendLine("    [NameType] [tinyint] NOT NULL CONSTRAINT [DF_tblQBNames_NameType]  DEFAULT ((0)),")
        strSql.AppendLine("    TSheetId int null,")
        strSql.AppendLine("    TSheetDate datetime null,")
        strSql.AppendLine("    CONSTRAINT [PK_tblQBNames] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")

        Return strSql.ToString

    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim strSql As New System.Text.StringBuilder

        ' QBListID is indexed but not unique, so repeated list IDs are accepted.
        strSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBNamess_QBListID] ON [dbo].[tblQBNames] ([QBListID] ASC) ON [PRIMARY];")

        Indexes_And_Foreign_Keys = strSql.ToString
    End Function

End Class
