' Migrates the tblHistory table from the source database into a target table keyed by GUIDs.
' Create_Table_Sql builds the target schema with temporary integer OldCustomerId, OldParentId and
' OldHistoryId columns, Get_Field_List maps source columns onto it, and Select_Data_Sql reads one
' HCounter range of source rows per call. Build_Sql_For_Field adjusts CJobStatus and keeps null
' values away from the base builder. Finally_Do_This turns the old integer ids into CustomerId and
' ParentId GUIDs. Indexes_And_Foreign_Keys then drops the temporary columns and adds the final
' indexes and foreign keys, so it must come after that update.
Imports System.Text
''' <summary>Handle tblHistory</summary>
Public Class tblHistory
    Inherits TableBase

#Region "Constructor"

    ''' <summary>
    ''' Passes the table name and both databases to the base constructor, records the child tables,
    ''' views and procedure named below in the base class lists, and sets the base UseDefaultIfNull
    ''' flag.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblHistory", pSource, pTarget)
        DependentTables.Add("tblHistoryCommission")
        DependentTables.Add("tblHistoryItem")
        DependentTables.Add("tblHistoryAssigns")
        DependentTables.Add("tblHistoryAssetUsage")
        DependentViews.Add("vwLastServiceDate")
        DependentViews.Add("vwGetHistoryItemTotals")
        DependentProcs.Add("uspAppendHistory")
        UseDefaultIfNull = True

        'set a specific counter field for history
        m_CounterField = "HCounter"

    End Sub

#End Region

#Region "Method Overrides"

    ''' <summary>
    ''' Returns the CREATE script for the target table and its three temporary indexes. Drop_Object
    ''' runs as soon as this method is called and is not part of the returned text, so building the
    ''' script already acts on the target.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String
        Dim sql As New StringBuilder

        ' Remove the table and all associated indexes and constraints
        Drop_Object()

        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        sql.AppendLine("CREATE TABLE [dbo].[tblHistory](")
        ' HistoryId gets a fresh GUID from newid() whenever an insert supplies no value for it.
        sql.AppendLine("    [HistoryId] [uniqueidentifier] NOT NULL CONSTRAINT [DF_tblHistory_HistoryId] DEFAULT (newid()),")
        sql.AppendLine("    [CustomerId] [uniqueidentifier] NULL,")
        sql.AppendLine("    [ParentId] [uniqueidentifier] NULL,")
        sql.AppendLine("    [CListID] [nvarchar](50) NOT NULL,")
        sql.AppendLine("    [CName] [nvarchar](255) NULL,")
        sql.AppendLine("    [CClass] [nvarchar](255) NULL,")
        sql.AppendLine("    [CCompanyName] [nvarchar](100) NULL,")
        sql.AppendLine("    [CSalutation] [nvarchar](16) NULL,")
        sql.AppendLine("    [CFirstName] [nvarchar](100) NULL,")
        sql.AppendLine("    [CMiddleName] [nvarchar](5) NULL,")
        sql.AppendLine("    [CLastName] [nvarchar](100) NULL,")
        sql.AppendLine("    [CBAddr1] [nvarchar](255) NULL,")
        sql.AppendLine("    [CBAddr2] [nvarchar](255) NULL,")
        sql.AppendLine("    [CBAddr3] [nvarchar](255) NULL,")
        sql.AppendLine("    [CBAddr4] [nvarchar](255) NULL,")
        sql.AppendLine("    [CBCity] [nvarchar](255) NULL,")
        sql.AppendLine("    [CBState] [nvarchar](255) NULL,")
        sql.AppendLine("    [CBPostalCode] [nvarchar](30) NULL,")
        sql.AppendLine("    [CBCountry] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSAddr1] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSAddr2] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSAddr3] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSAddr4] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSCity] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSState] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSPostalCode] [nvarchar](30) NULL,")
        sql.AppendLine("    [CSCountry] [nvarchar](255) NULL,")
        sql.AppendLine("    [CPhone] [nvarchar](30) NULL,")
        sql.AppendLine("    [CAltPhone] [nvarchar](30) NULL,")
        sql.AppendLine("    [CFax] [nvarchar](30) NULL,")
        sql.AppendLine("    [CEMail] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSEMail] [nvarchar](255) NULL,")
        sql.AppendLine("    [CContact] [nvarchar](41) NULL,")
        sql.AppendLine("    [CAltContact] [nvarchar](41) NULL,")
        sql.AppendLine("    [CTypeRef] [nvarchar](255) NULL,")
        sql.AppendLine("    [CTermsRef] [nvarchar](255) NULL,")
        sql.AppendLine("    [CSalesRepRef] [nvarchar](5) NULL,")
        ' A column declared NOT NULL with a DEFAULT, like this one, takes that default when an
        ' insert omits it; Build_Sql_For_Field builds no SQL for fields whose value is null.
        sql.AppendLine("    [CPreferredSendMethod] [nvarchar](6) NOT NULL CONSTRAINT [DF_tblHistory_CPreferredSendMethod] DEFAULT (('None')),")
        sql.AppendLine("    [CSalesTaxCodeRef] [nvarchar](3) NULL,")
        sql.AppendLine("    [CItemSalesTaxRef] [nvarchar](255) NULL,")
        sql.AppendLine("    [CResaleNumber] [nvarchar](16) NULL,")
        sql.AppendLine("    [CAccountNumber] [nvarchar](99) NULL,")
        sql.AppendLine("    [CCreditLimit] [decimal](18, 4) NOT NULL CONSTRAINT [DF_tblHistory_CCreditLimit] DEFAULT ((0)),")
        sql.AppendLine("    [CNote] [nvarchar](max) NULL,")
        sql.AppendLine("    [CJobStatus] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_CJobStatus] DEFAULT ((0)),")
        sql.AppendLine("    [CJobStartDate] [datetime] NULL,")
        sql.AppendLine("    [CJobProjEndDate] [datetime] NULL,")
        sql.AppendLine("    [CJobEndDate] [datetime] NULL,")
        sql.AppendLine("    [CJobPO] [nvarchar](255) NULL,")
        sql.AppendLine("    [CJobCustPO] [nvarchar](50) NULL,")
        sql.AppendLine("    [CJobDesc] [nvarchar](99) NULL,")
        sql.AppendLine("    [CJobTypeRef] [nvarchar](255) NULL,")
        sql.AppendLine("    [CJobInvoice] [nvarchar](50) NULL,")
        sql.AppendLine("    [CJobInstructions] [nvarchar](max) NULL,")
        sql.AppendLine("    [raldaViaNote] [nvarchar](max) NULL,")
        sql.AppendLine("    [CMemo] [nvarchar](max) NULL,")
        sql.AppendLine("    [CTargetPest] [nvarchar](50) NULL,")
        sql.AppendLine("    [CMktgAllow] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_CMktgAllow] DEFAULT ((-1)),")
        sql.AppendLine("    [CMktgCampaign] [nvarchar](50) NULL,")
        sql.AppendLine("    [CompleteUser] [nvarchar](50) NULL,")
        sql.AppendLine("    [CompleteDate] [datetime] NULL,")
        sql.AppendLine("    [CompleteStart] [datetime] NULL,")
        sql.AppendLine("    [CompleteEnd] [datetime] NULL,")
        sql.AppendLine("    [CompleteRecur] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_SchedRecur] DEFAULT ((0)),")
        sql.AppendLine("    [CompleteRecurOpt1] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_SchedRecurOpt1] DEFAULT ((0)),")
        sql.AppendLine("    [CompleteRecurOpt2] [nvarchar](255) NULL,")
        sql.AppendLine("    [CompleteRecurDesc] [nvarchar](255) NULL,")
        sql.AppendLine("    [ScheduledStart] [datetime] NULL,")
        sql.AppendLine("    [ScheduledEnd] [datetime] NULL,")
        ' Adds CUDF1 through CUDF12 as twelve nullable nvarchar(255) columns, and the next loop
        ' adds JUDF1 through JUDF12 the same way. Each line ends in a comma because more columns
        ' follow.
        For i As Integer = 1 To 12
            sql.AppendLine("    [CUDF" & i.ToString & "] [nvarchar](255) NULL,")
        Next
        For i As Integer = 1 To 12
            sql.AppendLine("    [JUDF" & i.ToString & "] [nvarchar](255) NULL,")
        Next
        sql.AppendLine("    [CJobBillType] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_CJobBillType] DEFAULT ((0)),")
        sql.AppendLine("    [CJobBillTypePosted] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_CJobBillType1] DEFAULT ((0)),")
        sql.AppendLine("    [TmTravelStart] [datetime] NULL,")
        sql.AppendLine("    [TmTravelEnd] [datetime] NULL,")
        sql.AppendLine("    [TmTravelMins] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_TmTravelMins] DEFAULT ((0)),")
        sql.AppendLine("    [TmTravelDesc] [nvarchar](50) NULL,")
        sql.AppendLine("    [TmJobStart] [datetime] NULL,")
        sql.AppendLine("    [TmJobEnd] [datetime] NULL,")
        sql.AppendLine("    [TmJobMins] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_TmJobMins] DEFAULT ((0)),")
        sql.AppendLine("    [TmJobDesc] [nvarchar](50) NULL,")
        sql.AppendLine("    [TmOtherStart] [datetime] NULL,")
        sql.AppendLine("    [TmOtherEnd] [datetime] NULL,")
        sql.AppendLine("    [TmOtherMins] [smallint] NOT NULL CONSTRAINT [DF_tblHistory_TmOtherMins] DEFAULT ((0)),")
        sql.AppendLine("    [TmOtherDesc] [nvarchar](50) NULL,")
        sql.AppendLine("    [CLocation] [nvarchar](50) NULL,")
        sql.AppendLine("    [CMapCode] [nvarchar](50) NULL,")
        sql.AppendLine("    [CSignature] [nvarchar](max) NULL,")
        sql.AppendLine("    [HistoryTimestamp] [datetime] NOT NULL CONSTRAINT [DF_tblHistory_HistoryTimestamp] DEFAULT (getdate()),")
        sql.AppendLine("    [PostedBy] [nvarchar](50) NULL,")
        sql.AppendLine("    [CPriceLevel] [nvarchar](50) NULL,")
        sql.AppendLine("    GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblHistory_GlobalTaxCalc DEFAULT ((0)),")
        sql.AppendLine("    TxnId nvarchar(50) NULL,")
        sql.AppendLine("    TxnType nvarchar(50) NULL,")
        sql.AppendLine("    TxnDate datetime NULL,")
        sql.AppendLine("    TxnDueDate datetime NULL,")
        sql.AppendLine("    TxnSubtotal decimal(18, 4) NOT NULL CONSTRAINT DF_tblHistory_TxnSubtotal DEFAULT ((0)),")
        sql.AppendLine("    TxnSalesTaxTotal decimal(18, 4) NOT NULL CONSTRAINT DF_tblHistory_TxnSalesTaxTotal DEFAULT ((0)),")
        sql.AppendLine("    TxnIsPending smallint NOT NULL CONSTRAINT DF_tblHistory_TxnIsPending DEFAULT ((0)),")
        sql.AppendLine("    TxnBalanceRemaining decimal(18, 4) NOT NULL CONSTRAINT DF_tblHistory_TxnBalanceRemaining DEFAULT ((0)),")
        sql.AppendLine("    TxnAppliedAmount decimal(18, 4) NOT NULL CONSTRAINT DF_tblHistory_TxnAppliedAmount DEFAULT ((0)),")
        sql.AppendLine("    TxnNotFound smallint NOT NULL CONSTRAINT DF_tblHistory_TxnNotFound DEFAULT ((0)),")
        sql.AppendLine("    CARAccount nvarchar(255) NULL,")
        sql.AppendLine("    JobException nvarchar(40) NULL,")
        ' timestamp is a server-maintained rowversion, so SQL Server sets it on every insert and
        ' update and rejects explicit values.
        sql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        ' The three integer Old columns hold the source counters that Finally_Do_This joins on;
        ' Indexes_And_Foreign_Keys drops them and their indexes again.
        sql.AppendLine("    [OldCustomerId] [int] NULL,")
        sql.AppendLine("    [OldParentId] [int] NULL,")
        sql.AppendLine("    [OldHistoryId] [int] NULL,")
        ' The clustered primary key on HistoryId closes the column list, and TEXTIMAGE_ON places
        ' the nvarchar(max) columns on the PRIMARY filegroup.
        sql.AppendLine("    CONSTRAINT [PK_tblHistory] PRIMARY KEY CLUSTERED ([HistoryId] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        ' These indexes support the joins on the Old columns, both in this table's Finally_Do_This
        ' and in the child tables' updates that join tblHistory on OldHistoryId.
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistory_OldCustomerId] ON [dbo].[tblHistory] ([OldCustomerId] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistory_OldParentId] ON [dbo].[tblHistory] ([OldParentId] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistory_OldHistoryId] ON [dbo].[tblHistory] ([OldHistoryId] ASC) ON [PRIMARY];")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Reads source history rows in two UNION ALL branches that add an OldParentId column. The
    ''' first branch keeps rows whose customer's CParentRefID matches another customer's CListID and
    ''' takes that parent's CCounter. The second keeps rows whose customer has no CParentRefID and
    ''' sets 0. A row whose customer is missing, or whose CParentRefID matches no CListID, appears
    ''' in neither branch.
    ''' </summary>
    Protected Overrides Function Select_Data_Sql() As String
        Dim sql As New StringBuilder
        sql.AppendLine("SELECT h.*, p.CCounter as OldParentId")
        sql.AppendLine("FROM (tblHistory AS h INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter)")
        sql.AppendLine("    INNER JOIN tblCustomer AS p ON c.CParentRefID = p.CListID")
        ' m_CounterField, set to HCounter in the constructor, names the range column, and the
        ' bounds are concatenated straight into the text. BETWEEN includes both ends, so a start
        ' of 1 and a stop of 500 read HCounter values 1 through 500.
        sql.AppendLine("where h.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & "")
        sql.AppendLine("union all")
        ' Rows without a parent get 0 here. Finally_Do_This later matches this value against
        ' tblCustomer.OldCustomerId, so ParentId stays NULL unless some customer carries
        ' OldCustomerId 0.
        sql.AppendLine("SELECT h.*, 0 as OldParentId")
        sql.AppendLine("FROM (tblHistory AS h INNER JOIN tblCustomer AS c ON h.CCounter = c.CCounter)")
        sql.AppendLine("WHERE c.CParentRefID is null and h.[" & m_CounterField & "] between " & m_CounterStart & " and " & m_CounterStop & ";")

        Return sql.ToString
    End Function

    ''' <summary>
    ''' Builds the source-to-target column map, keyed by source column name, from the columns of an
    ''' m_Source query that returns no rows because its WHERE clause is always false. The extra "0
    ''' as OldParentId" column matches the one Select_Data_Sql adds, so that value gets a same-name
    ''' mapping to the target OldParentId column.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        ' called after the target table has been created
        ' we use the target column properties to complete the table object
        Dim rv As New Hashtable
        Dim sql As String = "select top 1 *, 0 as OldParentId from [" & TableName & "] where 1 = 2"
        Using ds As DataTable = m_Source.Execute_DataTable(sql)
            For Each c As DataColumn In ds.Columns
                Select Case c.ColumnName
                    ' The source counters land in the temporary integer columns: HCounter goes to
                    ' OldHistoryId and CCounter to OldCustomerId, and these become the join keys
                    ' for Finally_Do_This here and in the child tables.
                    Case "HCounter"
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, "OldHistoryId"))
                    Case "CCounter"
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, "OldCustomerId"))
                    ' CParentRefID gets an empty target name instead of the same-name default,
                    ' because the target has no CParentRefID column and the parent link travels
                    ' through OldParentId.
                    Case "CParentRefID"
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, ""))
                    ' Every other column maps to a target column of the same name, so each such
                    ' source column needs a matching column in the Create_Table_Sql list.
                    Case Else
                        rv.Add(c.ColumnName, New TxField(c.ColumnName, c.ColumnName))
                End Select
            Next
        End Using
        Return rv
    End Function

    ''' <summary>
    ''' Returns SQL that replaces the integer links with GUIDs. CustomerId comes from the customer
    ''' whose OldCustomerId equals this row's OldCustomerId, and ParentId is found the same way
    ''' through OldParentId. Rows without a match keep a NULL id. Because it joins on the Old
    ''' columns, it must run after tblCustomer holds its OldCustomerId values and before
    ''' Indexes_And_Foreign_Keys drops those columns.
    ''' </summary>
    Public Overrides Function Finally_Do_This() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("update tblHistory set CustomerId = cu.CustomerId")
        sb.AppendLine("from tblHistory as h inner join tblCustomer as cu on h.OldCustomerId = cu.OldCustomerId;")
        sb.AppendLine("update tblHistory set ParentId = cu.CustomerId")
        sb.AppendLine("from tblHistory as h inner join tblCustomer as cu on h.OldParentId = cu.OldCustomerId;")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Returns the SQL that finishes this table. The indexes on the temporary columns are dropped
    ''' first because SQL Server will not drop a column that an index still uses; the columns
    ''' themselves are dropped after that.
    ''' </summary>
    Protected Overrides Function Indexes_And_Foreign_Keys() As String
        Dim sql As New StringBuilder

        sql.AppendLine("DROP INDEX IX_tblHistory_OldCustomerId ON tblHistory;")
        sql.AppendLine("DROP INDEX IX_tblHistory_OldParentId ON tblHistory;")
        sql.AppendLine("DROP INDEX IX_tblHistory_OldHistoryId ON tblHistory;")
        sql.AppendLine("alter table tblHistory drop column OldCustomerId;")
        sql.AppendLine("alter table tblHistory drop column OldParentId;")
        sql.AppendLine("alter table tblHistory drop column OldHistoryId;")
        ' Making CustomerId NOT NULL fails while any row still has a NULL CustomerId after
        ' Finally_Do_This, such as a row whose OldCustomerId matched no customer. ParentId stays
        ' nullable for rows that have no parent.
        sql.AppendLine("alter table tblHistory alter column CustomerId [uniqueidentifier] NOT NULL;")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistory_CustomerId] ON [dbo].[tblHistory] ([CustomerId] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistory_CompleteDate] ON [dbo].[tblHistory] ([CompleteDate] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistory_ParentId] ON [dbo].[tblHistory] ([ParentId] ASC) ON [PRIMARY];")
        sql.AppendLine("CREATE NONCLUSTERED INDEX [IX_tblHistory_CName] ON [dbo].[tblHistory] ([CName] ASC) ON [PRIMARY];")
        ' WITH CHECK validates the existing rows against tblCustomer when the key is added, and
        ' the CHECK CONSTRAINT line after it leaves the key enabled.
        sql.AppendLine("ALTER TABLE [dbo].[tblHistory]  WITH CHECK ADD  CONSTRAINT [FK_tblHistory_tblCustomer_CustomerId] FOREIGN KEY([CustomerId])")
        sql.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblHistory] CHECK CONSTRAINT [FK_tblHistory_tblCustomer_CustomerId];")
        sql.AppendLine("ALTER TABLE [dbo].[tblHistory]  WITH CHECK ADD  CONSTRAINT [FK_tblHistory_tblCustomer_ParentId] FOREIGN KEY([ParentId])")
        sql.AppendLine("REFERENCES [dbo].[tblCustomer]([CustomerId]);")
        sql.AppendLine("ALTER TABLE [dbo].[tblHistory] CHECK CONSTRAINT [FK_tblHistory_tblCustomer_ParentId];")

        Return sql.ToString
    End Function


#End Region

#Region "Special handling"

    ''' <summary>
    ''' Hands each field value to the base builder, except nulls, which produce no SQL for that
    ''' field. CJobStatus is the only field changed: a null becomes the smallint 4, and any other
    ''' value goes through CShort, so "2" becomes 2, while a value that is not numeric or is outside
    ''' the smallint range throws. All other fields pass through unchanged.
    ''' </summary>
    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, pSourceValue As Object)
        Dim f As Object = DBNull.Value

        Select Case pTxFld.TargetFieldName
            Case "CJobStatus"
                If IsDBNull(pSourceValue) Then
                    f = CShort(4)
                Else
                    f = CShort(pSourceValue)
                End If
            Case Else
                f = pSourceValue
        End Select

        If Not IsDBNull(f) Then
            MyBase.Build_Sql_For_Field(pTxFld, f)
        Else
            ' current field is null ... don't build the sql
        End If

    End Sub

#End Region

End Class
