' Builds the SQL Server script for a table that records uploaded keys. Each row holds a table name
' plus a key value in a GUID, text or integer column. Create_Table_Sql calls Drop_Object and
' returns the CREATE TABLE statement followed by a unique index over the name and key columns.
Imports System.Text

Public Class tblMovUploadedIds
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblMovUploadedIds", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblMovUploadedIds ( ")
        sb.AppendLine("Id uniqueidentifier not null constraint DF_tblMovUploadedIds_Id default (newsequentialid()),")
        sb.AppendLine("TableName nvarchar(255) NOT NULL,")
        sb.AppendLine("TableGuid uniqueidentifier NULL,")
        sb.AppendLine("TableChar nvarchar(255) NULL,")
        sb.AppendLine("TableInt int NULL,")
        sb.AppendLine("constraint PK_tblMovUploadedIds PRIMARY KEY CLUSTERED (Id ASC) ) ON [PRIMARY];")
        ' SQL Server treats NULLs as equal in a unique index, so a second row ('tblX', G, NULL,
        ' NULL) with the same GUID G is rejected, while rows that differ in any one of the key
        ' columns are accepted.
        sb.AppendLine("create unique nonclustered index IX_tblMovUploadedIds_OtherKeys ON dbo.tblMovUploadedIds (TableName ASC, TableGuid ASC, TableChar ASC, TableInt ASC) ON [PRIMARY];")

        Return sb.ToString

    End Function

End Class
