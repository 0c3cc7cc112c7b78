' Brings a target SQL Server database forward through three version steps, each handled by one
' method that works against the shared m_Target connection. Before each ALTER or CREATE statement,
' the code probes with Field_Exists, Table_Exists or Index_Exists, so a guarded change is skipped
' when it is already in place. Objects of the usp, vw, fn and trg classes are built on m_Target
' and handed to do_Table on every pass. Table objects are handed over only when Table_Exists
' reports them missing. A False result from do_Table stops the upgrade with an exception that
' names the object, and any statements already executed stay applied.
Partial Public Class Conversion
    Implements UpgradeDatabase.IConversion

    ''' <summary>
    ''' Handles step 1_0_151. It processes two objects, renames a search-column caption, adds two
    ''' smallint columns to tblSetup2 and two semaphore columns to USysInfo, then processes
    ''' uspMsgSemaphore and creates tblQboKeysEx if it is absent.
    ''' </summary>
    Public Sub do_Update_1_0_151() 'Nov 11, 2020
        Dim oTable As ITable

        ' Each wrapper is built with Nothing as its first argument and the target connection.
        ' do_Table decides the outcome, and a False return aborts the upgrade here with the
        ' object's name in the message.
        oTable = New uspJobFromProspectJob(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspJobFromProspectJob" & ".")
        End If

        ' The where clause makes this rename a no-op once applied: rows already reading 'Sched
        ' Date' no longer match, and rows with any other caption are untouched.
        m_Target.Execute_Sql("update tblUserSearchSetupColumns set ColumnDisplayName = 'Sched Date' where ColumnDisplayName = 'Next Date'")

        If Not m_Target.Field_Exists("tblSetup2", "YearsToKeepiFleetActivity") Then
            Dim stmt As String

            ' NOT NULL with a named DEFAULT lets the column be added to a table that already has
            ' rows, because SQL Server fills each existing row with 0. The same pattern is used
            ' for most NOT NULL columns added below.
            stmt = "alter table dbo.tblSetup2 add YearsToKeepiFleetActivity [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_YearsToKeepiFleetActivity] DEFAULT ((0));"
            m_Target.Execute_Sql(stmt)
        End If
        If Not m_Target.Field_Exists("tblSetup2", "YearsToKeepAuditLog") Then
            Dim stmt As String

            stmt = "alter table dbo.tblSetup2 add YearsToKeepAuditLog [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_YearsToKeepAuditLog] DEFAULT ((0));"
            m_Target.Execute_Sql(stmt)
        End If

        oTable = New uspDailyMaintenance(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspDailyMaintenance" & ".")
        End If

        ' Both semaphore columns are nullable, so existing USysInfo rows get NULL and no default
        ' constraint is needed.
        If Not m_Target.Field_Exists("USysInfo", "QboSemaphoreGuid") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add QboSemaphoreGuid uniqueidentifier null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "QboSemaphoreDate") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add QboSemaphoreDate datetime null;")
        End If

        ' Processed after QboSemaphoreGuid and QboSemaphoreDate exist on USysInfo. The same object
        ' is processed again in do_Update_1_0_153, after the Hpp semaphore columns are added.
        oTable = New uspMsgSemaphore(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspMsgSemaphore" & ".")
        End If

        ' Unlike the objects above, the table object reaches do_Table only when the table is
        ' missing, so an existing tblQboKeysEx and its rows are left alone.
        If Not m_Target.Table_Exists("tblQboKeysEx") Then
            oTable = New tblQboKeysEx(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on " & "tblQboKeysEx" & ".")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles step 1_0_152. It adds the EST and WO pricing and quantity columns to tblSetup and
    ''' seeds them from the older ESTLineQtyAndPrice, WOPrice and WOLineQtyAndPrice values. It also
    ''' copies RALDAVIAHideCost into a new column, links tblPayment to an AuthPaymentId with an
    ''' index, changes two tblSetup2 columns and processes three more objects.
    ''' </summary>
    Public Sub do_Update_1_0_152() 'Nov 12, 2020
        Dim oTable As ITable

        ' Only ESTEmpPricing is probed, so the four EST columns are handled as a group: if
        ' ESTEmpPricing exists, none of the four ALTER statements or the seeding runs.
        If Not m_Target.Field_Exists("tblSetup", "ESTEmpPricing") Then
            'Nov 30, 2020
            m_Target.Execute_Sql("alter table dbo.tblSetup add ESTEmpPricing smallint not null CONSTRAINT DF_tblSetup_ESTEmpPricing DEFAULT ((0));")
            m_Target.Execute_Sql("alter table dbo.tblSetup add ESTEmpQty smallint not null CONSTRAINT DF_tblSetup_ESTEmpQty DEFAULT ((-1));")
            m_Target.Execute_Sql("alter table dbo.tblSetup add ESTCustPricing smallint not null CONSTRAINT DF_tblSetup_ESTCustPricing DEFAULT ((0));")
            m_Target.Execute_Sql("alter table dbo.tblSetup add ESTCustQty smallint not null CONSTRAINT DF_tblSetup_ESTCustQty DEFAULT ((-1));")
            ' ESTLineQtyAndPrice is read with no where clause, and the updates below have none
            ' either, so every tblSetup row receives the same pricing values.
            Dim ESTLineQtyAndPrice As Integer = m_Target.Execute_Scalar_Integer(String.Format("Select ESTLineQtyAndPrice from dbo.tblSetup"))
            ' Worked values: ESTLineQtyAndPrice -1 gives ESTEmpPricing = ESTCustPricing = 2, and 0
            ' or any other value gives 1. ESTEmpQty and ESTCustQty are never updated here, so they
            ' keep their default of -1 in both cases.
            If ESTLineQtyAndPrice = -1 Then
                m_Target.Execute_Sql("update dbo.tblSetup set ESTEmpPricing = 2;")
                m_Target.Execute_Sql("update dbo.tblSetup set ESTCustPricing = 2;")
            Else
                m_Target.Execute_Sql("update dbo.tblSetup set ESTEmpPricing = 1;")
                m_Target.Execute_Sql("update dbo.tblSetup set ESTCustPricing = 1;")
            End If
        End If
        ' Same group rule as the EST block: whether WOEmpPricing exists alone decides if all four
        ' WO columns are added and seeded.
        If Not m_Target.Field_Exists("tblSetup", "WOEmpPricing") Then
            'Nov 30, 2020
            m_Target.Execute_Sql("alter table dbo.tblSetup add WOEmpPricing smallint not null CONSTRAINT DF_tblSetup_WOEmpPricing DEFAULT ((0));")
            m_Target.Execute_Sql("alter table dbo.tblSetup add WOEmpQty smallint not null CONSTRAINT DF_tblSetup_WOEmpQty DEFAULT ((-1));")
            m_Target.Execute_Sql("alter table dbo.tblSetup add WOCustPricing smallint not null CONSTRAINT DF_tblSetup_WOCustPricing DEFAULT ((0));")
            m_Target.Execute_Sql("alter table dbo.tblSetup add WOCustQty smallint not null CONSTRAINT DF_tblSetup_WOCustQty DEFAULT ((-1));")
            Dim WOPrice As Integer = m_Target.Execute_Scalar_Integer(String.Format("Select WOPrice from dbo.tblSetup"))
            ' Resulting WO settings by case. WOPrice -1 with WOLineQtyAndPrice -1 gives pricing 2,
            ' with the quantities left at -1. WOPrice -1 with any other line value gives pricing 1
            ' and quantities 0. Any other WOPrice gives pricing 0, with quantities 0 unless
            ' WOLineQtyAndPrice is -1, in which case they stay -1.
            If WOPrice = -1 Then
                Dim WOLineQtyAndPrice As Integer = m_Target.Execute_Scalar_Integer(String.Format("Select WOLineQtyAndPrice from dbo.tblSetup"))
                If WOLineQtyAndPrice = -1 Then
                    m_Target.Execute_Sql("update dbo.tblSetup set WOEmpPricing = 2;")
                    m_Target.Execute_Sql("update dbo.tblSetup set WOCustPricing = 2;")
                Else
                    m_Target.Execute_Sql("update dbo.tblSetup set WOEmpPricing = 1;")
                    m_Target.Execute_Sql("update dbo.tblSetup set WOCustPricing = 1;")
                    m_Target.Execute_Sql("update dbo.tblSetup set WOEmpQty = 0;")
                    m_Target.Execute_Sql("update dbo.tblSetup set WOCustQty = 0;")
                End If
            Else
                ' When WOPrice is not -1, pricing ends up 0 in both branches, which equals the
                ' column default. Only the quantity columns depend on WOLineQtyAndPrice here.
                Dim WOLineQtyAndPrice As Integer = m_Target.Execute_Scalar_Integer(String.Format("Select WOLineQtyAndPrice from dbo.tblSetup"))
                If WOLineQtyAndPrice = -1 Then
                    m_Target.Execute_Sql("update dbo.tblSetup set WOEmpPricing = 0;")
                    m_Target.Execute_Sql("update dbo.tblSetup set WOCustPricing = 0;")
                Else
                    m_Target.Execute_Sql("update dbo.tblSetup set WOEmpPricing = 0;")
                    m_Target.Execute_Sql("update dbo.tblSetup set WOCustPricing = 0;")
                    m_Target.Execute_Sql("update dbo.tblSetup set WOEmpQty = 0;")
                    m_Target.Execute_Sql("update dbo.tblSetup set WOCustQty = 0;")
                End If
            End If
        End If
        ' Probe and add cover the same single column, so the copy from RALDAVIAHideCost runs only
        ' on the pass that creates RALDAVIAHideCostEst. It never overwrites a value set later.
        If Not m_Target.Field_Exists("tblSetup", "RALDAVIAHideCostEst") Then
            'Nov 30, 2020
            m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIAHideCostEst smallint not null CONSTRAINT DF_tblSetup_RALDAVIAHideCostEst DEFAULT ((0));")
            ' Only -1 is carried over. Any other RALDAVIAHideCost value leaves RALDAVIAHideCostEst at
            ' its default of 0.
            Dim RALDAVIAHideCost As Integer = m_Target.Execute_Scalar_Integer(String.Format("Select RALDAVIAHideCost from dbo.tblSetup"))
            If RALDAVIAHideCost = -1 Then
                m_Target.Execute_Sql("update dbo.tblSetup set RALDAVIAHideCostEst = -1;")
            End If
        End If

        ' Guarded by Table_Exists like tblQboKeysEx, so an existing tblEquipmentAttachment is not
        ' handed to do_Table.
        If Not m_Target.Table_Exists("tblEquipmentAttachment") Then 'Dec 05, 2020
            oTable = New tblEquipmentAttachment(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on " & "tblEquipmentAttachment" & ".")
            End If
        End If

        oTable = New uspiFleetJobsNew(Nothing, m_Target) 'Dec 03, 2020
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspiFleetJobsNew" & ".")
        End If

        ' Column and index are probed separately, so a database that already has AuthPaymentId but
        ' lacks the index still gets the index. The column block comes first because the index
        ' statement needs the column.
        If Not m_Target.Field_Exists("tblPayment", "AuthPaymentId") Then 'Dec 11, 2020
            m_Target.Execute_Sql("alter table dbo.tblPayment add AuthPaymentId uniqueidentifier null;")
        End If
        If Not m_Target.Index_Exists("tblPayment", "IX_tblPayment_AuthPaymentId") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblPayment_AuthPaymentId ON dbo.tblPayment (AuthPaymentId ASC) ON [PRIMARY];")
        End If

        If Not m_Target.Field_Exists("tblSetup2", "FormsWarning") Then 'Dec 11, 2020
            ' Existing tblSetup2 rows receive 11 through the default constraint.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add FormsWarning smallint not null constraint DF_tblSetup2_FormsWarning DEFAULT (11);")
        End If

        ' The test is reversed compared with the others: the statement runs only when DCARAccount
        ' already exists, and it runs on every pass, reapplying nvarchar(255) null each time.
        If m_Target.Field_Exists("tblSetup2", "DCARAccount") Then 'Dec 14, 2020
            m_Target.Execute_Sql("alter table dbo.tblSetup2 alter column DCARAccount nvarchar(255) null;")
        End If

        oTable = New uspGCalEventInfo(Nothing, m_Target) 'Dec 19, 2020
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspGCalEventInfo" & ".")
        End If

    End Sub

    ''' <summary>
    ''' Handles step 1_0_153. It adds Txn columns to tblHistory, PmtMethod and Hpp columns to
    ''' tblSetup, and Hpp semaphore columns to USysInfo. It creates the email setup and batch
    ''' invoice tables plus tblPaymentOrphan, links tblPayment to batch invoices and contracts
    ''' through indexed foreign keys, and processes a long run of usp, vw, fn and trg objects.
    ''' </summary>
    Public Sub do_Update_1_0_153() 'Jan 06, 2021
        Dim oTable As ITable

        oTable = New usptmpWORpt(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "usptmpWORpt" & ".")
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "SalvageJobName") Then
            ' No dbo prefix is given, so SQL Server resolves raldaVia_Settings through the
            ' connection's default schema.
            m_Target.Execute_Sql("alter table raldaVia_Settings add SalvageJobName nvarchar(4000) NULL;")
        End If
        If Not m_Target.Field_Exists("raldaVia_Settings", "ProcessFlag") Then
            m_Target.Execute_Sql("alter table raldaVia_Settings add ProcessFlag int NULL;")
        End If

        If Not m_Target.Field_Exists("tblSetup", "EnableHPP") Then 'Feb 05, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add EnableHPP smallint not null constraint DF_tblSetup_EnableHPP default ((0));")
        End If

        If Not m_Target.Field_Exists("tblSetup", "HPPUrl") Then 'Feb 09, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add HPPUrl nvarchar(255) NULL;")
        End If

        If Not m_Target.Field_Exists("tblSetup", "RALDAVIAEnableEstimateHPP") Then 'Feb 09, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIAEnableEstimateHPP smallint not null constraint DF_tblSetup_RALDAVIAEnableEstimateHPP default ((0));")
        End If

        If Not m_Target.Field_Exists("tblHistory", "TxnId") Then 'Feb 17, 2021
            m_Target.Execute_Sql("alter table dbo.tblHistory add TxnId nvarchar(50) NULL;")
        End If
        If Not m_Target.Field_Exists("tblHistory", "TxnType") Then 'Feb 17, 2021
            m_Target.Execute_Sql("alter table dbo.tblHistory add TxnType nvarchar(50) NULL;")
        End If
        If Not m_Target.Field_Exists("tblHistory", "TxnSubtotal") Then 'Feb 17, 2021
            ' decimal(18, 4) NOT NULL with default 0 fills existing history rows with 0 rather
            ' than NULL, unlike the nullable TxnId and TxnType.
            m_Target.Execute_Sql("alter table dbo.tblHistory add TxnSubtotal decimal(18, 4) not null constraint DF_tblHistory_TxnSubtotal default ((0));")
        End If
        If Not m_Target.Field_Exists("tblHistory", "TxnSalesTaxTotal") Then 'Feb 17, 2021
            m_Target.Execute_Sql("alter table dbo.tblHistory add TxnSalesTaxTotal decimal(18, 4) not null constraint DF_tblHistory_TxnSalesTaxTotal default ((0));")
        End If

        oTable = New uspAppendHistory(Nothing, m_Target) 'Feb 18, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspAppendHistory" & ".")
        End If

        ' Insert_Initial_Data sits inside the Table_Exists guard and runs only after do_Table
        ' succeeds, so the seed rows are added on the pass that creates the table. They are not
        ' added again while the table exists; tblSetupEmailEstimate follows the same rule.
        Dim oTableI As ITable
        If Not m_Target.Table_Exists("tblSetupEmailInvoice") Then 'Feb 18, 2021
            oTableI = New tblSetupEmailInvoice(Nothing, m_Target)
            If Not do_Table(Nothing, oTableI, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on " & "tblSetupEmailInvoice" & ".")
            End If
            oTableI.Insert_Initial_Data()
        End If

        Dim oTableE As ITable
        If Not m_Target.Table_Exists("tblSetupEmailEstimate") Then 'Feb 18, 2021
            oTableE = New tblSetupEmailEstimate(Nothing, m_Target)
            If Not do_Table(Nothing, oTableE, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on " & "tblSetupEmailEstimate" & ".")
            End If
            oTableE.Insert_Initial_Data()
        End If

        oTable = New vwUSysInfo(Nothing, m_Target) 'Feb 18, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwUSysInfo" & ".")
        End If

        If Not m_Target.Field_Exists("tblSetup2", "EnableEmailInvoiceAfterPosting") Then 'Feb 19, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add EnableEmailInvoiceAfterPosting smallint not null constraint DF_tblSetup2_EnableEmailInvoiceAfterPosting default ((0));")
        End If

        Dim oTableB As ITable
        ' tblBatchInvoice has to exist before tblPayment.BatchInvoiceId is declared with a foreign
        ' key to it further down, which this ordering guarantees on a first run.
        If Not m_Target.Table_Exists("tblBatchInvoice") Then 'Feb 19, 2021
            oTableB = New tblBatchInvoice(Nothing, m_Target)
            If Not do_Table(Nothing, oTableB, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on " & "tblBatchInvoice" & ".")
            End If
        End If

        Dim oTableBH As ITable
        If Not m_Target.Table_Exists("tblBatchInvoiceHistory") Then 'Feb 19, 2021
            oTableBH = New tblBatchInvoiceHistory(Nothing, m_Target)
            If Not do_Table(Nothing, oTableBH, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on " & "tblBatchInvoiceHistory" & ".")
            End If
            ' Create_Indexes_And_Keys is called only on the pass that creates
            ' tblBatchInvoiceHistory, after do_Table has returned True.
            oTableBH.Create_Indexes_And_Keys()
        End If

        If Not m_Target.Field_Exists("tblPayment", "BatchInvoiceId") Then 'Feb 22, 2021
            ' The column arrives with its foreign key in one statement and needs tblBatchInvoice
            ' with a BatchInvoiceId column. The index below is probed separately, so it is created
            ' even if the column was already present.
            m_Target.Execute_Sql("alter table dbo.tblPayment add BatchInvoiceId uniqueidentifier null constraint FK_tblPayment_BatchInvoiceId foreign key (BatchInvoiceId) references tblBatchInvoice (BatchInvoiceId);")
        End If
        If Not m_Target.Index_Exists("tblPayment", "IX_tblPayment_BatchInvoiceId") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblPayment_BatchInvoiceId ON dbo.tblPayment (BatchInvoiceId ASC) ON [PRIMARY];")
        End If

        If Not m_Target.Field_Exists("tblPayment", "ContractId") Then 'Feb 26, 2021
            ' This foreign key needs tblContract with an Id column, which this method does not
            ' create.
            m_Target.Execute_Sql("alter table dbo.tblPayment add ContractId uniqueidentifier null constraint FK_tblPayment_ContractId foreign key (ContractId) references tblContract (Id);")
        End If
        If Not m_Target.Index_Exists("tblPayment", "IX_tblPayment_ContractId") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblPayment_ContractId ON dbo.tblPayment (ContractId ASC) ON [PRIMARY];")
        End If

        oTable = New usptmpPostBatchWorkOrders(Nothing, m_Target) 'Mar 01, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "usptmpPostBatchWorkOrders" & ".")
        End If

        oTable = New uspGetBatchInvoices(Nothing, m_Target) 'Mar 02, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspGetBatchInvoices" & ".")
        End If

        oTable = New usptmpPostBatchWorkOrdersGetRecord(Nothing, m_Target) 'Mar 02, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "usptmpPostBatchWorkOrdersGetRecord" & ".")
        End If

        oTable = New usptmpWORptCustom(Nothing, m_Target) 'Mar 05, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "usptmpWORptCustom" & ".")
        End If

        oTable = New usptmpWORptCustomGetRecord(Nothing, m_Target) 'Mar 05, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "usptmpWORptCustomGetRecord" & ".")
        End If

        If Not m_Target.Field_Exists("tblSetup", "ESTAmtToCollectPercent") Then 'Mar 15, 2021
            ' Existing tblSetup rows get 1 as a float through the default constraint.
            m_Target.Execute_Sql("alter table dbo.tblSetup add ESTAmtToCollectPercent float not null constraint DF_tblSetup_ESTAmtToCollectPercent default ((1));")
        End If

        ' Each of the seven nullable nvarchar(255) columns is probed on its own, so a database
        ' that already has some of them receives only the missing ones.
        If Not m_Target.Field_Exists("tblSetup", "PmtMethodAmex") Then 'Mar 16, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add PmtMethodAmex nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup", "PmtMethodDiners") Then 'Mar 16, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add PmtMethodDiners nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup", "PmtMethodDiscover") Then 'Mar 16, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add PmtMethodDiscover nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup", "PmtMethodECheck") Then 'Mar 16, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add PmtMethodECheck nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup", "PmtMethodJCB") Then 'Mar 16, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add PmtMethodJCB nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup", "PmtMethodMC") Then 'Mar 16, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add PmtMethodMC nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("tblSetup", "PmtMethodVisa") Then 'Mar 16, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup add PmtMethodVisa nvarchar(255) null;")
        End If

        If Not m_Target.Field_Exists("USysInfo", "LastHppReceived") Then 'Mar 17, 2021
            m_Target.Execute_Sql("alter table dbo.USysInfo add LastHppReceived datetime null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "HppSemaphoreGuid") Then 'Mar 17, 2021
            m_Target.Execute_Sql("alter table dbo.USysInfo add HppSemaphoreGuid uniqueidentifier null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "HppSemaphoreDate") Then 'Mar 17, 2021
            m_Target.Execute_Sql("alter table dbo.USysInfo add HppSemaphoreDate datetime null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "HppPaused") Then 'Mar 22, 2021
            ' Unlike the three nullable columns before it, HppPaused is NOT NULL with default 0,
            ' so every existing USysInfo row reads 0.
            m_Target.Execute_Sql("alter table dbo.USysInfo add HppPaused smallint not null constraint DF_USysInfo_HppPaused default ((0));")
        End If

        If Not m_Target.Table_Exists("tblPaymentOrphan") Then 'Mar 17, 2021
            oTable = New tblPaymentOrphan(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on " & "tblPaymentOrphan" & ".")
            End If
        End If

        oTable = New fnHppCardTypeToQBPmtMethod(Nothing, m_Target) 'Mar 23, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "fnHppCardTypeToQBPmtMethod" & ".")
        End If

        ' Processed a second time, now after LastHppReceived, HppSemaphoreGuid, HppSemaphoreDate
        ' and HppPaused are on USysInfo.
        oTable = New uspMsgSemaphore(Nothing, m_Target) 'Mar 24, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspMsgSemaphore" & ".")
        End If

        oTable = New uspReceiveHppPayment(Nothing, m_Target) 'Mar 24, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "uspReceiveHppPayment" & ".")
        End If

        ' GroupItemListId is added to both tblItemList and tblBulkUpdateItemList before
        ' usptblBulkUpdateItemList is processed.
        If Not m_Target.Field_Exists("tblItemList", "GroupItemListId") Then
            m_Target.Execute_Sql("alter table dbo.tblItemList add GroupItemListId nvarchar(50) null;")
        End If

        If Not m_Target.Field_Exists("tblBulkUpdateItemList", "GroupItemListId") Then
            m_Target.Execute_Sql("alter table dbo.tblBulkUpdateItemList add GroupItemListId nvarchar(50) null;")
        End If
        oTable = New usptblBulkUpdateItemList(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "usptblBulkUpdateItemList" & ".")
        End If

        oTable = New vwBatchToCustomerParentId(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwBatchToCustomerParentId" & ".")
        End If

        oTable = New usptmpPostWorkOrdersGetRecord(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "usptmpPostWorkOrdersGetRecord" & ".")
        End If

        ' The nullable column is added before vwWaitingList is processed.
        If Not m_Target.Field_Exists("tblCustomer", "SchedWaitingListDateAdded") Then
            m_Target.Execute_Sql("alter table dbo.tblCustomer add SchedWaitingListDateAdded datetime null;")
        End If

        ' The report views are processed one at a time, and the first False result stops the
        ' remaining ones from being processed.
        oTable = New vwWaitingList(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwWaitingList" & ".")
        End If

        oTable = New vwReportJobs(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwReportJobs" & ".")
        End If

        oTable = New vwReportProspectJobs(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwReportProspectJobs" & ".")
        End If

        oTable = New vwReportScheduling(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwReportScheduling" & ".")
        End If

        oTable = New vwReportJobItems(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwReportJobItems" & ".")
        End If

        oTable = New vwReportHistoryItems(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwReportHistoryItems" & ".")
        End If

        oTable = New vwReportProspectJobItems(Nothing, m_Target)
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "vwReportProspectJobItems" & ".")
        End If

        If Not m_Target.Field_Exists("tblSetup2", "EstimateCheck") Then 'Mar 29, 2021
            ' nvarchar(3) fits the default 'No', which every existing tblSetup2 row receives.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add EstimateCheck nvarchar(3) not null constraint DF_tblSetup2_EstimateCheck default 'No';")
        End If

        ' Both ESTTxnID and ESTEditSequence are nullable nvarchar(50), so existing customers get
        ' NULL.
        If Not m_Target.Field_Exists("tblCustomer", "ESTTxnID") Then 'Mar 31, 2021
            m_Target.Execute_Sql("alter table dbo.tblCustomer add ESTTxnID nvarchar(50) null;")
        End If
        If Not m_Target.Field_Exists("tblCustomer", "ESTEditSequence") Then 'Mar 31, 2021
            m_Target.Execute_Sql("alter table dbo.tblCustomer add ESTEditSequence nvarchar(50) null;")
        End If

        oTable = New fnAduitLogString(Nothing, m_Target) 'Mar 31, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "fnAduitLogString" & ".")
        End If

        If Not m_Target.Field_Exists("tblSetup2", "SaveSendMethodToQB") Then 'Apr 13, 2021
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SaveSendMethodToQB smallint not null constraint DF_tblSetup2_SaveSendMethodToQB default ((0));")
        End If

        ' The trigger object is processed after SaveSendMethodToQB exists on tblSetup2 and is the
        ' last step of the upgrade.
        oTable = New trgCustomerSchedule_Update(Nothing, m_Target) 'Apr 13, 2021
        If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on " & "trgCustomerSchedule_Update" & ".")
        End If

    End Sub

End Class
