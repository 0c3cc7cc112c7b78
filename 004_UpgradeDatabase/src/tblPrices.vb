' Copies price-break rows and their absolute-quantity rows from a source database into GUID-keyed
' target tables, one class per table on a common TableBase. Each class supplies a create script, a
' source-to-target column map read from the source schema, and a select over the source that joins
' the parent table so each row carries the parent's integer counter. Rows are written with those
' counters in temporary int columns. Finally_Do_This then turns the counters into GUID keys by
' joining on them. Indexes_And_Foreign_Keys drops the temporary columns and adds the real indexes
' and foreign keys.
Imports SharedFunctions

Public Class tblPriceBreak
    Inherits TableBase

    ''' <summary>
    ''' tblPriceBreakAbsolute is listed as a dependent table because its PriceBreakId gets a foreign
    ''' key to this table's PriceBreakId.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblPriceBreak", pSource, pTarget)

        DependentTables.Add("tblPriceBreakAbsolute")
        DependentProcs.Add("uspPricingUpdate")
        UseDefaultIfNull = True

    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblPriceBreak](")
        sb.AppendLine("    [PriceBreakId] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPriceBreak_PriceBreakId]  DEFAULT (newid()),")
        ' Left nullable because it is only filled by Finally_Do_This after the rows are inserted;
        ' Indexes_And_Foreign_Keys later makes it NOT NULL.
        sb.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [ItemRef] [nvarchar](255) NOT NULL,")
        sb.AppendLine("    [PBType] [smallint] NOT NULL CONSTRAINT [DF_tblPriceBreak_PBType]  DEFAULT ((0)),")
        sb.AppendLine("    [Quantity] [float] NOT NULL CONSTRAINT [DF_tblPriceBreak_Quantity]  DEFAULT ((0)),")
        sb.AppendLine("    [BaseRate] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblPriceBreak_BaseRate]  DEFAULT ((0)),")
        sb.AppendLine("    [AdditionalRate] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblPriceBreak_AdditionalRate]  DEFAULT ((0)),")
        sb.AppendLine("    [RecordTimestamp] [datetime] NOT NULL CONSTRAINT [DF_tblPriceBreak_RecordTimestamp]  DEFAULT (getdate()),")
        ' OldCustomerId and OldPriceBreakId hold the source integer counters during the copy.
        ' Their indexes serve the joins in Finally_Do_This here and in tblPriceBreakAbsolute, and
        ' both columns are dropped afterwards.
        sb.AppendLine("    [OldCustomerId] [int] NULL,")
        sb.AppendLine("    [OldPriceBreakId] [int] NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblPriceBreak] PRIMARY KEY CLUSTERED ([PriceBreakId] ASC)) ON [PRIMARY]")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPriceBreak_OldCustomerId] ON [dbo].[tblPriceBreak] ([OldCustomerId] ASC) ON [PRIMARY];")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPriceBreak_OldPriceBreakId] ON [dbo].[tblPriceBreak] ([OldPriceBreakId] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        Dim tableFields As New Hashtable
        ' The false WHERE returns only the column schema. The extra 0 AS columns add the names
        ' that Select_Data_Sql produces by join or alias, so the map has an entry for each column
        ' the select returns.
        Dim sql As String = "select top 1 *, 0 as CCounter, 0 as Quantity, 0 as BaseRate, 0 as AdditionalRate, 0 as RecordTimestamp from [" & TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In dt.Columns
                Select Case DirectCast(dc, DataColumn).ColumnName
                    Case "CCounter"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "OldCustomerId"))
                    Case "PBCounter"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "OldPriceBreakId"))
                    Case "PBItemRef"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "ItemRef"))
                    ' CListID only serves the customer join, and the PBProgressive columns come
                    ' back under the aliases Quantity, BaseRate and AdditionalRate, so the raw
                    ' names get an empty target.
                    Case "CListID",
                         "PBProgressiveBaseQty",
                         "PBProgressiveBaseRate",
                         "PBProgressiveAddRate"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    ' Other columns keep their name in the target, including the aliased Quantity,
                    ' BaseRate, AdditionalRate and RecordTimestamp entries.
                    Case Else
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return tableFields

    End Function

    Protected Overrides Function Select_Data_Sql() As String
        Dim sb As New System.Text.StringBuilder

        ' CCounter comes from the joined tblCustomer, so a price break whose CListID matches no
        ' customer is left out.
        sb.AppendLine("SELECT pb.PBCounter, c.CCounter, pb.PBItemRef, pb.PBType,")
        sb.AppendLine("  pb.PBProgressiveBaseQty AS Quantity, pb.PBProgressiveBaseRate AS BaseRate,")
        sb.AppendLine("  pb.PBProgressiveAddRate AS AdditionalRate,")
        ' dateadd with interval 'n' adds minutes to today's date, giving each row a distinct
        ' timestamp in counter order: PBCounter 90 gives today at 01:30.
        sb.AppendLine("  dateadd('n',pb.PBCounter,Date()) AS RecordTimestamp")
        sb.AppendLine("FROM (tblPriceBreak AS pb INNER JOIN tblCustomer c on pb.CListID = c.CListID)")

        Return sb.ToString
    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim sb As New System.Text.StringBuilder

        ' Replaces each row's source customer counter with the GUID of the customer carrying the
        ' same OldCustomerId; a row with no match keeps a null CustomerId.
        sb.AppendLine("update tblPriceBreak set CustomerId = cu.CustomerId")
        sb.AppendLine("from tblPriceBreak as pb inner join tblCustomer as cu on pb.OldCustomerId = cu.OldCustomerId;")

        Return sb.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sb As New System.Text.StringBuilder

        ' The temporary indexes must go before their columns can be dropped. OldPriceBreakId has
        ' to outlive tblPriceBreakAbsolute's Finally_Do_This, which joins on it.
        sb.AppendLine("DROP INDEX IX_tblPriceBreak_OldCustomerId ON tblPriceBreak;")
        sb.AppendLine("DROP INDEX IX_tblPriceBreak_OldPriceBreakId ON tblPriceBreak;")
        sb.AppendLine("alter table tblPriceBreak drop column OldCustomerId;")
        sb.AppendLine("alter table tblPriceBreak drop column OldPriceBreakId;")
        ' Fails if Finally_Do_This left any CustomerId null, so it has to come after that update.
        sb.AppendLine("alter table tblPriceBreak alter column CustomerId [uniqueidentifier] NOT NULL;")

        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPriceBreak_CustomerId] ON [dbo].[tblPriceBreak] ([CustomerId] ASC) ON [PRIMARY];")
        ' WITH CHECK validates the existing rows against tblCustomer, and CHECK CONSTRAINT leaves
        ' the key enabled.
        sb.AppendLine("ALTER TABLE [dbo].[tblPriceBreak]  WITH CHECK ADD  CONSTRAINT [FK_tblPriceBreak_tblCustomer] FOREIGN KEY([CustomerId])")
        sb.AppendLine("    REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPriceBreak] CHECK CONSTRAINT [FK_tblPriceBreak_tblCustomer];")

        Return sb.ToString
    End Function
End Class

Public Class tblPriceBreakAbsolute
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblPriceBreakAbsolute", pSource, pTarget)

        DependentProcs.Add("uspPricingUpdate")
        UseDefaultIfNull = True
    End Sub

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
        Dim sb As New System.Text.StringBuilder

        Drop_Object()

        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sb.AppendLine("CREATE TABLE [dbo].[tblPriceBreakAbsolute](")
        ' Id takes a new GUID by default because the source ACounter is not copied; PriceBreakId
        ' stays null until Finally_Do_This fills it.
        sb.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblPriceBreakAbsolute_Id] DEFAULT (newid()),")
        sb.AppendLine("    [PriceBreakId] [uniqueidentifier] NULL,")
        sb.AppendLine("    [Quantity] [float] NOT NULL CONSTRAINT [DF_tblPriceBreakAbsolute_Quantity] DEFAULT ((0)),")
        sb.AppendLine("    [AbsoluteRate] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblPriceBreakAbsolute_AbsoluteRate] DEFAULT ((0)),")
        sb.AppendLine("    [RecordTimestamp] [datetime] NOT NULL CONSTRAINT [DF_tblPriceBreakAbsolute_RecordTimestamp] DEFAULT (getdate()),")
        sb.AppendLine("    [OldPriceBreakId] [int] NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblPriceBreakAbsolute] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY]")
        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPriceBreakAbsolute_OldPriceBreakId] ON [dbo].[tblPriceBreakAbsolute] ([OldPriceBreakId] ASC) ON [PRIMARY];")

        Return sb.ToString
    End Function

    Protected Overrides Function Get_Field_List() As Hashtable

        Dim tableFields As New Hashtable
        ' Only RecordTimestamp is added, because Select_Data_Sql returns pba.* plus that computed
        ' column.
        Dim sql As String = "select top 1 *, 0 as RecordTimestamp from [" & TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sql)
            For Each dc As DataColumn In dt.Columns
                Select Case DirectCast(dc, DataColumn).ColumnName
                    ' ACounter has no target, PBCounter goes into OldPriceBreakId, and the
                    ' AAbsolute columns are renamed.
                    Case "ACounter"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, String.Empty))
                    Case "PBCounter"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "OldPriceBreakId"))
                    Case "AAbsoluteQty"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "Quantity"))
                    Case "AAbsoluteRate"
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, "AbsoluteRate"))
                    Case Else
                        tableFields.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select
            Next
        End Using

        Return tableFields

    End Function

    Protected Overrides Function Select_Data_Sql() As String
        Dim sb As New System.Text.StringBuilder

        ' The inner join drops absolute rows whose PBCounter has no price break. The timestamp is
        ' today plus ACounter minutes, so ACounter 5 gives 00:05.
        sb.AppendLine("SELECT pba.*,")
        sb.AppendLine("  dateadd('n',pba.ACounter,Date()) AS RecordTimestamp")
        sb.AppendLine("FROM tblPriceBreak AS pb INNER JOIN tblPriceBreakAbsolute AS pba ON pb.PBCounter = pba.PBCounter")

        Return sb.ToString
    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim sb As New System.Text.StringBuilder

        ' Resolves each row's source price-break counter to the GUID of the copied tblPriceBreak
        ' row with the same OldPriceBreakId.
        sb.AppendLine("update tblPriceBreakAbsolute set PriceBreakId = pb.PriceBreakId")
        sb.AppendLine("from tblPriceBreak as pb inner join tblPriceBreakAbsolute as pba on pb.OldPriceBreakId = pba.OldPriceBreakId;")

        Return sb.ToString
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sb As New System.Text.StringBuilder

        sb.AppendLine("DROP INDEX IX_tblPriceBreakAbsolute_OldPriceBreakId ON tblPriceBreakAbsolute;")
        sb.AppendLine("alter table tblPriceBreakAbsolute drop column OldPriceBreakId;")
        ' Fails unless every row matched a price break in Finally_Do_This.
        sb.AppendLine("alter table tblPriceBreakAbsolute alter column PriceBreakId [uniqueidentifier] NOT NULL;")

        sb.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblPriceBreakAbsolute_PriceBreakId] ON [dbo].[tblPriceBreakAbsolute] ([PriceBreakId] ASC) ON [PRIMARY];")
        sb.AppendLine("ALTER TABLE [dbo].[tblPriceBreakAbsolute]  WITH CHECK ADD  CONSTRAINT [FK_tblPriceBreakAbsolute_tblPriceBreak] FOREIGN KEY([PriceBreakId])")
        sb.AppendLine("    REFERENCES [dbo].[tblPriceBreak]([PriceBreakId]);")
        sb.AppendLine("ALTER TABLE [dbo].[tblPriceBreakAbsolute] CHECK CONSTRAINT [FK_tblPriceBreakAbsolute_tblPriceBreak];")

        Return sb.ToString
    End Function
End Class
