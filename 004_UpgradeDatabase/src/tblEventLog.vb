' Builds the SQL Server script that creates the event log table and an index on its creation time.
' Create_Table_Sql calls the inherited Drop_Object and then returns the statements as one string.
Imports System.Text

Public Class tblEventLog
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblEventLog", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblEventLog(")
        ' newsequentialid() is only allowed as a column default, and it gives rising GUIDs that
        ' fit the clustered primary key.
        sb.AppendLine("Id uniqueidentifier NOT NULL CONSTRAINT DF_tblEventLog_Id DEFAULT (newsequentialid()),")
        ' IDENTITY(1,1) numbers rows 1, 2, 3 in insert order, which gives an ordering that does
        ' not depend on GUID values or on clock resolution.
        sb.AppendLine("Seq bigint IDENTITY(1,1) NOT NULL,")
        sb.AppendLine("RecordCreated datetime NOT NULL CONSTRAINT DF_tblEventLog_RecordCreated DEFAULT (getdate()),")
        sb.AppendLine("IsError smallint NOT NULL CONSTRAINT DF_tblEventLog_IsError DEFAULT ((0)),")
        sb.AppendLine("LogEntry nvarchar(max) NULL,")
        sb.AppendLine("RowVer timestamp NOT NULL,")
        sb.AppendLine("CONSTRAINT PK_tblEventLog PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")
        ' This index supports range filters on RecordCreated, which SQL Server fills by default
        ' with the server time at insert.
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblEventLog_RecordCreated ON dbo.tblEventLog (RecordCreated ASC) ON [PRIMARY];")

        Return sb.ToString

    End Function

End Class
