''' <summary>
''' Produces the script that recreates tblSetupSchedulerColor, which maps a ColorType and ColorKey
''' pair to an integer ColorValue. Create_Table_Sql calls Drop_Object and ignores pCheckVerision. It
''' returns the table and its unique index in one script, rather than returning the index from
''' Indexes_And_Foreign_Keys.
''' </summary>
Public Class tblSetupSchedulerColor
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblSetupSchedulerColor", pSource, pTarget)
        Me.IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder
        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblSetupSchedulerColor](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupSchedulerColor_Id]  DEFAULT (newid()),")
        sb.AppendLine("    [ColorType] [smallint] NOT NULL,")
        sb.AppendLine("    [ColorKey] [nvarchar](255) NOT NULL,")
        sb.AppendLine("    [ColorValue] [int] NOT NULL,")
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblSetupSchedulerColor] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        ' The unique index allows one row per ColorType and ColorKey pair, so a duplicate pair is
        ' rejected.
        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupSchedulerColor] ON [dbo].[tblSetupSchedulerColor] ([ColorType] Asc, [ColorKey] Asc) ON [PRIMARY];")
        Return sb.ToString()
    End Function


End Class
