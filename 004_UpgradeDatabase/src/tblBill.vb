' Defines the target schema for the bill header table, which tblBillItem rows reference through
' BillID. The constructor marks it as a new table and overrides no field list or select query, so
' only the create script is supplied here.
Imports MiroRia
Imports System.Text

Public Class tblBill
    Inherits TableBase

    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblBill", pSource, pTarget)

        Me.IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim vSection As New StringBuilder

        ' The drop happens immediately, but the returned CREATE text still has to be run by the
        ' caller.
        Drop_Object()

        vSection.AppendLine("SET ANSI_NULLS ON;")
        vSection.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSection.AppendLine("CREATE TABLE [dbo].[tblBill](")
        ' BillID defaults to newid(), so inserts may omit it.
        vSection.AppendLine("    [BillID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblBill_BillID] DEFAULT (newid()),")
        vSection.AppendLine("    [TxnID] [nvarchar](255) NULL,")
        vSection.AppendLine("    [EditSequence] [nvarchar](50) NULL,")
        vSection.AppendLine("    [BillVendor] [nvarchar](100) NULL,")
        vSection.AppendLine("    [BillRefNumber] [nvarchar](21) NULL,")
        vSection.AppendLine("    [BillDate] [datetime] NULL,")
        ' BillReceived and GlobalTaxCalc never hold null; an insert that omits either stores 0.
        vSection.AppendLine("    [BillReceived] [smallint] NOT NULL CONSTRAINT [DF_tblBill_BillReceived] DEFAULT ((0)),")
        vSection.AppendLine("    GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblBill_GlobalTaxCalc DEFAULT ((0)),")
        vSection.AppendLine("    [TimeCreated] [datetime] NULL,")
        vSection.AppendLine("    [TimeModified] [datetime] NULL,")
        vSection.AppendLine("    CONSTRAINT [PK_tblBill] PRIMARY KEY CLUSTERED ([BillID] ASC)) ON [PRIMARY];")

        Return vSection.ToString

    End Function

End Class
