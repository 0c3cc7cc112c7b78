''' <summary>
''' Generates a new table of numbered URL slots, unique by Num, and seeds it with slots 1 through 8
''' whose Name and Url start null.
''' </summary>
Public Class tblSetupUrls
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblSetupUrls", pSource, pTarget)
        IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim result As New Text.StringBuilder

        Drop_Object()
        result.AppendLine("SET ANSI_NULLS ON;")
        result.AppendLine("SET QUOTED_IDENTIFIER ON;")

        result.AppendLine("CREATE TABLE [dbo].[tblSetupUrls](")
        result.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupUrls_Id]  DEFAULT (newid()),")
        result.AppendLine("    [Num] [int] NOT NULL,")
        result.AppendLine("    [Name] [nvarchar](50) NULL,")
        result.AppendLine("    [Url] [nvarchar](max) NULL,")
        ' timestamp here is SQL Server's rowversion, changed automatically on every insert or
        ' update of the row.
        result.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        result.AppendLine("    CONSTRAINT [PK_tblSetupUrls] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' Because of the unique index, running the seed inserts a second time fails on the first
        ' duplicate Num.
        result.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupUrls_Num] ON [dbo].[tblSetupUrls] ([Num] Asc) ON [PRIMARY];")

        Return result.ToString
    End Function
    Public Overrides Sub Insert_Initial_Data()
        Dim result As New Text.StringBuilder
        For i As Integer = 1 To 8
            result.AppendLine("insert into tblSetupUrls (Num)")
            result.AppendLine("values (" & i & ")")
            m_Target.Execute_Sql(result.ToString)
            ' Clearing the builder keeps each Execute_Sql call to a single insert; without it the
            ' second call would resend Num 1 and break the unique index.
            result.Remove(0, result.Length)
        Next
    End Sub
End Class
