' Creates offline_tblCustomer, holding one row per offline user and customer with that customer's
' 8-byte row version. The script is built after Drop_Object runs and returned as text.
Imports SSSQL.Tables

Public Class offline_tblCustomer
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("offline_tblCustomer", pSource, pTarget)
    IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    Drop_Object()
    sb.AppendLine("SET ANSI_NULLS ON;")
    sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
    sb.AppendLine("CREATE TABLE [dbo].[offline_tblCustomer](")
    ' The clustered key is a random GUID from newid(), so row order in the table follows no user
    ' or customer order.
    sb.AppendLine("    [PK] [uniqueidentifier] NOT NULL CONSTRAINT [DF_offline_tblCustomer_PK] DEFAULT (newid()),")
    sb.AppendLine("    [OfflineUserId] [int] NOT NULL,")
    sb.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
    ' Inserts must supply RowVer; there is no default.
    sb.AppendLine("    [RowVer] [binary](8) NOT NULL,")
    sb.AppendLine("    CONSTRAINT [PK_offline_tblCustomer] PRIMARY KEY CLUSTERED ([PK] ASC)) ON [PRIMARY];")
    sb.AppendLine("SET ANSI_PADDING OFF;")
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblCustomer_OfflineUserId] ON [dbo].[offline_tblCustomer] ([OfflineUserId] ASC) ON [PRIMARY];")
    ' CustomerId is indexed but not unique, so duplicates per user are allowed.
    sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_offline_tblCustomer_CustomerId] ON [dbo].[offline_tblCustomer] ([CustomerId] ASC) ON [PRIMARY];")
    Return sb.ToString()
  End Function
End Class
