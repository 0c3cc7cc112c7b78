' Produces the tblSetupEmailBatchInvoiceOverdue table. Create_Table_Sql drops through Drop_Object
' and hands back a CREATE TABLE script with a GUID key and nullable message columns.
' Insert_Initial_Data seeds one row by executing directly on m_Target, which only succeeds once
' that script has run.
Option Explicit On
Option Strict On

''' <summary>
'''  Overdue invoice batch emails
''' </summary>
Public Class tblSetupEmailBatchInvoiceOverdue
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupEmailBatchInvoiceOverdue", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON; ")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON; ")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupEmailBatchInvoiceOverdue]( ")

    Str.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailBatchInvoiceOverdue_Id]  DEFAULT (newid()), ")
    Str.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
    Str.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")
    Str.AppendLine("[RowVer] [timestamp] NOT NULL ")

    Str.AppendLine("CONSTRAINT [PK_tblSetupEmailBatchInvoiceOverdue] PRIMARY KEY CLUSTERED ")
    Str.AppendLine("( [Id] ASC ) ")
    Str.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")

    Str.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

    Return Str.ToString
  End Function

  Public Overrides Sub Insert_Initial_Data()
    Dim Str As New System.Text.StringBuilder

    ' The insert lists just MsgFrom. Id is then filled by the newid() default, and the timestamp
    ' RowVer cannot be supplied and is set by the server. Repeating the call adds a second row
    ' with its own Id, because nothing here checks for an existing row.
    Str.AppendLine("insert into tblSetupEmailBatchInvoiceOverdue (MsgFrom)")
    Str.AppendLine("values (NULL)")

    m_Target.Execute_Sql(Str.ToString)

  End Sub

End Class
