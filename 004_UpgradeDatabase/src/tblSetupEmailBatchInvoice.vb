' Defines the tblSetupEmailBatchInvoice table. Create_Table_Sql invokes Drop_Object and returns a
' CREATE script, and Insert_Initial_Data separately runs an insert against m_Target. The insert
' names this table, so the returned script must already have been executed on the target before
' the seed row is added.
Option Explicit On
Option Strict On

Public Class tblSetupEmailBatchInvoice
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupEmailBatchInvoice", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON; ")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON; ")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupEmailBatchInvoice]( ")

    Str.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailBatchInvoice_Id]  DEFAULT (newid()), ")
    Str.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
    Str.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")
    Str.AppendLine("[RowVer] [timestamp] NOT NULL ")

    Str.AppendLine("CONSTRAINT [PK_tblSetupEmailBatchInvoice] PRIMARY KEY CLUSTERED ")
    Str.AppendLine("( [Id] ASC ) ")
    Str.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")

    Str.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

    Return Str.ToString
  End Function

  Public Overrides Sub Insert_Initial_Data()
    Dim Str As New System.Text.StringBuilder

    ' Only MsgFrom is named, with NULL. The new row therefore takes newid() for Id, a server-set
    ' value for RowVer and NULL in every other column. Each call adds one more such row.
    Str.AppendLine("insert into tblSetupEmailBatchInvoice (MsgFrom)")
    Str.AppendLine("values (NULL)")

    m_Target.Execute_Sql(Str.ToString)

  End Sub

End Class
