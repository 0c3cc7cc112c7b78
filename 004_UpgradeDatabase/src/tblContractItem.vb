Imports System.Text
Imports SSDB

''' <summary>
''' Creates tblContractItem as a new table. Its keys and index are added later, in
''' Indexes_And_Foreign_Keys.
''' </summary>
Public Class tblContractItem

    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)

        MyBase.New("tblContractItem", pSource, pTarget)

        IsNewTable = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        ' Drops and re-creates regardless of pCheckVerision, which is not read here.
        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblContractItem](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblContractItem_Id] DEFAULT (newid()),")
        sb.AppendLine("    [ContractId] [uniqueidentifier] NULL,") 'We can't set this until we create and populate the table.
        'The item related properties defined on CYLEREX tblJobItems.
        sb.AppendLine("    [JItemRef] [nvarchar](255) NULL,")
        sb.AppendLine("    [JItemDesc] [nvarchar](max) NULL,")
        sb.AppendLine("    [JItemQuantity] [float] NOT NULL CONSTRAINT [DF_tblContractItem_JItemQuantity] DEFAULT ((0)),")
        sb.AppendLine("    [JItemRate] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblContractItem_JItemRate] DEFAULT ((0)),")
        ' decimal(18, 4) allows 14 digits before the point, up to 99,999,999,999,999.9999.
        ' JItemRate at (18, 7) allows 11.
        sb.AppendLine("    [JItemAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractItem_JItemAmount] DEFAULT ((0)),")
        sb.AppendLine("    [JItemSalesTaxCode] [nvarchar](3) NULL,")
        ' smallint limits sort positions to -32768 through 32767.
        sb.AppendLine("    [JItemSortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblContractItem_JItemSortOrder] DEFAULT ((0)),")
        'Was needed for technicians, now covered in JItemAccountingOnly, but don't want to lose the data.
        sb.AppendLine("    [JItemPrintOnWO] [smallint] NOT NULL CONSTRAINT [DF_tblContractItem_JItemPrintOnWO] DEFAULT ((0)),")
        'General job tracking properties.
        sb.AppendLine("    [JItemOneTime] [smallint] NOT NULL CONSTRAINT [DF_tblContractItem_JItemOneTime] DEFAULT ((0)),")
        sb.AppendLine("    [JItemClass] [nvarchar](255) NULL,")
        'QB fields.
        sb.AppendLine("    [JItemSite] [nvarchar](50) NULL,")
        sb.AppendLine("    [JItemBin] [nvarchar](50) NULL,")
        'For checklist items.  Technician only.  Completed is not editable on desktop unless the item is actually a checklist item.
        sb.AppendLine("    [JItemChecklistCompleted] [smallint] NOT NULL CONSTRAINT [DF_tblContractItem_JItemChecklistCompleted] DEFAULT ((0)),")
        'For Group items.  Technician does not have group items.
        sb.AppendLine("    [JItemGroupType] [nvarchar](50) NULL,")
        sb.AppendLine("    [JItemGroup] [uniqueidentifier] NULL,")
        sb.AppendLine("    [JItemGroupPrint] [smallint] NOT NULL CONSTRAINT [DF_tblContractItem_JItemGroupPrint] DEFAULT ((0)),")
        'Further QB fields.
        sb.AppendLine("    [JItemCost] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblContractItem_JItemCost] DEFAULT ((0)),")
        sb.AppendLine("    [JItemTotalCost] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblContractItem_JItemTotalCost] DEFAULT ((0)),")
        'Originally used by CYLEREX/Tech merge.
        sb.AppendLine("    [UpdateOrder] [float] NULL,")
        ' SQL Server sets a timestamp column itself on every insert and update. Inserts cannot
        ' supply a value for it.
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblContractItem] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        Return sb.ToString

    End Function

    ''' <summary>
    ''' Runs after the table is populated. Making ContractId NOT NULL fails if any row is still
    ''' null. The WITH CHECK foreign key fails if any ContractId has no tblContract row.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String

        Dim sb As New StringBuilder

        'At this point the ContractId column can be made non-nullable. Index is also needed at this point.
        sb.AppendLine("alter table tblContractItem alter column ContractId [uniqueidentifier] NOT NULL;")

        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblContractItem_ContractId] ON [dbo].[tblContractItem] ([ContractId] ASC) ON [PRIMARY];")

        sb.AppendLine("ALTER TABLE [dbo].[tblContractItem]  WITH CHECK ADD  CONSTRAINT [FK_tblContractItem_tblContract] FOREIGN KEY([ContractId])")
        sb.AppendLine("REFERENCES [dbo].[tblContract]([Id]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblContractItem] CHECK CONSTRAINT [FK_tblContractItem_tblContract];")

        Return sb.ToString

    End Function

End Class
