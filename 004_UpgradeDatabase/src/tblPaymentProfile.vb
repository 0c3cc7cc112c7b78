' Builds the SQL Server script for the saved payment profile table, keyed by a GUID, with one
' required customer link and profile, account type, token and expiry text. The constructor sets
' the inherited IsNewTable flag. Create_Table_Sql calls Drop_Object and returns the table, two
' indexes and a checked foreign key to tblCustomer.
Imports System.Text

Public Class tblPaymentProfile
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblPaymentProfile", pSource, pTarget)
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblPaymentProfile](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPaymentProfile_Id]  DEFAULT (newid()),")
        sb.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
        ' The four text columns are NOT NULL but default to an empty string, so an insert that
        ' leaves them out still succeeds.
        sb.AppendLine("    [ProfileId] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblPaymentProfile_ProfileId] DEFAULT (''),")
        sb.AppendLine("    [Accttype] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblPaymentProfile_Accttype] DEFAULT (''),")
        sb.AppendLine("    [Token] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblPaymentProfile_Token] DEFAULT (''),")
        sb.AppendLine("    [Expiry] [nvarchar](50) NOT NULL CONSTRAINT [DF_tblPaymentProfile_Expiry] DEFAULT (''),")
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblPaymentProfile] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")

        ' These are plain indexes, not unique ones, so one customer can have several profiles and
        ' the same ProfileId can occur more than once.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPaymentProfile_CustomerId] ON [dbo].[tblPaymentProfile] ([CustomerId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPaymentProfile_ProfileId] ON [dbo].[tblPaymentProfile] ([ProfileId] ASC) ON [PRIMARY];")

        ' CustomerId is NOT NULL and checked against tblCustomer, so every profile has to belong
        ' to an existing customer.
        sb.AppendLine("ALTER TABLE [dbo].[tblPaymentProfile] WITH CHECK ADD CONSTRAINT [FK_tblPaymentProfile_CustomerId] FOREIGN KEY([CustomerId])")
        sb.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPaymentProfile] CHECK CONSTRAINT [FK_tblPaymentProfile_CustomerId];")

        Return sb.ToString
    End Function

End Class
