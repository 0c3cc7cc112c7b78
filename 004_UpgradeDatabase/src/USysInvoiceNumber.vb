' Builds the SQL that recreates USysInvoiceNumber, which links each CustomerId to one
' identity-generated InvoiceNum. With a source database, the seed comes from tblCustomer's highest
' CCounter and existing numbers are copied from tblCustomer. Without one, the table starts empty
' at seed 1000.
Imports SSDatabaseUpgradeHelper

Public Class USysInvoiceNumber
  Inherits TableBase

  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("USysInvoiceNumber", pSource, pTarget)
    Me.DependentProcs.Add("uspGenerateInvoiceNumber")
    Me.IsNewTable = True
  End Sub

  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim SQL As New Text.StringBuilder()

    Drop_Object()

    SQL.AppendLine("SET ANSI_NULLS ON;")
    SQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
    SQL.AppendLine("CREATE TABLE [dbo].[USysInvoiceNumber](")
    ' The seed query runs against the source database while this script text is being built.
    SQL.AppendLine("    [InvoiceNum] [int] IDENTITY(" & get_Identity_Seed() & ",1) NOT NULL,")
    SQL.AppendLine("    [CustomerId] [uniqueidentifier] NOT NULL,")
    SQL.AppendLine("    CONSTRAINT [PK_USysInvoiceNumber] PRIMARY KEY CLUSTERED ([InvoiceNum] Asc)) ON [PRIMARY]")

    SQL.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_USysInvoiceNumber_CustomerId] ON [dbo].[USysInvoiceNumber] ([CustomerId] Asc) ON [PRIMARY];")

    If Not m_Source Is Nothing Then
      ' Copied rows keep OldCustomerId as their InvoiceNum, so IDENTITY_INSERT must be on around
      ' the insert. Only customers whose CJobInvoice starts with that number (CHARINDEX returns 1)
      ' are copied.
      SQL.AppendLine("SET IDENTITY_INSERT [USysInvoiceNumber] ON;")
      SQL.AppendLine("INSERT INTO USysInvoiceNumber (InvoiceNum, CustomerId)")
      SQL.AppendLine("SELECT OldCustomerId, CustomerId from tblCustomer")
      SQL.AppendLine("WHERE CJobInvoice IS NOT NULL")
      SQL.AppendLine("  AND CHARINDEX(CAST(OldCustomerId AS NVARCHAR(50)), CJobInvoice) = 1;")
      SQL.AppendLine("SET IDENTITY_INSERT [USysInvoiceNumber] OFF;")
    End If
    Return SQL.ToString()
  End Function

  Private Function get_Identity_Seed() As String
    If Not m_Source Is Nothing Then
      Dim SQL As New Text.StringBuilder()
      SQL.AppendLine("SELECT Count(*) AS CountOf, Max([CCounter]) AS MaxOf")
      SQL.AppendLine("FROM tblCustomer;")
      Using dt As DataTable = m_Source.Execute_DataTable(SQL.ToString())
        ' A highest CCounter of 1500 gives seed "1500". A highest value of 1000 or less, or no
        ' customers at all, falls through to "1000".
        If dt.Rows.Count = 1 AndAlso dt.Rows(0).Item("CountOf") > 0 AndAlso dt.Rows(0).Item("MaxOf") > 1000 Then
          Return CStr(CInt(dt.Rows(0).Item("MaxOf")))
        End If
      End Using
    End If
    Return "1000"
  End Function
End Class
