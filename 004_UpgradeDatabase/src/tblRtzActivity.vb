' Returns, from its override of TableBase's Create_Table_Sql, the T-SQL that creates
' tblRtzActivity with a clustered key and two secondary indexes. Drop_Object is called before any
' text is appended, and the returned string holds several statements separated by semicolons.
Imports SSSQL.Database

Public Class tblRtzActivity
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzActivity", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblRtzActivity(")
        ' Id has no default, so every insert must supply its own uniqueidentifier or it fails the
        ' NOT NULL rule.
        sb.AppendLine("Id uniqueidentifier NOT NULL,")
        sb.AppendLine("Seq bigint IDENTITY,")
        sb.AppendLine("HandsetNumber nvarchar(255) NOT NULL,")
        sb.AppendLine("DataType nvarchar(50) NOT NULL,")
        sb.AppendLine("RecordCreated datetime not null CONSTRAINT DF_tblRtzActivity_RecordCreated  DEFAULT (getdate()),")
        sb.AppendLine("MarkedSent datetime null,")
        sb.AppendLine("DoNotParse bit not null CONSTRAINT DF_tblRtzActivity_DoNotParse  DEFAULT ((0)),")
        sb.AppendLine("Json nvarchar(max) not null,")
        sb.AppendLine("CONSTRAINT PK_tblRtzActivity PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")
        ' IDENTITY fills Seq, and this unique index makes it a second, ordered way to find rows
        ' beside the clustered Id.
        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX IX_tblRtzActivity_Seq ON dbo.tblRtzActivity (Seq ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblRtzActivity_DataTypeParse ON dbo.tblRtzActivity (DataType ASC, DoNotParse ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function

End Class
