' Sets up the tblSetupEmailContractInvoice table. Create_Table_Sql calls Drop_Object and returns
' the table definition as a string. Insert_Initial_Data executes its own insert on m_Target, so it
' depends on the table having been created from that string first.
Option Explicit On
Option Strict On

Public Class tblSetupEmailContractInvoice
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupEmailContractInvoice", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON; ")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON; ")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupEmailContractInvoice]( ")

    Str.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailContractInvoice_Id]  DEFAULT (newid()), ")
    Str.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
    Str.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")
    Str.AppendLine("[RowVer] [timestamp] NOT NULL ")

    Str.AppendLine("CONSTRAINT [PK_tblSetupEmailContractInvoice] PRIMARY KEY CLUSTERED ")
    Str.AppendLine("( [Id] ASC ) ")
    Str.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")

    Str.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

    Return Str.ToString
  End Function

  Public Overrides Sub Insert_Initial_Data()
    Dim Str As New System.Text.StringBuilder

    ' Supplying NULL for MsgFrom alone yields one row whose Id comes from newid() and whose other
    ' columns are NULL or server-set. Each run of this method inserts another row.
    Str.AppendLine("insert into tblSetupEmailContractInvoice (MsgFrom)")
    Str.AppendLine("values (NULL)")

    m_Target.Execute_Sql(Str.ToString)

  End Sub

End Class
