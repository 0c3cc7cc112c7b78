' Builds the CREATE script for tblQboKeys: one row per QboEMailId, holding access keys, a realm
' id, a creation date and optional reconnect and result fields. There is no index or foreign key
' script, and the constructor does not set IsNewTable.
Imports SSSettings
Imports ObraVan

Public Class tblQboKeys
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblQboKeys",
                   pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim bSql As New System.Text.StringBuilder
        '----------------------------------------------------------------------------------------
        Drop_Object()
        '----------------------------------------------------------------------------------------
        bSql.AppendLine("SET ANSI_NULLS ON; ")
        bSql.AppendLine("SET QUOTED_IDENTIFIER ON; ")
        bSql.AppendLine("CREATE TABLE tblQboKeys(")
        ' QboEMailId is the clustered key, so there is one row per value. At nvarchar(255) it
        ' takes at most 510 bytes, within the 900-byte clustered key limit.
        bSql.AppendLine("QboEMailId nvarchar(255) NOT NULL,")
        bSql.AppendLine("AccessKey nvarchar(1024) NOT NULL,")
        bSql.AppendLine("AccessKeySecret nvarchar(1024) NOT NULL,")
        bSql.AppendLine("RealmId nvarchar(255) NOT NULL,")
        bSql.AppendLine("CreateDate datetime NOT NULL,")
        ' Everything from here to Result is nullable, so an insert needs only the first five
        ' values.
        bSql.AppendLine("ReconnectId uniqueidentifier NULL,")
        bSql.AppendLine("ReconnectStart datetime NULL,")
        bSql.AppendLine("Upload bit NULL,")
        bSql.AppendLine("ResultDate datetime NULL,")
        bSql.AppendLine("Result nvarchar(max) NULL,")
        bSql.AppendLine(" CONSTRAINT PK_tblQboKeys PRIMARY KEY CLUSTERED ")
        bSql.AppendLine("(QboEMailId ASC) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]")
        '----------------------------------------------------------------------------------------
        Return bSql.ToString
    End Function

End Class
