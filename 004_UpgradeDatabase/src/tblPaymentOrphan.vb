' Builds the SQL Server script for a table with nearly the same columns as tblPayment, but with
' every column except Id and RowVer nullable, no defaults beyond the Id, and no indexes or foreign
' keys. The constructor sets the inherited IsNewTable flag. Create_Table_Sql calls Drop_Object and
' returns the statements.
Imports System.Text

Public Class tblPaymentOrphan
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblPaymentOrphan", pSource, pTarget)
        ' The flag is set after the base constructor, so it is in place before any other member is
        ' called.
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblPaymentOrphan](")
        sb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPaymentOrphan_Id]  DEFAULT (newid()),")
        ' With no foreign keys, link values that match no customer, history or contract row can be
        ' stored here.
        sb.AppendLine("[CustomerId] [uniqueidentifier] NULL,")
        sb.AppendLine("[ParentId] [uniqueidentifier] NULL,")
        sb.AppendLine("[HistoryId] [uniqueidentifier] NULL,")
        sb.AppendLine("[BatchInvoiceId] [uniqueidentifier] NULL,")
        sb.AppendLine("[ContractId] [uniqueidentifier] NULL,")
        sb.AppendLine("[ContractRecordId] [uniqueidentifier] NULL,")
        sb.AppendLine("[AuthPaymentId] [uniqueidentifier] NULL,")
        sb.AppendLine("[PmtDate] [datetime] NULL,")
        ' PmtAmount keeps four decimal places here, against two in tblPayment, so 12.3456 stored
        ' here would be rounded to 12.35 if it were copied into tblPayment.PmtAmount.
        sb.AppendLine("[PmtAmount] [decimal](18, 4) NULL,")
        sb.AppendLine("[PmtMethod] [nvarchar](50) NULL,")
        sb.AppendLine("[PmtNumber] [nvarchar](50) NULL,")
        sb.AppendLine("[PmtMemo] [nvarchar](50) NULL,")
        sb.AppendLine("[PmtTxnID] [nvarchar](255) NULL,")
        sb.AppendLine("[CardConnect] [smallint] NULL,")
        sb.AppendLine("[SaveProfile] [smallint] NULL,")
        sb.AppendLine("[ProfileId] [nvarchar](50) NULL,")
        sb.AppendLine("[SaveProfileOnFile] [smallint] NULL,")
        sb.AppendLine("[CCReqType] [nvarchar](50) NULL,")
        sb.AppendLine("[CCAccount] [nvarchar](50) NULL,")
        sb.AppendLine("[CCRetref] [nvarchar](50) NULL,")
        sb.AppendLine("[CCRespstat] [nvarchar](1) NULL,")
        sb.AppendLine("[CCResptext] [nvarchar](50) NULL,")
        sb.AppendLine("[CCJsonResp] [nvarchar](max) NULL,")
        sb.AppendLine("[Recurring] [smallint] NULL ,")
        sb.AppendLine("[RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("CONSTRAINT [PK_tblPaymentOrphan] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        Return sb.ToString
    End Function


End Class
