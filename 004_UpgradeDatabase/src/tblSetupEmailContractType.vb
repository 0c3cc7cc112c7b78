' Builds the SQL Server DDL for a table holding one email setup row per contract type key: sender,
' subject, body and signature image. Create_Table_Sql calls Drop_Object and returns the CREATE
' TABLE text whatever version is passed in. Indexes_And_Foreign_Keys separately returns the script
' for the unique index on the key column.
Option Strict Off
Option Explicit On

Imports System.Text
Imports SSSettings.AppSettings
Imports MiroRia.Database
Imports ObraVan.Validate
Imports System.Data.SqlClient


Public Class tblSetupEmailContractType
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("tblSetupEmailContractType", pSource, pTarget)

        IsNewTable = True

    End Sub


    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON; ")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON; ")

        sb.AppendLine("CREATE TABLE [dbo].[tblSetupEmailContractType]( ")
        ' Id is filled by newid() when an insert leaves it out, and it is the clustered primary
        ' key.
        sb.AppendLine("[Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblSetupEmailContractType_Id]  DEFAULT (newid()), ")
        ' ContractTypeRef defaults to an empty string, so with the unique index below only one row
        ' can omit it.
        sb.AppendLine("[ContractTypeRef] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblSetupEmailContractType_ContractTypeRef]  DEFAULT (''), ")
        sb.AppendLine("[MsgFrom] [nvarchar](255) NULL, ")
        sb.AppendLine("[MsgSubject] [nvarchar](MAX) NULL, ")
        sb.AppendLine("[MsgBody] [nvarchar](MAX) NULL, ")
        sb.AppendLine("[SignatureLogo] [varbinary](max) NULL, ")
        ' A timestamp (rowversion) column is set by SQL Server on each insert and update, so
        ' callers never write it.
        sb.AppendLine("[RowVer] [timestamp] NOT NULL ")
        sb.AppendLine("CONSTRAINT [PK_tblSetupEmailContractType] PRIMARY KEY CLUSTERED ")
        sb.AppendLine("( [Id] ASC ) ")
        sb.AppendLine("WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ")
        sb.AppendLine("ON [PRIMARY] ) ON [PRIMARY]; ")

        Return sb.ToString

    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String

        Dim sb As New Text.StringBuilder

        ' Dropping the index by name first lets this script run again on a database that already
        ' has it.
        sb.AppendLine("if exists(Select * from sysindexes where name ='IX_tblSetupEmailContractType_ContractTypeRef')")
        sb.AppendLine("begin")
        sb.AppendLine("DROP INDEX IX_tblSetupEmailContractType_ContractTypeRef ON dbo.tblSetupEmailContractType")
        sb.AppendLine("end;")

        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblSetupEmailContractType_ContractTypeRef] ON [dbo].[tblSetupEmailContractType] ([ContractTypeRef] Asc) ON [PRIMARY];")

        Return sb.ToString

    End Function


End Class
