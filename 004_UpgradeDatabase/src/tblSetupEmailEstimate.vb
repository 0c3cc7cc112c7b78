' Describes the tblSetupEmailEstimate table. Create_Table_Sql runs Drop_Object and returns a
' CREATE script, while Insert_Initial_Data executes a seeding insert on m_Target. The insert needs
' the table in place, so the script has to be executed first.
Option Explicit On
Option Strict On

Public Class tblSetupEmailEstimate
  Inherits TableBase
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("tblSetupEmailEstimate", pSource, pTarget)
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
    Dim Str As New System.Text.StringBuilder

    Drop_Object()

    Str.AppendLine("SET ANSI_NULLS ON; ")
    Str.AppendLine("SET QUOTED_IDENTIFIER ON; ")

    Str.AppendLine("CREATE TABLE [dbo].[tblSetupEmailEstimate]( ")

    Str.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailEstimate_Id]  DEFAULT (newid()), ")
    Str.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
    Str.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
    Str.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")
    Str.AppendLine("[RowVer] [timestamp] NOT NULL ")

    Str.AppendLine("CONSTRAINT [PK_tblSetupEmailEstimate] PRIMARY KEY CLUSTERED ")
    Str.AppendLine("( [Id] ASC ) ")
    Str.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")

    Str.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

    Return Str.ToString
  End Function

  Public Overrides Sub Insert_Initial_Data()
    Dim Str As New System.Text.StringBuilder

    ' Inserting NULL into MsgFrom alone leaves Id to newid() and RowVer to the server, so the seed
    ' row has no message content. A second call adds a second row.
    Str.AppendLine("insert into tblSetupEmailEstimate (MsgFrom)")
    Str.AppendLine("values (NULL)")

    m_Target.Execute_Sql(Str.ToString)

  End Sub

End Class
