' Returns the T-SQL that creates tblRtzQueue with its clustered key and four secondary indexes,
' after calling Drop_Object. Each row carries an ActivityId, a HandsetNumber, a DataType and a
' ChangeType. Its datetime stamps start NULL, and its bit flags all default to 0.
Imports SSSQL.Database

Public Class tblRtzQueue
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzQueue", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblRtzQueue(")
        ' Id has no default, so each insert must supply a uniqueidentifier; IDENTITY generates Seq
        ' instead.
        sb.AppendLine("Id uniqueidentifier NOT NULL,")
        sb.AppendLine("Seq bigint IDENTITY,")
        ' ActivityId is indexed but has no foreign key, so the database does not check that it
        ' names an existing row anywhere.
        sb.AppendLine("ActivityId uniqueidentifier NOT NULL,")
        sb.AppendLine("HandsetNumber nvarchar(255) NOT NULL,")
        sb.AppendLine("DataType nvarchar(50) NOT NULL,")
        sb.AppendLine("ChangeType nvarchar(50) NOT NULL,")
        sb.AppendLine("RecordCreated datetime not null CONSTRAINT DF_tblRtzQueue_RecordCreated  DEFAULT (getdate()),")
        sb.AppendLine("ParseComplete datetime null,")
        sb.AppendLine("Processed datetime null,")
        sb.AppendLine("DoNotProcess bit not null CONSTRAINT DF_tblRtzQueue_DoNotProcess  DEFAULT ((0)),")
        sb.AppendLine("RequestResend bit not null CONSTRAINT DF_tblRtzQueue_RequestResend  DEFAULT ((0)),")
        sb.AppendLine("RequestSent bit not null CONSTRAINT DF_tblRtzQueue_RequestSent  DEFAULT ((0)),")
        sb.AppendLine("Ignored bit not null CONSTRAINT DF_tblRtzQueue_Ignored  DEFAULT ((0)),")
        sb.AppendLine("ObjectId uniqueidentifier NULL,")
        sb.AppendLine("Json nvarchar(max) not null,")
        sb.AppendLine("ExtraInfo nvarchar(max) NULL,")
        sb.AppendLine("CONSTRAINT PK_tblRtzQueue PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")
        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX IX_tblRtzQueue_Seq ON dbo.tblRtzQueue (Seq ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblRtzQueue_ActivityId ON dbo.tblRtzQueue (ActivityId ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblRtzQueue_ObjectId ON dbo.tblRtzQueue (ObjectId ASC) ON [PRIMARY];")
        ' This index leads with DataType, so it can seek only when a query filters on DataType.
        ' Processed and then DoNotProcess can narrow that seek further.
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblRtzQueue_Processing ON dbo.tblRtzQueue (DataType ASC, Processed ASC, DoNotProcess ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function

End Class
