' Builds the script for tblMessageMedia, whose rows belong to a tblMessage row. Unlike the QB
' tables, this table's unique index and foreign key are in the same script as the CREATE, not in a
' separate Indexes_And_Foreign_Keys override. Drop_Object is called before the text is built.
Imports SSSettings
Imports ObraVan

Public Class tblMessageMedia
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblMessageMedia",
                   pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        Drop_Object()
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("SET ANSI_NULLS ON;")
        bSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        bSql.AppendLine("CREATE TABLE dbo.tblMessageMedia(")
        bSql.AppendLine("Id uniqueidentifier not null,")
        bSql.AppendLine("MessageId uniqueidentifier not null,")
        ' Sid and ParentSid are char(34), which has a fixed length, so a shorter value is padded
        ' with spaces to 34 characters.
        bSql.AppendLine("Sid char(34) not null,")
        bSql.AppendLine("ParentSid char(34) not null,")
        bSql.AppendLine("ContentType varchar(255) null,")
        bSql.AppendLine("FileName nvarchar(255) null,")
        bSql.AppendLine("CONSTRAINT PK_tblMessageMedia PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX IX_tblMessageMedia_Sid ON dbo.tblMessageMedia (Sid ASC) ON [PRIMARY];")
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("ALTER TABLE dbo.tblMessageMedia WITH CHECK ADD CONSTRAINT FK_tblMessageMedia_tblMessage FOREIGN KEY(MessageId)")
        bSql.AppendLine("REFERENCES dbo.tblMessage (Id)")
        ' When a tblMessage row is deleted, its media rows are deleted too.
        bSql.AppendLine("ON DELETE CASCADE")
        bSql.AppendLine("ALTER TABLE dbo.tblMessageMedia CHECK CONSTRAINT FK_tblMessageMedia_tblMessage")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
