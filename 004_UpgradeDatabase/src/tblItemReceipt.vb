' Produces the script for a receipt header table whose key, ItemReceiptID, is filled by newid()
' when an insert omits it. The constructor marks the table as new. Create_Table_Sql calls
' Drop_Object and returns only the CREATE TABLE statement, with no secondary indexes, so lookups
' by TxnID scan the table. Because tblItemReceiptItem references ItemReceiptID, this table has to
' exist before that script runs.
Imports MiroRia
Imports System.Text

Public Class tblItemReceipt
    Inherits TableBase

    ''' <summary>
    ''' Initializes class
    ''' </summary>
    ''' <param name="pSource">Existing database</param>
    ''' <param name="pTarget">Target database</param>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        ' Table name
        MyBase.New("tblItemReceipt", pSource, pTarget)
        IsNewTable = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim lsb As New StringBuilder()
        Me.Drop_Object()

        lsb.AppendLine("SET ANSI_NULLS ON;")
        lsb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        lsb.AppendLine("CREATE TABLE [dbo].[tblItemReceipt](")
        lsb.AppendLine("    [ItemReceiptID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblItemReceipt_ItemReceiptID] DEFAULT (newid()),")
        lsb.AppendLine("    [TxnID] [nvarchar](255) NULL,")
        lsb.AppendLine("    [EditSequence] [nvarchar](50) NULL,")
        lsb.AppendLine("    [ItemReceiptVendor] [nvarchar](100) NULL,")
        ' ItemReceiptRefNumber is limited to 21 characters, so a longer value fails on insert.
        lsb.AppendLine("    [ItemReceiptRefNumber] [nvarchar](21) NULL,")
        lsb.AppendLine("    [ItemReceiptDate] [datetime] NULL,")
        lsb.AppendLine("    [TimeCreated] [datetime] NULL,")
        lsb.AppendLine("    [TimeModified] [datetime] NULL,")
        lsb.AppendLine("    CONSTRAINT [PK_tblItemReceipt] PRIMARY KEY CLUSTERED ([ItemReceiptID] ASC)) ON [PRIMARY];")

        Return lsb.ToString()
    End Function

End Class
