' Builds the tblSetupEmailContractReceipt table. Create_Table_Sql calls Drop_Object and returns
' the CREATE text, and Insert_Initial_Data runs its own one-row insert on m_Target. That insert
' only works after the returned text has been executed on the same database.
Option Explicit On
Option Strict On

Public Class tblSetupEmailContractReceipt
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupEmailContractReceipt", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON; ")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON; ")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupEmailContractReceipt]( ")

    Str.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailContractReceipt_Id]  DEFAULT (newid()), ")
    Str.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
    Str.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")
    Str.AppendLine("[RowVer] [timestamp] NOT NULL ")

    Str.AppendLine("CONSTRAINT [PK_tblSetupEmailContractReceipt] PRIMARY KEY CLUSTERED ")
    Str.AppendLine("( [Id] ASC ) ")
    Str.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")

    Str.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

    Return Str.ToString
  End Function

  Public Overrides Sub Insert_Initial_Data()
    Dim Str As New System.Text.StringBuilder

    ' MsgFrom is the only column listed. The defaults give Id a fresh GUID, the server stamps
    ' RowVer, and the other columns are NULL. Each call appends one more row.
    Str.AppendLine("insert into tblSetupEmailContractReceipt (MsgFrom)")
    Str.AppendLine("values (NULL)")

    m_Target.Execute_Sql(Str.ToString)

  End Sub

End Class
