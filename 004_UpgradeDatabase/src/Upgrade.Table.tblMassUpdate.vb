' Builds the SQL Server script that creates tblMassUpdates: a GUID key, an integer user id, a
' time, a rolled-back flag and a row version. The key, the time and the flag get their defaults
' from three ALTER statements that come after the CREATE. Drop_Object is called before any text is
' built, so it runs when the script is asked for, not when the script runs.
Imports MiroRia
Imports ObraVan
Imports SSSettings

Public Class tblMassUpdates
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblMassUpdates",
                   pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        Drop_Object()
        bSql.AppendLine("SET ANSI_NULLS ON;")
        bSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        bSql.AppendLine("CREATE TABLE [dbo].[tblMassUpdates](")
        bSql.AppendLine("[Id] [uniqueidentifier] NOT NULL,")
        ' MUserId has no default, so every insert must supply it.
        bSql.AppendLine("[MUserId] INTEGER NOT NULL,")
        bSql.AppendLine("[MTimestamp] [datetime] NOT NULL,")
        bSql.AppendLine("[RolledBack] [bit] NOT NULL,")
        ' A timestamp column is SQL Server's rowversion: the server sets it on each insert and
        ' changes it on each update, and an insert may not give it a value.
        bSql.AppendLine("[RowVer] [timestamp] NOT NULL,")
        bSql.AppendLine("CONSTRAINT [PK_tblMassUpdates] PRIMARY KEY CLUSTERED ")
        bSql.AppendLine("([Id] ASC) WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]) ON [PRIMARY];")
        ' Once these defaults exist, an insert that gives only MUserId gets a new GUID, the
        ' current server time and RolledBack = 0.
        bSql.AppendLine("ALTER TABLE [dbo].[tblMassUpdates] ADD CONSTRAINT [DF_tblMassUpdates_Id] DEFAULT (newid()) FOR [Id];")
        bSql.AppendLine("ALTER TABLE [dbo].[tblMassUpdates] ADD CONSTRAINT [DF_tblMassUpdates_Timestamp] DEFAULT (getdate()) FOR [MTimestamp];")
        bSql.AppendLine("ALTER TABLE [dbo].[tblMassUpdates] ADD CONSTRAINT [DF_tblMassUpdates_RolledBack] DEFAULT ((0)) FOR [RolledBack];")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
