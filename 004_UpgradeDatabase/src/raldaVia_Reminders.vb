''' <summary>
''' Builds a new table keyed by the pair DeviceId and CorrespondenceId, holding a row version and
''' three flags that each default to 0. Drop_Object runs on every call, with no version gate.
''' </summary>
Public Class raldaVia_Reminders
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("raldaVia_Reminders", pSource, pTarget)
        Me.IsNewTable = True
    End Sub
    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New System.Text.StringBuilder
        Drop_Object()

        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("create table dbo.raldaVia_Reminders(")
        strSql.AppendLine("    [DeviceId] [uniqueidentifier] NOT NULL,")
        strSql.AppendLine("    [CorrespondenceId] [uniqueidentifier] NOT NULL,")
        ' This is binary(8) rather than timestamp, so the server does not fill it; because it is
        ' NOT NULL with no default, every insert must supply it.
        strSql.AppendLine("    [RowVer] [binary](8) NOT NULL,")
        strSql.AppendLine("    [IsChanged] [bit] NOT NULL constraint DF_raldaVia_Reminders_IsChanged default (0),")
        strSql.AppendLine("    [IsDeleted] [bit] NOT NULL constraint DF_raldaVia_Reminders_IsDeleted default (0),")
        strSql.AppendLine("    [DoUpload] [bit] NOT NULL constraint DF_raldaVia_Reminders_DoUpload default (0),")
        strSql.AppendLine(" CONSTRAINT [PK_raldaVia_Reminders] PRIMARY KEY CLUSTERED")
        strSql.AppendLine("(")
        strSql.AppendLine("    [DeviceId] ASC,")
        strSql.AppendLine("    [CorrespondenceId] ASC")
        strSql.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
        strSql.AppendLine(") ON [PRIMARY];")
        ' CorrespondenceId is the second key column, so this index lets lookups by it alone seek
        ' instead of scanning the clustered key.
        strSql.AppendLine("CREATE NONCLUSTERED INDEX IX_raldaVia_Reminders_CorrespondenceId ON dbo.raldaVia_Reminders ([CorrespondenceId] ASC) ON [PRIMARY];")
        Return strSql.ToString
    End Function
End Class
