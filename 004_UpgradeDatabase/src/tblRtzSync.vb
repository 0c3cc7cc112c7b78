' Returns the T-SQL that creates tblRtzSync and an index on each of its two nullable reference
' columns, after calling Drop_Object. The constructor names tblRtzSyncProperty as a dependent
' table, because that table's cascading foreign key points here. It also records the triggers and
' three stored procedures listed as depending on this table.
Imports SSSQL.Database

Public Class tblRtzSync
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblRtzSync", pSource, pTarget)
        Me.DependentTables.Add("tblRtzSyncProperty")
        Me.DependentTriggers.Add("trgCustomerBeldara_Update")
        Me.DependentTriggers.Add("trgItemListBeldara_InsertUpdateDelete")
        Me.DependentTriggers.Add("trgCorrespondenceBeldara_InsertUpdateDelete")
        Me.DependentTriggers.Add("trgMarketing")
        Me.DependentTriggers.Add("trgRtzUpContact_Update")
        Me.DependentTriggers.Add("trgRtzUpEstimate_Update")
        Me.DependentTriggers.Add("trgSalesTax")
        Me.DependentTriggers.Add("trgSetupBeldara_InsertUpdate")
        Me.DependentTriggers.Add("trgSetupUDF")
        Me.DependentTriggers.Add("trgtblSalesTaxGroup")
        Me.DependentTriggers.Add("trgQBTaxCodes")
        Me.DependentProcs.Add("uspRtzContacts")
        Me.DependentProcs.Add("uspRtzEstimates")
        Me.DependentProcs.Add("uspRtzItemListChanges")
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblRtzSync](")
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblRtzSync_Id]  DEFAULT (newid()),")
        sb.AppendLine("    [ItemId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [RefId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [ItemType] [nvarchar](50) NOT NULL,")
        ' ChangeType holds at most 15 characters, so inserting a longer value raises a truncation
        ' error rather than storing it.
        sb.AppendLine("    [ChangeType] [nvarchar](15) NOT NULL,")
        sb.AppendLine("    [RecordAdded] [datetime] NOT NULL CONSTRAINT [DF_tblRtzSync_RecordAdded]  DEFAULT (getdate()),")
        ' ProcessPending defaults to 0 and RecordProcessed starts NULL, so a freshly inserted row
        ' carries neither mark until other code sets them.
        sb.AppendLine("    [ProcessPending] [bit] not NULL CONSTRAINT DF_tblRtzSync_ProcessPending  DEFAULT ((0)),")
        sb.AppendLine("    [RecordProcessed] [datetime] NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblRtzSync] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY];")
        ' ItemId and RefId each get their own index, so a lookup on either column alone can seek;
        ' rows where the column is NULL are indexed too.
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblRtzSync_ItemId] ON [dbo].[tblRtzSync] ([ItemId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblRtzSync_RefId] ON [dbo].[tblRtzSync] ([RefId] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function

End Class
