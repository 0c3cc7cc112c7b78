' Moves job items from the source database into a target tblJobItem that is keyed by GUID and
' linked to customers by GUID. The create script adds temporary OldCustomerId, OldProspectId and
' OldJICounter integer columns. The source select and the field map fill OldCustomerId from the
' customer's CCounter and OldJICounter from JICounter. Finally_Do_This then sets CustomerId by
' matching OldCustomerId against tblCustomer, and Indexes_And_Foreign_Keys drops the temporary
' columns and adds the customer foreign key. That last script drops the column the update joins on
' and needs CustomerId to be filled, so it only succeeds after the update has run.
Imports SSDB.DbQuery.Definition
Imports System.Text

Public Class tblJobItem
    Inherits TableBase

    Public Sub New(ByRef pSource As SSDB.Database, ByRef pTarget As SSDB.Database)
        MyBase.New("tblJobItem", pSource, pTarget)

        ' Views and procedures registered in the base class lists as depending on this table.
        DependentViews.Add("vwJobTotals")
        DependentViews.Add("vwWorkOrderSummary")
        DependentViews.Add("vwIncludedJobItems")

        DependentProcs.Add("uspPricingUpdate")
        DependentProcs.Add("uspAppendHistory")
        DependentProcs.Add("uspRescheduleRecurringService")
        DependentProcs.Add("uspiFleetTouchJobItems")

        UseDefaultIfNull = True
        ' Column that Select_Data_Sql filters on, between m_CounterStart and m_CounterStop, to
        ' limit which source rows are read.
        m_CounterField = "JICounter"

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim vSQL As New StringBuilder

        ' Drops the existing object immediately, while the CREATE script is only built and
        ' returned to the caller.
        Me.Drop_Object()
        vSQL.AppendLine("SET ANSI_NULLS ON;")
        vSQL.AppendLine("SET QUOTED_IDENTIFIER ON;")
        vSQL.AppendLine("CREATE TABLE [dbo].[tblJobItem](")
        vSQL.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblJobItem_Id] DEFAULT (newid()),")
        vSQL.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        vSQL.AppendLine("    [JItemRef] [nvarchar](255) NULL,")
        vSQL.AppendLine("    [JItemDesc] [nvarchar](max) NULL,")
        vSQL.AppendLine("    [JItemQuantity] [float] NOT NULL CONSTRAINT [DF_tblJobItem_JItemQuantity] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemRate] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblJobItem_JItemRate] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemAmount] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblJobItem_JItemAmount] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemSalesTaxCode] [nvarchar](3) NULL,")
        vSQL.AppendLine("    [JItemSortOrder] [smallint] NOT NULL CONSTRAINT [DF_tblJobItem_JItemSortOrder] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemPrintOnWO] [smallint] NOT NULL CONSTRAINT [DF_tblJobItem_JItemPrintOnWO] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemOneTime] [smallint] NOT NULL CONSTRAINT [DF_tblJobItem_JItemOneTime] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemClass] [nvarchar](255) NULL,")
        vSQL.AppendLine("    [JItemSite] [nvarchar](50) NULL,")
        vSQL.AppendLine("    [JItemBin] [nvarchar](50) NULL,")
        ' Adds the twelve user-defined text columns JItemUDF1 through JItemUDF12, each a nullable
        ' nvarchar(255).
        For i = 1 To 12
            vSQL.AppendLine("    [JItemUDF" & i.ToString & "] [nvarchar](255) NULL,")
        Next
        vSQL.AppendLine("    [JItemChecklistCompleted] [smallint] NOT NULL CONSTRAINT [DF_tblJobItem_JItemChecklistCompleted] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemGroupType] [nvarchar](50) NULL,")
        vSQL.AppendLine("    [JItemGroup] [uniqueidentifier] NULL,")
        vSQL.AppendLine("    [JItemGroupPrint] [smallint] NOT NULL CONSTRAINT [DF_tblJobItem_JItemGroupPrint] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemCost] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblJobItem_JItemCost] DEFAULT ((0)),")
        vSQL.AppendLine("    [JItemTotalCost] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblJobItem_JItemTotalCost] DEFAULT ((0)),")
        vSQL.AppendLine("    NTEditSeq int NOT NULL CONSTRAINT DF_tblJobItem_NTEditSeq DEFAULT ((0)),")
        vSQL.AppendLine("    [UpdateOrder] [float] NULL,")
        ' SQL Server sets a timestamp (rowversion) column itself on every insert and update, and
        ' it cannot be given an explicit value.
        vSQL.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' These integer keys from the source last only until Indexes_And_Foreign_Keys drops them.
        ' OldCustomerId is the column Finally_Do_This joins on, and the indexes below serve those
        ' lookups.
        vSQL.AppendLine("    [OldCustomerId] [int] NULL,")
        vSQL.AppendLine("    [OldProspectId] [int] NULL,")
        vSQL.AppendLine("    [OldJICounter] [int] NULL,")
        vSQL.AppendLine("    CONSTRAINT [PK_tblJobItem] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        vSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobItem_OldCustomerId] ON [dbo].[tblJobItem] ([OldCustomerId] ASC) ON [PRIMARY];")
        vSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobItem_OldProspectId] ON [dbo].[tblJobItem] ([OldProspectId] ASC) ON [PRIMARY];")
        vSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobItem_OldJICounter] ON [dbo].[tblJobItem] ([OldJICounter] ASC) ON [PRIMARY];")

        Return vSQL.ToString
    End Function
    Protected Overrides Function Select_Data_Sql() As String
        Dim vSQL As New StringBuilder

        ' c.CCounter becomes OldCustomerId, which Finally_Do_This later turns into a CustomerId
        ' GUID.
        vSQL.AppendLine("SELECT j.*, c.CCounter as OldCustomerId")
        ' First branch: job items whose customer has a parent that exists in tblCustomer. The join
        ' to p only filters rows and adds no columns.
        vSQL.AppendLine("FROM (tblJobItem AS j INNER JOIN tblCustomer c on j.CListID = c.CListID)")
        vSQL.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        ' BETWEEN is inclusive, so start 1 and stop 500 take JICounter values 1 through 500. The
        ' bounds are concatenated into the SQL text as they are.
        vSQL.AppendLine("where j.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")
        vSQL.AppendLine("union all")
        ' Second branch: job items whose customer has no parent. A job item with no matching
        ' customer, or whose customer names a parent missing from tblCustomer, is returned by
        ' neither branch.
        vSQL.AppendLine("SELECT j.*, c.CCounter as OldCustomerId")
        vSQL.AppendLine("FROM tblJobItem AS j INNER JOIN tblCustomer c on j.CListID = c.CListID")
        vSQL.AppendLine("WHERE c.CParentRefID is null and j.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & ";")

        Return vSQL.ToString

    End Function
    Protected Overrides Function Get_Field_List() As System.Collections.Hashtable
        Dim vField_List As New Hashtable
        Dim vEnumerator As System.Collections.IEnumerator
        ' The 1 = 2 filter returns no rows but the full column set. The added 0 as OldCustomerId
        ' mirrors the extra column Select_Data_Sql produces, so that column gets a mapping too.
        Dim vSql As String = "select top 1 *, 0 as OldCustomerId from [" & Me.TableName & "] where 1 = 2"

        Using vData As DataTable = m_Source.Execute_DataTable(vSql)
            vEnumerator = vData.Columns.GetEnumerator
            Do While vEnumerator.MoveNext = True
                Dim vColumn As DataColumn = vEnumerator.Current
                Select Case vColumn.ColumnName
                    ' CListID is paired with an empty name, JICounter with OldJICounter, and every
                    ' other column, OldCustomerId included, with its own name.
                    Case "CListID"
                        vField_List.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, ""))
                    Case "JICounter"
                        vField_List.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, "OldJICounter"))
                    Case Else
                        vField_List.Add(vColumn.ColumnName, New TxField(vColumn.ColumnName, vColumn.ColumnName))
                End Select
            Loop
        End Using

        Return vField_List
    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim vSQL As New StringBuilder

        vSQL.AppendLine("update tblJobItem set CustomerId = cu.CustomerId")
        ' Example: a job item with OldCustomerId 42 takes the CustomerId of the tblCustomer row
        ' whose OldCustomerId is 42. Rows with no match keep a null CustomerId, and that makes the
        ' NOT NULL alter in Indexes_And_Foreign_Keys fail.
        vSQL.AppendLine("from tblJobItem as co inner join tblCustomer as cu on co.OldCustomerId = cu.OldCustomerId;")

        Return vSQL.ToString
    End Function
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim vSQL As New StringBuilder

        ' The indexes are dropped before their columns because SQL Server will not drop a column
        ' that an index still uses.
        vSQL.AppendLine("DROP INDEX IX_tblJobItem_OldCustomerId ON tblJobItem;")
        vSQL.AppendLine("DROP INDEX IX_tblJobItem_OldProspectId ON tblJobItem;")
        vSQL.AppendLine("DROP INDEX IX_tblJobItem_OldJICounter ON tblJobItem;")
        vSQL.AppendLine("alter table tblJobItem drop column OldCustomerId;")
        vSQL.AppendLine("alter table tblJobItem drop column OldProspectId;")
        vSQL.AppendLine("alter table tblJobItem drop column OldJICounter;")
        ' CustomerId becomes NOT NULL before the foreign key is added. WITH CHECK validates the
        ' existing rows, and the CHECK CONSTRAINT line keeps the key enabled.
        vSQL.AppendLine("alter table tblJobItem alter column CustomerId [uniqueidentifier] NOT NULL;")
        vSQL.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblJobItem_CustomerId] ON [dbo].[tblJobItem] ([CustomerId] ASC) ON [PRIMARY];")
        vSQL.AppendLine("ALTER TABLE [dbo].[tblJobItem]  WITH CHECK ADD  CONSTRAINT [FK_tblJobItem_tblCustomer] FOREIGN KEY([CustomerId])")
        vSQL.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        vSQL.AppendLine("ALTER TABLE [dbo].[tblJobItem] CHECK CONSTRAINT [FK_tblJobItem_tblCustomer];")

        Return vSQL.ToString
    End Function


End Class
