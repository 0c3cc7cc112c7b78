' Declares a new list table, flagged IsNewTable, keyed by a generated GUID and registered with two
' dependent triggers. It supplies only the constructor and the create script.
Imports SharedFunctions

Public Class tblQBLists
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQBLists", pSource, pTarget)

        DependentTriggers.Add("trigger1_tblQBLists_raldaVia")
        DependentTriggers.Add("trigger2_tblQBLists_raldaVia")
        IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblQBLists](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblQBLists_Id]  DEFAULT (newid()),")
        sb.AppendLine("    [QBName] [nvarchar](255) NOT NULL,")
        sb.AppendLine("    [QBListID] [nvarchar](50) NOT NULL,")
        sb.AppendLine("    [QBParentId] [nvarchar](50) NOT NULL,")
        ' IsActive defaults to -1 and ListType to 0, and ListType gets its own nonclustered index.
        sb.AppendLine("    [IsActive] [smallint] NOT NULL CONSTRAINT [DF_tblQBLists_IsActive]  DEFAULT ((-1)),")
        sb.AppendLine("    [ListType] [smallint] NOT NULL CONSTRAINT [DF_tblQBLists_QBType]  DEFAULT ((0)),")
        sb.AppendLine("    [AccountType] [nvarchar](255) NULL,")
        sb.AppendLine("    [OtherData] [nvarchar](50) NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblQBLists] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblQBLists_ListType] ON [dbo].[tblQBLists] ([ListType] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function
End Class
