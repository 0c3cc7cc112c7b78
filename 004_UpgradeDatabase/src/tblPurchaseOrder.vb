' Creates the purchase order header table in the target only. IsNewTable marks it as having no
' source rows to migrate. The table has a generated uniqueidentifier key and no secondary indexes
' or foreign keys.
Imports System.Text

Imports SSSqlHelper

Public Class tblPurchaseOrder
    Inherits TableBase

    Public Sub New(ByRef pSource As Database,
                   ByRef pTarget As Database)

        MyBase.New("tblPurchaseOrder", pSource, pTarget)

        IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim strSql As New StringBuilder

        Drop_Object()
        strSql.AppendLine("SET ANSI_NULLS ON;")
        strSql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        strSql.AppendLine("CREATE TABLE [dbo].[tblPurchaseOrder](")
        strSql.AppendLine("    [PurchaseOrderID] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPurchaseOrder_PurchaseOrderID] DEFAULT (newid()),")
        strSql.AppendLine("    [TxnID] [nvarchar](255) NULL,")
        strSql.AppendLine("    [EditSequence] [nvarchar](50) NULL,")
        ' PONumber is limited to 21 characters, and longer values are rejected on insert.
        strSql.AppendLine("    [PONumber] [nvarchar](21) NULL,")
        strSql.AppendLine("    [POVendor] [nvarchar](100) NULL,")
        strSql.AppendLine("    [PODate] [datetime] NULL,")
        strSql.AppendLine("    [ExpectedDate] [datetime] NULL,")
        ' tinyint stores 0 to 255. The flag columns that follow are smallint, all NOT NULL with a
        ' default of 0, so inserts may omit them.
        strSql.AppendLine("    GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblPurchaseOrder_GlobalTaxCalc DEFAULT ((0)),")
        strSql.AppendLine("    [IsManuallyClosed] [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrder_IsManuallyClosed] DEFAULT ((0)),")
        strSql.AppendLine("    [IsFullyReceived] [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrder_IsFullyReceived] DEFAULT ((0)),")
        strSql.AppendLine("    [raldaViaPO] [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrder_raldaViaPO] DEFAULT ((0)),")
        strSql.AppendLine("    [raldaViaRecieveType] [smallint] NOT NULL CONSTRAINT [DF_tblPurchaseOrder_raldaViaRecieveType] DEFAULT ((0)),")
        strSql.AppendLine("    [raldaViaReceiveRefNum] [nvarchar](50) NULL,")
        strSql.AppendLine("    [raldaViaReceiveMemo] [nvarchar](max) NULL,")
        strSql.AppendLine("    [TimeCreated] [datetime] NULL,")
        strSql.AppendLine("    [TimeModified] [datetime] NULL,")
        ' The clustered primary key on PurchaseOrderID is the table's only index.
        strSql.AppendLine("    CONSTRAINT [PK_tblPurchaseOrder] PRIMARY KEY CLUSTERED ([PurchaseOrderID] ASC)) ON [PRIMARY];")

        Return strSql.ToString
    End Function

End Class
