' Migrates equipment rows from the source database into a rebuilt tblEquipment on the target,
' replacing each row's old customer link with the customer's uniqueidentifier. Create_Table_Sql
' first makes sure fnAccessGuidStr exists, then builds the table with a temporary integer
' OldCustomerId column. Get_Field_List and Select_Data_Sql carry the customer's CCounter into that
' column in ECounter-range batches. Finally_Do_This then resolves CustomerId through
' tblCustomer.OldCustomerId. Indexes_And_Foreign_Keys drops OldCustomerId, so the update has to
' run before it.
Imports System.Text
Imports ObraVan.Helper

Public Class tblEquipment
    Inherits TableBase

    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblEquipment", pSource, pTarget)
        ' Names the stored procedure and views that the base class tracks as depending on this
        ' table.
        Me.DependentProcs.Add("uspSearchEquipment")
        Me.DependentViews.Add("vwCustomerEquipmentAndSubEquipment")
        Me.DependentViews.Add("vwSearchEquipment")
        ' Select_Data_Sql filters each batch on this column between m_CounterStart and
        ' m_CounterStop.
        m_CounterField = "ECounter"
        UseDefaultIfNull = True
    End Sub

    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Drop_Object()

        'a computed column in tblEquipment is dependent upon a function so we need to create the function now.
        'the safe way to do this is let the function get created automatically when it is called.
        Dim xDBRef As Database
        ' The function is built only when missing, and Nothing is passed as the source because the
        ' function carries no data to copy.
        If m_Target.Function_Exists("fnAccessGuidStr") = False Then
            xDBRef = Nothing
            Dim xTable As TableBase = New fnAccessGuidStr(xDBRef, m_Target)
            Dim xSql As String = xTable.Create_Table_Sql("99.99.99")
            ' The script runs only when the function object returns a non-blank script.
            If String.IsNullOrWhiteSpace(xSql) = False Then
                m_Target.Execute_Sql(xSql)
            End If
        End If

        Dim xSql1 As New StringBuilder

        xSql1.AppendLine("SET ANSI_NULLS ON;")
        xSql1.AppendLine("SET QUOTED_IDENTIFIER ON;")
        xSql1.AppendLine("CREATE TABLE [dbo].[tblEquipment](")
        xSql1.AppendLine("    [Id] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblEquipment_Id] DEFAULT (newid()),")
        xSql1.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        xSql1.AppendLine("    [EItem] [nvarchar](255) NULL,")
        xSql1.AppendLine("    [EDescription] [nvarchar](max) NULL,")
        xSql1.AppendLine("    [ETypeId] [uniqueidentifier] NULL,")
        xSql1.AppendLine("    [EGroupId] [uniqueidentifier] NULL,")
        xSql1.AppendLine("    [ELocation] [nvarchar](50) NULL,")
        xSql1.AppendLine("    [EModel] [nvarchar](50) NULL,")
        xSql1.AppendLine("    [ESerial] [nvarchar](50) NULL,")
        xSql1.AppendLine("    [EInstallDate] [datetime] NULL,")
        xSql1.AppendLine("    [EWarrantyExpires] [datetime] NULL,")
        xSql1.AppendLine("    [EStatus] [nvarchar](50) NULL,")
        xSql1.AppendLine("    [ENotes] [nvarchar](max) NULL,")
        ' Adds twelve user-defined text columns, EUDF1 through EUDF12, each nullable
        ' nvarchar(255).
        For xCntr As Integer = 1 To 12
            xSql1.AppendLine("    [EUDF" & xCntr.ToString & "] [nvarchar](255) NULL,")
        Next
        xSql1.AppendLine("    [EQuantity] [float] NOT NULL CONSTRAINT [DF_tblEquipment_EQuantity] DEFAULT ((0)),")
        xSql1.AppendLine("    [ERate] [decimal](18, 7) NOT NULL CONSTRAINT [DF_tblEquipment_ERate] DEFAULT ((0)),")
        xSql1.AppendLine("    [ELastServiceDate] [datetime] NULL,")
        xSql1.AppendLine("    [ENextServiceDate] [datetime] NULL,")
        xSql1.AppendLine("    Inactive smallint NOT NULL CONSTRAINT DF_tblEquipment_Inactive DEFAULT ((0)),")
        xSql1.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        xSql1.AppendLine("    [OldCustomerId] [int] NULL,") 'temp field for update work. will drop at end.
        xSql1.AppendLine("    CONSTRAINT [PK_tblEquipment] PRIMARY KEY CLUSTERED ([Id] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        ' Indexing the temporary column speeds the join on OldCustomerId in Finally_Do_This's
        ' update.
        xSql1.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipment_OldCustomerId] ON [dbo].[tblEquipment] ([OldCustomerId] ASC) ON [PRIMARY];")

        Return xSql1.ToString

    End Function

    Protected Overrides Function Get_Field_List() As Hashtable
        Dim xHash As New Hashtable
        ' The condition 1 = 2 returns no rows, only the column schema. The extra "0 as
        ' OldCustomerId" makes the mapping include the column that Select_Data_Sql fills from
        ' c.CCounter.
        Dim xSql As String = "select top 1 *, 0 as OldCustomerId from [" & TableName & "] where 1 = 2"
        Using xTable As DataTable = m_Source.Execute_DataTable(xSql)
            For Each xColumn As DataColumn In xTable.Columns
                Select Case xColumn.ColumnName
                    Case "CListID", "ECounter"
                        'They need to continue to exist in the new version but we really do not care about them anymore. 
                        'fix these two by only having a target field for them and one with a default value with no source field.
                        xHash.Add(xColumn.ColumnName, New TxField(xColumn.ColumnName, String.Empty))
                    Case Else
                        ' Every other source column maps to a target column of the same name.
                        xHash.Add(xColumn.ColumnName, New TxField(xColumn.ColumnName, xColumn.ColumnName))
                End Select
            Next
        End Using

        Return xHash

    End Function
    Protected Overrides Function Select_Data_Sql() As String
        Dim xSql As New StringBuilder

        ' The first branch keeps equipment whose customer has a parent that is itself found in
        ' tblCustomer. The second keeps equipment whose customer has a null CParentRefID. Both
        ' branches label the customer's CCounter as OldCustomerId.
        xSql.AppendLine("SELECT e.*, c.CCounter AS OldCustomerId")
        xSql.AppendLine("FROM (tblEquipment AS e INNER JOIN tblCustomer AS c ON e.CListID = c.CListID)")
        xSql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        ' With m_CounterStart = 1 and m_CounterStop = 500 this reads "between 1 and 500", which is
        ' inclusive at both ends. The same range is repeated in the second branch so each batch
        ' covers one ECounter window.
        xSql.AppendLine("where e.[" & m_CounterField & "] between " & CStr(m_CounterStart) & " and " & CStr(m_CounterStop) & "")
        xSql.AppendLine("union all")
        xSql.AppendLine("SELECT e.*, c.CCounter AS OldCustomerId")
        xSql.AppendLine("FROM tblEquipment AS e INNER JOIN tblCustomer AS c ON e.CListID = c.CListID")
        xSql.AppendLine("WHERE c.CParentRefID is null and e.[" & m_CounterField & "] between " & CStr(m_CounterStart) & " and " & CStr(m_CounterStop) & ";")

        Return xSql.ToString

    End Function

    Public Overrides Function Finally_Do_This() As String
        Dim xSql As New StringBuilder
        'This is going to be a big update and will take a long time. 
        xSql.AppendLine("update tblEquipment set CustomerId = cu.CustomerId")
        ' The match depends on tblCustomer on the target already holding OldCustomerId values.
        ' Equipment with no matching customer keeps a null CustomerId, which then makes the NOT
        ' NULL change in Indexes_And_Foreign_Keys fail.
        xSql.AppendLine("from tblEquipment as co inner join tblCustomer as cu on co.OldCustomerId = cu.OldCustomerId;")

        Return xSql.ToString()
    End Function

    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim xSql As New StringBuilder

        ' The index must go before the column, because SQL Server will not drop a column that an
        ' index still uses.
        xSql.AppendLine("DROP INDEX IX_tblEquipment_OldCustomerId ON tblEquipment;")
        xSql.AppendLine("alter table tblEquipment drop column OldCustomerId;")
        ' CustomerId can be made required only after Finally_Do_This has filled it for every row.
        xSql.AppendLine("alter table tblEquipment alter column CustomerId [uniqueidentifier] NOT NULL;")
        xSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipment_CustomerId] ON [dbo].[tblEquipment] ([CustomerId] ASC) ON [PRIMARY];")
        xSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipment_ETypeId] ON [dbo].[tblEquipment] ([ETypeId] ASC) ON [PRIMARY];")
        xSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipment_EGroupId] ON [dbo].[tblEquipment] ([EGroupId] ASC) ON [PRIMARY];")

        ' WITH CHECK validates existing rows when the key is added, and the following CHECK
        ' CONSTRAINT leaves it enabled. Any CustomerId, ETypeId or EGroupId without a parent row
        ' makes these statements fail.
        xSql.AppendLine("ALTER TABLE [dbo].[tblEquipment]  WITH CHECK ADD  CONSTRAINT [FK_tblEquipment_tblCustomer] FOREIGN KEY([CustomerId])")
        xSql.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        xSql.AppendLine("ALTER TABLE [dbo].[tblEquipment] CHECK CONSTRAINT [FK_tblEquipment_tblCustomer];")

        xSql.AppendLine("ALTER TABLE [dbo].[tblEquipment]  WITH CHECK ADD  CONSTRAINT [FK_tblEquipment_tblSetupEquipmentType] FOREIGN KEY([ETypeId])")
        xSql.AppendLine("REFERENCES [dbo].[tblSetupEquipmentType]([Id]);")
        xSql.AppendLine("ALTER TABLE [dbo].[tblEquipment] CHECK CONSTRAINT [FK_tblEquipment_tblSetupEquipmentType];")

        xSql.AppendLine("ALTER TABLE [dbo].[tblEquipment]  WITH CHECK ADD  CONSTRAINT [FK_tblEquipment_tblEquipmentGroup] FOREIGN KEY([EGroupId])")
        xSql.AppendLine("REFERENCES [dbo].[tblEquipmentGroup]([Id]);")
        xSql.AppendLine("ALTER TABLE [dbo].[tblEquipment] CHECK CONSTRAINT [FK_tblEquipment_tblEquipmentGroup];")

        ' These persisted computed columns call fnAccessGuidStr, which is why Create_Table_Sql
        ' ensures that function exists before the table is built.
        xSql.AppendLine("alter table dbo.tblEquipment add CustomerLink AS (dbo.fnAccessGuidStr(CustomerId)) PERSISTED;")
        xSql.AppendLine("alter table dbo.tblEquipment add EquipmentLink AS (dbo.fnAccessGuidStr(Id)) PERSISTED;")
        ' EquipmentLink is indexed as unique while CustomerLink is not, since many equipment rows
        ' can share one customer.
        xSql.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblEquipment_EquipmentLink] ON [dbo].[tblEquipment] ([EquipmentLink] ASC) ON [PRIMARY];")
        xSql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblEquipment_CustomerLink] ON [dbo].[tblEquipment] ([CustomerLink] ASC) ON [PRIMARY];")

        Return xSql.ToString
    End Function
End Class
