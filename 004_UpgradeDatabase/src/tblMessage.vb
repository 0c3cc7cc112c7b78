' Builds the SQL Server script for the message table. It creates the table, four indexes and three
' foreign keys, linking CustomerId to tblCustomer and the two disposition user columns to tblUser.
' Create_Table_Sql calls Drop_Object and then returns every statement in one string, in the order
' it was appended.
Imports System.Text

Public Class tblMessage
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblMessage", pSource, pTarget)
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE dbo.tblMessage(")
        sb.AppendLine("Id uniqueidentifier not null constraint DF_tblMessage_Id default (newsequentialid()),")
        sb.AppendLine("CustomerId uniqueidentifier null,")
        ' char(34) is fixed length, so a shorter Sid is padded with trailing spaces to 34
        ' characters when it is stored.
        sb.AppendLine("Sid char(34) not null,")
        sb.AppendLine("Body nvarchar(4000) null,")
        sb.AppendLine("Direction smallint not null,")
        sb.AppendLine("Reviewed smallint not null constraint DF_tblMessage_Reviewed default (0),")
        sb.AppendLine("Disposition varchar(255) null,")
        sb.AppendLine("DispositionChangedBy int null,")
        sb.AppendLine("DispositionTransferredTo int null,")
        sb.AppendLine("DateSent datetime null,")
        sb.AppendLine("DateUpdated datetime null,")
        sb.AppendLine("ErrorCode int null,")
        sb.AppendLine("ErrorMessage nvarchar(4000) null,")
        ' SMSNumber is char(14), so a 12-character number is stored padded with two spaces.
        sb.AppendLine("SMSNumber char(14) not null,")
        sb.AppendLine("Status varchar(255) null,")
        sb.AppendLine("CONSTRAINT PK_tblMessage PRIMARY KEY CLUSTERED (Id ASC)) ON [PRIMARY];")
        ' This unique index makes an insert with a Sid that already exists fail, so each Sid
        ' appears at most once.
        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX IX_tblMessage_Sid ON dbo.tblMessage (Sid ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblMessage_DateSent ON dbo.tblMessage (DateSent ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblMessage_CustomerId ON dbo.tblMessage (CustomerId ASC) ON [PRIMARY];")
        ' With SMSNumber first, this index serves lookups by number alone or by number and
        ' direction, but not by Direction alone.
        sb.AppendLine("CREATE NONCLUSTERED INDEX IX_tblMessage_NumberDirection ON dbo.tblMessage (SMSNumber ASC, Direction ASC) ON [PRIMARY];")

        ' CustomerId is nullable, so a message with no customer passes this check, while a
        ' non-NULL value has to exist in tblCustomer.
        sb.AppendLine("ALTER TABLE dbo.tblMessage WITH CHECK ADD CONSTRAINT FK_tblMessage_tblCustomer FOREIGN KEY(CustomerId)")
        sb.AppendLine("REFERENCES dbo.tblCustomer (CustomerId)")
        sb.AppendLine("ALTER TABLE dbo.tblMessage CHECK CONSTRAINT FK_tblMessage_tblCustomer")
        ' Both disposition columns point at tblUser.UserId through separately named constraints,
        ' so each can be dropped or checked on its own.
        sb.AppendLine("ALTER TABLE dbo.tblMessage WITH CHECK ADD CONSTRAINT FK_tblMessage_tblUser_DispositionChangedBy FOREIGN KEY(DispositionChangedBy)")
        sb.AppendLine("REFERENCES dbo.tblUser (UserId)")
        sb.AppendLine("ALTER TABLE dbo.tblMessage CHECK CONSTRAINT FK_tblMessage_tblUser_DispositionChangedBy")
        sb.AppendLine("ALTER TABLE dbo.tblMessage WITH CHECK ADD CONSTRAINT FK_tblMessage_tblUser_DispositionTransferredTo FOREIGN KEY(DispositionTransferredTo)")
        sb.AppendLine("REFERENCES dbo.tblUser (UserId)")
        sb.AppendLine("ALTER TABLE dbo.tblMessage CHECK CONSTRAINT FK_tblMessage_tblUser_DispositionTransferredTo")

        Return sb.ToString

    End Function

End Class
