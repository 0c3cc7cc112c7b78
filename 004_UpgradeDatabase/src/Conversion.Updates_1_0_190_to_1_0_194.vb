' Upgrades a SQL Server schema one version at a time, with one method for each version from
' 1.0.190 to 1.0.194, by sending DDL through m_Target and rebuilding named objects through
' do_Table, both shared by the partial Conversion class. Each added column is guarded by a
' Field_Exists check and each new setup table by Table_Exists, so a method can meet a database
' where some of its work is already done and skip those parts. Objects passed to do_Table are
' rebuilt on every run. A False result from do_Table becomes a System.Exception that ends the
' method, and the earlier steps of that method stay applied. Order matters where a later step
' depends on an earlier one, such as installing a procedure before executing it, or dropping a
' view before widening tblCustomer.CJobPO.
Imports BrateVik.Settings
Imports BrateVik.Data
Imports BrateVik.Helper

Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' Applies the 1.0.190 changes. It adds matching payment-tracking columns to three tables and
    ''' single columns elsewhere, creates and seeds three setup tables when they are absent,
    ''' rebuilds many procedures and views, and widens CJobPO. On a second call each guarded ALTER
    ''' is skipped because the column check already finds the column.
    ''' </summary>
    Public Sub do_Update_1_0_190()
        'add the transaction processing payments fields to tblHistory, tblBatchInvoice, tblContractHistory
        If Not m_Target.Field_Exists("tblHistory", "TxnIsPending") Then
            ' Adding a NOT NULL column with a default makes SQL Server fill every existing row
            ' with that default, here 0, so the ALTER succeeds on tables that already hold rows.
            ' Naming the constraint DF_<table>_<column> gives it a predictable name instead of a
            ' generated one.
            m_Target.Execute_Sql("alter table dbo.tblHistory add TxnIsPending smallint not null constraint DF_tblHistory_TxnIsPending default (0);")
        End If
        If Not m_Target.Field_Exists("tblHistory", "TxnBalanceRemaining") Then
            ' decimal(18, 4) keeps up to 14 digits before the point and 4 after, for example
            ' 12345.6789, and existing rows start at 0.
            m_Target.Execute_Sql("alter table dbo.tblHistory add TxnBalanceRemaining decimal(18, 4) not null constraint DF_tblHistory_TxnBalanceRemaining default (0);")
        End If
        If Not m_Target.Field_Exists("tblHistory", "TxnAppliedAmount") Then
            m_Target.Execute_Sql("alter table dbo.tblHistory add TxnAppliedAmount decimal(18, 4) not null constraint DF_tblHistory_TxnAppliedAmount default (0);")
        End If
        If Not m_Target.Field_Exists("tblHistory", "TxnNotFound") Then
            m_Target.Execute_Sql("alter table dbo.tblHistory add TxnNotFound smallint not null constraint DF_tblHistory_TxnNotFound default (0);")
        End If
        If Not m_Target.Field_Exists("tblHistory", "CARAccount") Then
            ' CARAccount is nullable with no default, so existing rows get NULL and no constraint
            ' is created.
            m_Target.Execute_Sql("alter table dbo.tblHistory add CARAccount nvarchar(255) null;")
        End If

        ' The same five columns, with the same types and defaults, are repeated for
        ' tblBatchInvoice and tblContractHistory, so a change to one block has to be copied to the
        ' other two to keep the three tables alike.
        If Not m_Target.Field_Exists("tblBatchInvoice", "TxnIsPending") Then
            m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add TxnIsPending smallint not null constraint DF_tblBatchInvoice_TxnIsPending default (0);")
        End If
        If Not m_Target.Field_Exists("tblBatchInvoice", "TxnBalanceRemaining") Then
            m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add TxnBalanceRemaining decimal(18, 4) not null constraint DF_tblBatchInvoice_TxnBalanceRemaining default (0);")
        End If
        If Not m_Target.Field_Exists("tblBatchInvoice", "TxnAppliedAmount") Then
            m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add TxnAppliedAmount decimal(18, 4) not null constraint DF_tblBatchInvoice_TxnAppliedAmount default (0);")
        End If
        If Not m_Target.Field_Exists("tblBatchInvoice", "TxnNotFound") Then
            m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add TxnNotFound smallint not null constraint DF_tblBatchInvoice_TxnNotFound default (0);")
        End If
        If Not m_Target.Field_Exists("tblBatchInvoice", "CARAccount") Then
            m_Target.Execute_Sql("alter table dbo.tblBatchInvoice add CARAccount nvarchar(255) null;")
        End If

        ' The table name is part of each constraint name because SQL Server requires constraint
        ' names to be unique within a schema, and these three tables get otherwise identical
        ' defaults.
        If Not m_Target.Field_Exists("tblContractHistory", "TxnIsPending") Then
            m_Target.Execute_Sql("alter table dbo.tblContractHistory add TxnIsPending smallint not null constraint DF_tblContractHistory_TxnIsPending default (0);")
        End If
        If Not m_Target.Field_Exists("tblContractHistory", "TxnBalanceRemaining") Then
            m_Target.Execute_Sql("alter table dbo.tblContractHistory add TxnBalanceRemaining decimal(18, 4) not null constraint DF_tblContractHistory_TxnBalanceRemaining default (0);")
        End If
        If Not m_Target.Field_Exists("tblContractHistory", "TxnAppliedAmount") Then
            m_Target.Execute_Sql("alter table dbo.tblContractHistory add TxnAppliedAmount decimal(18, 4) not null constraint DF_tblContractHistory_TxnAppliedAmount default (0);")
        End If
        If Not m_Target.Field_Exists("tblContractHistory", "TxnNotFound") Then
            m_Target.Execute_Sql("alter table dbo.tblContractHistory add TxnNotFound smallint not null constraint DF_tblContractHistory_TxnNotFound default (0);")
        End If
        If Not m_Target.Field_Exists("tblContractHistory", "CARAccount") Then
            m_Target.Execute_Sql("alter table dbo.tblContractHistory add CARAccount nvarchar(255) null;")
        End If

        If Not m_Target.Field_Exists("USysInfo", "InvoiceLastModifiedDate") Then
            ' Nullable datetime, so existing USysInfo rows hold NULL until a value is written.
            m_Target.Execute_Sql("alter table dbo.USysInfo add InvoiceLastModifiedDate datetime null;")
        End If

        ' tbl is reused for every object below, and each assignment replaces the one before it.
        ' do_Table receives Nothing for its other three arguments each time.
        Dim tbl As ITable

        'dbo.usptblManageInvoices
        tbl = New usptmpManageInvoices(Nothing, m_Target)
        ' do_Table reports failure by returning False. The check turns that into an exception so
        ' the rest of this method does not run against a partly upgraded schema. This object is
        ' built after the column additions above, so those columns already exist when it is
        ' rebuilt.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpManageInvoices.")
        End If

        'dbo.usptblManageInvoicesGetRecord
        tbl = New usptmpManageInvoicesGetRecord(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpManageInvoicesGetRecord.")
        End If

        'dbo.tblSetupEmailBatchInvoiceOverdue
        If Not m_Target.Table_Exists("tblSetupEmailBatchInvoiceOverdue") Then
            ' Because of the Table_Exists guard, this block, including the seeding, runs only when
            ' the table is absent. An existing table and its rows are left untouched.
            tbl = New tblSetupEmailBatchInvoiceOverdue(Nothing, m_Target)
            If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
                Throw New System.Exception("Upgrade failed on tblSetupEmailBatchInvoiceOverdue.")
            End If
            ' Initial rows are inserted only right after the table is created, so a rerun never
            ' adds a second copy. If do_Table failed, the exception above means this call is never
            ' reached.
            tbl.Insert_Initial_Data()
        End If

        'dbo.tblSetupEmailContractInvoiceOverdue
        If Not m_Target.Table_Exists("tblSetupEmailContractInvoiceOverdue") Then
            ' Same create-then-seed pattern as the batch invoice table, guarded by its own
            ' existence check.
            tbl = New tblSetupEmailContractInvoiceOverdue(Nothing, m_Target)
            If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
                Throw New System.Exception("Upgrade failed on tblSetupEmailContractInvoiceOverdue.")
            End If
            tbl.Insert_Initial_Data()
        End If

        'dbo.tblSetupEmailInvoiceOverdue
        If Not m_Target.Table_Exists("tblSetupEmailInvoiceOverdue") Then
            ' Same create-then-seed pattern, so seeding happens at most once for this table.
            tbl = New tblSetupEmailInvoiceOverdue(Nothing, m_Target)
            If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
                Throw New System.Exception("Upgrade failed on tblSetupEmailInvoiceOverdue.")
            End If
            tbl.Insert_Initial_Data()
        End If

        'dbo.uspCreateJobPaymentTotalsView
        tbl = New uspCreateJobPaymentTotalsView(Nothing, m_Target)
        ' The procedure is installed first and executed on the following line, so the exec runs
        ' the definition just written. Reversing the two would run the prior definition, or fail
        ' if none existed.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on uspCreateJobPaymentTotalsView.")
        End If
        'recreate the jobpayment totals view because this update has changed the view
        m_Target.Execute_Sql("exec dbo.uspCreateJobPaymentTotalsView")

        'dbo.uspiFleetJobsNew
        tbl = New uspiFleetJobsNew(Nothing, m_Target)
        ' Rebuilt unconditionally, like every object here that has no existence check in front of
        ' it.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        'dbo.vwContractAutoBillWithLastPayment
        tbl = New vwContractAutoBillWithLastPayment(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwContractAutoBillWithLastPayment.")
        End If

        ' Checking first lets the DROP run only when the constraint is present, because ALTER
        ' TABLE ... DROP CONSTRAINT fails on a name that does not exist.
        If m_Target.ForeignKey_Exists("FK_tblSetupUDFDropDown_tblSetupUDFByType") Then  'this fk constraint causes script failures on some namespaces, so remove it if it exists
            m_Target.Execute_Sql("alter table dbo.tblSetupUDFDropDown drop constraint FK_tblSetupUDFDropDown_tblSetupUDFByType;")
        End If

        'dbo.vwListCity
        tbl = New vwListCity(Nothing, m_Target)
        ' The vwList views are rebuilt one after another with the same handling, and a failure on
        ' any one of them throws and skips the rest of the method.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwListCity.")
        End If

        'dbo.vwListJobDesc
        tbl = New vwListJobDesc(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwListJobDesc.")
        End If

        'dbo.vwListLocation
        tbl = New vwListLocation(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwListLocation.")
        End If

        'dbo.vwListMapCode
        tbl = New vwListMapCode(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwListMapCode.")
        End If

        'dbo.vwListPostalCode
        tbl = New vwListPostalCode(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwListPostalCode.")
        End If

        'dbo.vwListState
        tbl = New vwListState(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwListState.")
        End If

        If Not m_Target.Field_Exists("tblSetupScheduler", "ShowHistoryBy") Then
            ' ShowHistoryBy is added before uspGetScheduler is rebuilt just below, so the
            ' procedure is built against a table that already has the column. Existing rows get 0.
            m_Target.Execute_Sql("alter table dbo.tblSetupScheduler add ShowHistoryBy smallint not null constraint DF_tblSetupScheduler_ShowHistoryBy default (0);")
        End If

        'dbo.uspGetScheduler
        tbl = New uspGetScheduler(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on uspGetScheduler.")
        End If

        'dbo.vwReportScheduleAdditionalEmployees
        tbl = New vwReportScheduleAdditionalEmployees(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
        End If

        'add ManufacturerPartNumber and PreferredVendor fields to tblItemList/tblBulkUpdateItemList
        If Not m_Target.Field_Exists("tblItemList", "ManufacturerPartNumber") Then
            ' All four ManufacturerPartNumber and PreferredVendor additions are nullable with no
            ' default, so existing item rows read NULL for both.
            m_Target.Execute_Sql("alter table dbo.tblItemList add ManufacturerPartNumber nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblItemList", "PreferredVendor") Then
            m_Target.Execute_Sql("alter table dbo.tblItemList add PreferredVendor nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblBulkUpdateItemList", "ManufacturerPartNumber") Then
            m_Target.Execute_Sql("alter table dbo.tblBulkUpdateItemList add ManufacturerPartNumber nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblBulkUpdateItemList", "PreferredVendor") Then
            m_Target.Execute_Sql("alter table dbo.tblBulkUpdateItemList add PreferredVendor nvarchar(255) null;")
        End If

        'dbo.usptblBulkUpdateItemList
        tbl = New usptblBulkUpdateItemList(Nothing, m_Target)
        ' Rebuilt after tblBulkUpdateItemList has gained its two new columns.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptblBulkUpdateItemList.")
        End If

        'dbo.usptmpItemSearch
        tbl = New usptmpItemSearch(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpItemSearch.")
        End If

        'dbo.vwMarketingData
        tbl = New vwMarketingData(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwMarketingData.")
        End If

        'dbo.vwContractAutoBillDue
        tbl = New vwContractAutoBillDue(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwContractAutoBillDue.")
        End If

        ' Records whether vwSearchEquipment has to be rebuilt in this run. It must be set before
        ' the ALTER, because once the column is widened the size test can no longer show that a
        ' rebuild is due.
        Dim bIsNeedToRecreateVwSearchEquipment As Boolean = False
        'Customer PO to nvarchar(255) in tblCustomer and tblHistory
        'drop dbo.vwSearchEquipment if necessary and not already done so in a prior upgrade
        If m_Target.Field_Size("tblCustomer", "CJobPO") < 510 Then
            'if we need to alter tblCustomer, flag the view to be re-created
            bIsNeedToRecreateVwSearchEquipment = True
            ' The view is dropped only if it exists, so a database without it does not fail here.
            ' In both cases the flag is already set, so the view is built after the ALTER.
            If m_Target.View_Exists("vwSearchEquipment") Then
                m_Target.Execute_Sql("drop view vwSearchEquipment")
            End If
        End If
        ' The size is read again instead of using the flag, and both reads see the same unchanged
        ' column. Example: a reported size of 100 is below 510, so the view is dropped, the column
        ' becomes nvarchar(255) and the view is rebuilt. A size of 510, the byte length of
        ' nvarchar(255), or more skips all three steps.
        If m_Target.Field_Size("tblCustomer", "CJobPO") < 510 Then
            m_Target.Execute_Sql("alter table dbo.tblCustomer alter column CJobPO nvarchar(255) null")
        End If
        ' Rebuilds the view only after the column change, and only when the narrow-column branch
        ' above ran.
        If bIsNeedToRecreateVwSearchEquipment Then
            'dbo.vwSearchEquipment
            tbl = New vwSearchEquipment(Nothing, m_Target)
            If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
                Throw New System.Exception("Upgrade failed on vwSearchEquipment.")
            End If
        End If
        ' tblHistory.CJobPO is widened under the same size test, but no view is dropped or rebuilt
        ' around it.
        If m_Target.Field_Size("tblHistory", "CJobPO") < 510 Then
            m_Target.Execute_Sql("alter table dbo.tblHistory alter column CJobPO nvarchar(255) null")
        End If

        'dbo.usptblWORptCustom
        tbl = New usptmpWORptCustom(Nothing, m_Target)
        ' usptmpWORptCustom is rebuilt here and again in do_Update_1_0_193.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpWORptCustom.")
        End If

    End Sub

    ''' <summary>
    ''' Applies the 1.0.191 changes. It rebuilds two item-search procedures and fnIndentChildName
    ''' and adds one nullable USysInfo column.
    ''' </summary>
    Public Sub do_Update_1_0_191()
        Dim tbl As ITable

        'dbo.usptmpItemSearch
        tbl = New usptmpItemSearch(Nothing, m_Target)
        ' do_Table rebuilds this procedure every time the method runs. Unlike the columns, no
        ' existence test guards it.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpItemSearch.")
        End If

        If Not m_Target.Field_Exists("USysInfo", "QBListsLastSynced") Then
            ' Nullable datetime, so existing rows start as NULL.
            m_Target.Execute_Sql("alter table dbo.USysInfo add QBListsLastSynced datetime null;")
        End If

        'dbo.fnIndentChildName
        tbl = New fnIndentChildName(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on fnIndentChildName.")
        End If

        'dbo.usptmpItemSearchGetRecord
        tbl = New usptmpItemSearchGetRecord(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpItemSearchGetRecord.")
        End If

    End Sub

    ''' <summary>
    ''' Applies the 1.0.192 changes, which only rebuild uspGetScheduler through do_Table. A False
    ''' result throws.
    ''' </summary>
    Public Sub do_Update_1_0_192()
        Dim tbl As ITable

        'dbo.uspGetScheduler
        tbl = New uspGetScheduler(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on uspGetScheduler.")
        End If

    End Sub

    ''' <summary>
    ''' Applies the 1.0.193 changes. It adds tblSetup2 settings for hiding inventory items and for a
    ''' new estimate layout, and rebuilds work-order report procedures, contract invoice views and
    ''' trgSetup2. It also adds deposit and payment-type columns, recreates the job payment totals
    ''' view, and rebuilds several other objects.
    ''' </summary>
    Public Sub do_Update_1_0_193()
        If Not m_Target.Field_Exists("tblSetup2", "INVHideInventoryItem") Then
            ' Like the other smallint flags in this method, the default fills every existing
            ' tblSetup2 row when the column is added.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add INVHideInventoryItem smallint not null constraint DF_tblSetup2_INVHideInventoryItem DEFAULT (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteHideInventoryItem") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteHideInventoryItem smallint not null constraint DF_tblSetup2_SAAutoBillQuoteHideInventoryItem DEFAULT (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptHideInventoryItem") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptHideInventoryItem smallint not null constraint DF_tblSetup2_SAAutoBillReceiptHideInventoryItem DEFAULT (0);")
        End If

        Dim tbl As ITable

        'dbo.usptmpWORpt
        tbl = New usptmpWORpt(Nothing, m_Target)
        ' The three usptmpWORpt objects are rebuilt in sequence. The first one that fails throws,
        ' and the later ones keep their earlier definitions.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpWORpt.")
        End If

        'dbo.usptmpWORptCustom
        tbl = New usptmpWORptCustom(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpWORptCustom.")
        End If

        'dbo.usptmpWORptCustomGetRecord
        tbl = New usptmpWORptCustomGetRecord(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on usptmpWORptCustomGetRecord.")
        End If

        'dbo.vwContractHistoryInvoice
        tbl = New vwContractHistoryInvoice(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwContractHistoryInvoice.")
        End If

        'dbo.vwContractInvoice
        tbl = New vwContractInvoice(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwContractInvoice.")
        End If

        If Not m_Target.Field_Exists("tblSetup2", "NewEstEnableTemplate") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstEnableTemplate smallint not null constraint DF_tblSetup2_NewEstEnableTemplate default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstHeader") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstHeader nvarchar(50) null constraint DF_tblSetup2_NewEstHeader default 'Estimate';")
            ' When a nullable column is added, SQL Server applies its default to existing rows
            ' only if WITH VALUES is given. Those rows therefore come back NULL, and this update
            ' fills them with 'Estimate'. Both statements run only when the column was just added.
            m_Target.Execute_Sql("update dbo.tblSetup2 set NewEstHeader = 'Estimate' where NewEstHeader is null;")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstType") Then
            ' Defaults differ between columns (0, 1, -1, 2), and each becomes the value of every
            ' existing row, so changing a default here changes the starting value in upgraded
            ' databases.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstType smallint not null constraint DF_tblSetup2_NewEstType default (1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstIncludeCompanyName") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstIncludeCompanyName smallint not null constraint DF_tblSetup2_NewEstIncludeCompanyName default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstIncludeServiceAddress") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstIncludeServiceAddress smallint not null constraint DF_tblSetup2_NewEstIncludeServiceAddress default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstIncludeJobInstructions") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstIncludeJobInstructions smallint not null constraint DF_tblSetup2_NewEstIncludeJobInstructions default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstNote1") Then
            ' The nvarchar(max) note columns are nullable with no default, so they start as NULL.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstNote1 nvarchar(max) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstNote2") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstNote2 nvarchar(max) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstIncludeNote1") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstIncludeNote1 smallint not null constraint DF_tblSetup2_NewEstIncludeNote1 default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstIncludeNote2") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstIncludeNote2 smallint not null constraint DF_tblSetup2_NewEstIncludeNote2 default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstIncludeCustPO") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstIncludeCustPO smallint not null constraint DF_tblSetup2_NewEstIncludeCustPO default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstIncludeTerms") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstIncludeTerms smallint not null constraint DF_tblSetup2_NewEstIncludeTerms default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstIncludeJobName") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstIncludeJobName smallint not null constraint DF_tblSetup2_NewEstIncludeJobName default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstCustPricing") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstCustPricing smallint not null constraint DF_tblSetup2_NewEstCustPricing default (2);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstCustQty") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstCustQty smallint not null constraint DF_tblSetup2_NewEstCustQty default (-1);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstColor1") Then
            ' The default literal becomes the stored value of the new int column in every existing
            ' tblSetup2 row.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstColor1 int not null constraint DF_tblSetup2_NewEstColor1 default (11260901);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstColor2") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstColor2 int not null constraint DF_tblSetup2_NewEstColor2 default (15921906);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "NewEstHideInventoryItem") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add NewEstHideInventoryItem smallint not null constraint DF_tblSetup2_NewEstHideInventoryItem default (0);")
        End If

        'dbo.trgSetup2
        tbl = New trgSetup2(Nothing, m_Target)
        ' trgSetup2 is rebuilt after the NewEst columns are added and before UseDepositItem and
        ' DepositItem are added.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on trgSetup2.")
        End If

        If Not m_Target.Field_Exists("tblSetup2", "UseDepositItem") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add UseDepositItem smallint not null constraint DF_tblSetup2_UseDepositItem default (0);")
        End If
        If Not m_Target.Field_Exists("tblSetup2", "DepositItem") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add DepositItem nvarchar(255) null;")
        End If

        If Not m_Target.Field_Exists("tblPayment", "DepositItemAdded") Then
            ' Existing payments start with DepositItemAdded set to 0.
            m_Target.Execute_Sql("alter table dbo.tblPayment add DepositItemAdded smallint not null constraint DF_tblPayment_DepositItemAdded default (0);")
        End If
        If Not m_Target.Field_Exists("tblPayment", "PmtTxnType") Then
            m_Target.Execute_Sql("alter table dbo.tblPayment add PmtTxnType nvarchar(50) null;")
            ' Runs only when PmtTxnType was just added. Rows with a PmtTxnID get 'Payment', and
            ' rows whose PmtTxnID is NULL keep a NULL type. Example: two rows with IDs and one
            ' without end up as 'Payment', 'Payment', NULL.
            m_Target.Execute_Sql("update dbo.tblPayment set PmtTxnType = 'Payment' where PmtTxnType is null and PmtTxnID is not null;")
        End If

        'dbo.uspCreateJobPaymentTotalsView
        tbl = New uspCreateJobPaymentTotalsView(Nothing, m_Target)
        ' Same install-then-execute pair as in do_Update_1_0_190, run here after tblPayment has
        ' gained DepositItemAdded and PmtTxnType.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on uspCreateJobPaymentTotalsView.")
        End If
        'recreate the jobpayment totals view because this update has changed the view
        m_Target.Execute_Sql("exec dbo.uspCreateJobPaymentTotalsView")

        'dbo.vwSchedulerSearch
        tbl = New vwSchedulerSearch(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on vwSchedulerSearch.")
        End If

        If Not m_Target.Field_Exists("tblMarketing", "MMailMergeTemplate") Then
            ' Nullable with no default, so existing marketing rows get NULL.
            m_Target.Execute_Sql("alter table dbo.tblMarketing add MMailMergeTemplate nvarchar(255) null;")
        End If

        'dbo.uspUpdateCFullName
        tbl = New uspUpdateCFullName(Nothing, m_Target)
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on uspUpdateCFullName.")
        End If
        'dbo.fnIsAdditionalDateValid
        tbl = New fnIsAdditionalDateValid(Nothing, m_Target)
        ' Built after uspUpdateCFullName. A failure on either one throws before the method ends.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on fnIsAdditionalDateValid.")
        End If

    End Sub

    ''' <summary>
    ''' Applies the 1.0.194 changes. It rebuilds two update triggers through do_Table, adds the
    ''' MovConvert flag to tblSetup2 with default 0, and rebuilds uspUpdateCFullNameForAllProspects.
    ''' </summary>
    Public Sub do_Update_1_0_194()
        Dim tbl As ITable

        'delete obsolete insert trigger on tblCustomerSchedule
        tbl = New trgCustomerSchedule_Update(Nothing, m_Target)
        ' The trigger object goes through do_Table like any other object. A False result throws
        ' and skips every step below.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on trgCustomerSchedule_Update.")
        End If

        'dbo.trgJobCustomDates_Update
        tbl = New trgJobCustomDates_Update(Nothing, m_Target)
        ' Rebuilt unconditionally, after the tblCustomerSchedule trigger step above has succeeded.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on trgJobCustomDates_Update.")
        End If

        If Not m_Target.Field_Exists("tblSetup2", "MovConvert") Then
            ' Existing tblSetup2 rows get 0 through the named default constraint.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add MovConvert smallint not null constraint DF_tblSetup2_MovConvert default (0);")
        End If

        'dbo.uspUpdateCFullNameForAllProspects
        tbl = New uspUpdateCFullNameForAllProspects(Nothing, m_Target)
        ' This is the last step of the method. A failure here leaves the triggers and MovConvert
        ' from above already applied.
        If Not Me.do_Table(Nothing, tbl, Nothing, Nothing) Then 'db, table
            Throw New System.Exception("Upgrade failed on uspUpdateCFullNameForAllProspects.")
        End If

    End Sub

End Class
