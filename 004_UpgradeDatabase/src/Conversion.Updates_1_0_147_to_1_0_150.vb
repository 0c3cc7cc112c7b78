' Brings a target database schema forward through four steps, do_Update_1_0_147 to
' do_Update_1_0_150, each a public method of the partial Conversion class and each working against
' the shared m_Target. New columns are added with raw ALTER TABLE statements guarded by
' Field_Exists, and new tables are built through do_Table only when Table_Exists reports them
' absent. Functions, views, a trigger and stored procedures are passed to do_Table on every run,
' without an existence check. A False result from do_Table is turned into an exception naming the
' object, which abandons the rest of that step. Order inside a step matters wherever later SQL
' calls an object or reads a column created earlier.
Imports QualeLinDatabase.SmartDB
Imports QualeLinDatabase.SmartDB.Tables
Imports QualeLinDatabase.SmartDB.Views
Imports QualeLinDatabase.SmartDB.Functions
Imports QualeLinDatabase.SmartDB.StoredProcedures

Partial Public Class Conversion
    Implements UpgradeDatabase.IConversion

#Region "1.0.147-Related Upgrade"

    ' Text Messaging
    Public Sub do_Update_1_0_147()

        ' The table is built only when absent, so rerunning this step leaves an existing
        ' tblMessage and its rows alone. The Nothing arguments to do_Table are passed the same way
        ' throughout this file.
        If Not m_Target.Table_Exists("tblMessage") Then
            ' do_Table reports failure by returning False rather than throwing. Each call site
            ' converts that into an exception so the upgrade stops at the first object that could
            ' not be applied.
            If Not do_Table(Nothing, New tblMessage(Nothing, m_Target), Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblMessage.")
            End If
        End If

        ' The column is nullable, so existing customers simply get NULL. It has to exist before
        ' the index on it below is created.
        If Not m_Target.Field_Exists("tblCustomer", "SMSNumber") Then
            m_Target.Execute_Sql("" & _
                "alter table dbo.tblCustomer add SMSNumber nvarchar(30) null;")
        End If

        ' Because the column is NOT NULL with a default constraint, SQL Server fills every
        ' existing customer row with 0 when the column is added, so the ALTER succeeds on a
        ' populated table.
        If Not m_Target.Field_Exists("tblCustomer", "SMSOptedIn") Then
            m_Target.Execute_Sql("" & _
                "alter table dbo.tblCustomer add SMSOptedIn smallint not null constraint DF_tblCustomer_SMSOptedIn default (0);")
        End If

        ' This depends on SMSNumber having been added above. Index_Exists keeps a second run from
        ' failing on a duplicate index name.
        If Not m_Target.Index_Exists("tblCustomer", "IX_tblCustomer_SMSNumber") Then
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX [IX_tblCustomer_SMSNumber] ON [dbo].[tblCustomer] ([SMSNumber] ASC) ON [PRIMARY];")
        End If

        ' From here on, functions and procedures are sent through do_Table on every run, unlike
        ' the tables, which are guarded.
        If Not do_Table(Nothing, New fnSmsCustomerId(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnSmsCustomerId.")
        End If

        If Not do_Table(Nothing, New fnTwilioSid(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnTwilioSid.")
        End If

        If Not do_Table(Nothing, New fnFilterCharacters(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnFilterCharacters.")
        End If

        ' fnSmsPhoneFormat must exist before the USMSNumber backfill later in this method, which
        ' calls dbo.fnSmsPhoneFormat directly in its UPDATE.
        If Not do_Table(Nothing, New fnSmsPhoneFormat(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnSmsPhoneFormat.")
        End If

        ' These three functions are applied one after another. If one fails, the exception stops
        ' the method before the next is attempted.
        If Not do_Table(Nothing, New fnXthDayOfMonth(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnXthDayOfMonth.")
        End If

        If Not do_Table(Nothing, New fnIsDST(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnIsDST.")
        End If

        If Not do_Table(Nothing, New fnUTCtoLocal(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnUTCtoLocal.")
        End If

        ' A procedure failure throws after the earlier columns and functions are already
        ' committed. A rerun skips the guarded columns and repeats the unguarded do_Table calls.
        If Not do_Table(Nothing, New uspCheckDuplicateSMSNumber(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspCheckDuplicateSMSNumber.")
        End If

        If Not do_Table(Nothing, New uspLocationOrJobAdd(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspLocationOrJobAdd.")
        End If

        If Not do_Table(Nothing, New uspProspectLocationOrJobAdd(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspProspectLocationOrJobAdd.")
        End If

        If Not do_Table(Nothing, New uspCustomerFromProspect(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspCustomerFromProspect.")
        End If

        If Not do_Table(Nothing, New uspJobFromProspectJob(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspJobFromProspectJob.")
        End If

        If Not do_Table(Nothing, New uspLocationFromProspectLocation(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspLocationFromProspectLocation.")
        End If

        If Not do_Table(Nothing, New uspProspectFromCustomer(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspProspectFromCustomer.")
        End If

        If Not do_Table(Nothing, New uspProspectLocationFromLocation(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspProspectLocationFromLocation.")
        End If

        ' 05/15/2019 SaaS v10.1 NC-4 New message reminder feature
        If Not m_Target.Table_Exists("tblSetupMessageJobReminder") Then
            ' The object is held in an ITable variable so the same instance can create its indexes
            ' and keys once the table itself exists.
            Dim oTable As ITable = New tblSetupMessageJobReminder(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblSetupMessageJobReminder.")
            End If
            ' This runs only when the table was just created. If it is skipped because the table
            ' already exists, Create_Indexes_And_Keys is not called again on a rerun.
            oTable.Create_Indexes_And_Keys()
        End If

        ' NOT NULL with a default of 0 marks every existing customer row with 0 at the moment the
        ' column is added.
        If Not m_Target.Field_Exists("tblCustomer", "ReminderMessaged") Then
            Dim sSql As String = "" & _
                "alter table dbo.tblCustomer" & _
                " add ReminderMessaged [smallint] NOT NULL CONSTRAINT [DF_tblCustomer_ReminderMessaged] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        ' This uses the same pattern as the customer column, but on tblJobCustomDates with its own
        ' named default constraint.
        If Not m_Target.Field_Exists("tblJobCustomDates", "ReminderMessaged") Then
            Dim sSql As String = "" & _
                "alter table dbo.tblJobCustomDates" & _
                " add ReminderMessaged [smallint] NOT NULL CONSTRAINT [DF_tblJobCustomDates_ReminderMessaged] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        ' These report procedures are applied again in do_Update_1_0_149, so a sequential run
        ' passes them through do_Table twice.
        If Not do_Table(Nothing, New usptmpWORpt(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpWORpt.")
        End If

        If Not do_Table(Nothing, New usptmpWORptCustom(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpWORptCustom.")
        End If

        ' 09/25/2019 raldaVia
        If Not m_Target.Field_Exists("USysInfo", "IsSMSAuthorized") Then
            ' Existing USysInfo rows receive 0 through the default constraint. The next column is
            ' nullable and starts as NULL.
            m_Target.Execute_Sql("alter table dbo.USysInfo add IsSMSAuthorized smallint not null constraint DF_USysInfo_IsSMSAuthorized default ((0));")
        End If
        If Not m_Target.Field_Exists("USysInfo", "LastMsgReceivedBackbone") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add LastMsgReceivedBackbone datetime null;")
        End If
        ' These procedures come after the USysInfo columns above in this method.
        If Not do_Table(Nothing, New uspReceiveNewMessage(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspReceiveNewMessage.")
        End If
        If Not do_Table(Nothing, New uspUpdateMessageStatus(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspUpdateMessageStatus.")
        End If
        If Not do_Table(Nothing, New uspReceiveDeviceSentMessage(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspReceiveDeviceSentMessage.")
        End If
        ' uspiFleetJobsNew is also passed to do_Table in do_Update_1_0_148 and do_Update_1_0_149,
        ' so each later step sends it through again.
        If Not do_Table(Nothing, New uspiFleetJobsNew(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        ' 10/18/2019
        If Not m_Target.Field_Exists("USysInfo", "MsgSemaphoreGuid") Then
            ' Both columns are nullable with no default, so existing USysInfo rows start with NULL
            ' in each of them.
            m_Target.Execute_Sql("alter table dbo.USysInfo add MsgSemaphoreGuid uniqueidentifier null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "MsgSemaphoreDate") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add MsgSemaphoreDate datetime null;")
        End If
        ' This procedure comes after MsgSemaphoreGuid and MsgSemaphoreDate have been added.
        If Not do_Table(Nothing, New uspMsgSemaphore(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspMsgSemaphore.")
        End If

        ' 10/19/2019 raldaViaMessages
        If Not do_Table(Nothing, New uspGetSMSUnreadCount(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGetSMSUnreadCount.")
        End If

        ' 11/12/2019 tblSetupMessageShortcut
        If Not m_Target.Table_Exists("tblSetupMessageShortcut") Then
            ' Unlike tblSetupMessageJobReminder, this table gets no Create_Indexes_And_Keys call
            ' after creation.
            Dim oTable As ITable = New tblSetupMessageShortcut(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblSetupMessageShortcut.")
            End If
        End If

        ' 11/19/2019
        If Not m_Target.Field_Exists("tblUser", "USMSNumber") Then
            ' The backfill below sits inside the same guard, so it runs only in the pass that adds
            ' the column. Values edited later are never overwritten by a rerun.
            m_Target.Execute_Sql("alter table dbo.tblUser add USMSNumber nvarchar(50) null;")
            ' The new number is built from the first 10 characters of USMSAddress with '1' in
            ' front. For an address starting '2125550000', the function receives '12125550000' and
            ' 0. Rows with a NULL USMSAddress keep a NULL USMSNumber. This relies on
            ' fnSmsPhoneFormat created earlier in this method.
            m_Target.Execute_Sql("update tblUser set USMSNumber = dbo.fnSmsPhoneFormat('1' + LEFT(USMSAddress, 10), 0) where (USMSAddress IS NOT NULL);")
        End If

        ' 12/12/2019
        If Not do_Table(Nothing, New usptmpPostWorkOrders(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpPostWorkOrders.")
        End If

        ' 12/17/2019 RALDAVIACustomerNotifications, RALDAVIACustomerNotificationsTemplate in tblSetup. 
        If Not m_Target.Field_Exists("tblSetup", "RALDAVIACustomerNotifications") Then
            ' The flag column gets 0 on existing tblSetup rows through its default. The template
            ' column below is nullable nvarchar(max) and starts as NULL.
            m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIACustomerNotifications smallint not null constraint DF_tblSetup_RALDAVIACustomerNotifications default ((0));")
        End If
        If Not m_Target.Field_Exists("tblSetup", "RALDAVIACustomerNotificationsTemplate") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add RALDAVIACustomerNotificationsTemplate nvarchar(max) null;")
        End If
        If Not do_Table(Nothing, New uspCustomerLocations(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspCustomerLocations.")
        End If

    End Sub

#End Region ' 1.0.147-Related Upgrade

#Region "1.0.148-Related Upgrade"
    ' Bin Tracking
    Public Sub do_Update_1_0_148()

        ' This step begins with procedures only. The new bin columns are added later, so nothing
        ' before them may depend on those columns.
        If Not do_Table(Nothing, New uspGetBatchInvoices(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGetBatchInvoices.")
        End If

        If Not do_Table(Nothing, New usptmpPostBatchWorkOrders(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpPostBatchWorkOrders.")
        End If

        If Not do_Table(Nothing, New usptmpPostBatchWorkOrdersGetRecord(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpPostBatchWorkOrdersGetRecord.")
        End If

        ' 01/06/2020
        If Not m_Target.Field_Exists("tblSetup", "QBAdvancedInventoryBinsEnabled") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add QBAdvancedInventoryBinsEnabled smallint not null constraint DF_tblSetup_QBAdvancedInventoryBinsEnabled default ((0));")
        End If
        ' The same nullable nvarchar(50) bin column is added to the job, history and contract item
        ' tables. Each is checked separately, so a partly applied earlier run is completed rather
        ' than failing on the first existing column.
        If Not m_Target.Field_Exists("tblJobItem", "JItemBin") Then
            m_Target.Execute_Sql("alter table dbo.tblJobItem add JItemBin nvarchar(50) null;")
        End If
        If Not m_Target.Field_Exists("tblHistoryItem", "JItemBin") Then
            m_Target.Execute_Sql("alter table dbo.tblHistoryItem add JItemBin nvarchar(50) null;")
        End If
        If Not m_Target.Field_Exists("tblContractItem", "JItemBin") Then
            m_Target.Execute_Sql("alter table dbo.tblContractItem add JItemBin nvarchar(50) null;")
        End If
        ' The bill and purchase order item tables take the column under a different name,
        ' InventoryBinRef.
        If Not m_Target.Field_Exists("tblBillItem", "InventoryBinRef") Then
            m_Target.Execute_Sql("alter table dbo.tblBillItem add InventoryBinRef nvarchar(50) null;")
        End If
        If Not m_Target.Field_Exists("tblPurchaseOrderItem", "InventoryBinRef") Then
            m_Target.Execute_Sql("alter table dbo.tblPurchaseOrderItem add InventoryBinRef nvarchar(50) null;")
        End If
        ' uspAppendHistory is applied after the JItemBin columns on tblJobItem and tblHistoryItem
        ' exist.
        If Not do_Table(Nothing, New uspAppendHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspAppendHistory.")
        End If

        ' 01/09/2020
        If Not m_Target.Table_Exists("tblItemSiteQtyOnHand") Then
            ' This is built only when absent, with no separate Create_Indexes_And_Keys call.
            Dim oTable As ITable = New tblItemSiteQtyOnHand(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblItemSiteQtyOnHand.")
            End If
        End If

        If Not m_Target.Field_Exists("tblUser", "QBInventoryBin") Then
            m_Target.Execute_Sql("alter table dbo.tblUser add QBInventoryBin nvarchar(50) null;")
        End If

        ' 01/16/2020
        If Not do_Table(Nothing, New uspiFleetJobsNew(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        ' 01/22/2020
        If Not m_Target.Field_Exists("raldaVia_Image", "SignedBy") Then
            ' This column is added before uspGetCustomerDocuments is applied.
            m_Target.Execute_Sql("alter table dbo.raldaVia_Image add SignedBy nvarchar(255) NULL;")
        End If
        If Not do_Table(Nothing, New uspGetCustomerDocuments(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGetCustomerDocuments.")
        End If

        ' 02/25/2020
        If Not do_Table(Nothing, New vwItemAllocated(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwItemAllocated.")
        End If

        ' 02/11/2020 tblLicensedProduct, tblSmsPayment, LastGetLicensing, GetLicensingActive, EcrmCid, EcrmCompanyName, EcrmStatus in USysInfo
        If Not m_Target.Field_Exists("USysInfo", "LastGetLicensing") Then
            ' All five USysInfo columns are nullable with no default, so existing rows start with
            ' NULL in each.
            m_Target.Execute_Sql("alter table dbo.USysInfo add LastGetLicensing datetime null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "GetLicensingActive") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add GetLicensingActive datetime null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "EcrmCid") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add EcrmCid int null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "EcrmCompanyName") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add EcrmCompanyName nvarchar(255) null;")
        End If
        If Not m_Target.Field_Exists("USysInfo", "EcrmStatus") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add EcrmStatus  nvarchar(255) null;")
        End If
        ' Both tables are created only if missing, and each failure names its table in the
        ' exception.
        If Not m_Target.Table_Exists("tblLicensedProduct") Then
            Dim oTable As ITable = New tblLicensedProduct(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblLicensedProduct.")
            End If
        End If
        If Not m_Target.Table_Exists("tblSmsPayment") Then
            Dim oTable As ITable = New tblSmsPayment(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblSmsPayment.")
            End If
        End If
        ' These functions must exist before the Patch148 block below, which calls
        ' dbo.fnBitFlagClear in its UPDATE.
        If Not do_Table(Nothing, New fnBitFlagSet(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnBitFlagSet.")
        End If
        If Not do_Table(Nothing, New fnBitFlagClear(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnBitFlagClear.")
        End If
        If Not do_Table(Nothing, New fnBitFlagIsSet(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnBitFlagIsSet.")
        End If
        ' The bit column defaults to 0, so on the pass that adds it the existing USysInfo row
        ' reads 0 and the one-time block below runs.
        If Not m_Target.Field_Exists("USysInfo", "Patch148") Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add Patch148 bit not null CONSTRAINT DF_USysInfo_Patch148 DEFAULT ((0));")
        End If
        ' Patch148 acts as a run-once marker. The permission change is applied only while the
        ' first USysInfo row still holds 0, and reruns see 1 and skip it.
        If m_Target.Execute_Scalar_Integer("select top 1 Patch148 from dbo.USysInfo") = 0 Then
            ' Every tblUser.Permissions01 is passed through dbo.fnBitFlagClear with 27. The marker
            ' is set to 1 in the same transaction, so the change and the marker commit together.
            m_Target.Execute_Sql("" & _
                 "begin transaction " & _
                 "update dbo.tblUser set Permissions01 = dbo.fnBitFlagClear(Permissions01, 27); " & _
                 "update dbo.USysInfo set Patch148 = 1; " & _
                 "commit transaction")
        End If

    End Sub

    ''' <summary>
    ''' This step adds batch invoicing and payment tables and credit card settings in tblSetup, then
    ''' reapplies several report and posting procedures.
    ''' </summary>
    Public Sub do_Update_1_0_149()

        ' 02/28/2020 tblBatchInvoice, tblBatchInvoiceHistory
        If Not m_Target.Table_Exists("tblBatchInvoice") Then
            ' tblBatchInvoice is created before tblBatchInvoiceHistory, so it already exists when
            ' the history table's keys are created right after.
            If Not do_Table(Nothing, New tblBatchInvoice(Nothing, m_Target), Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblBatchInvoice.")
            End If
        End If
        If Not m_Target.Table_Exists("tblBatchInvoiceHistory") Then
            Dim oTable As ITable = New tblBatchInvoiceHistory(Nothing, m_Target)
            If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblBatchInvoiceHistory.")
            End If
            ' This runs only on the pass that created tblBatchInvoiceHistory.
            oTable.Create_Indexes_And_Keys()
        End If
        If Not m_Target.Table_Exists("tblPayment") Then
            If Not do_Table(Nothing, New tblPayment(Nothing, m_Target), Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblPayment.")
            End If
        End If
        If Not m_Target.Table_Exists("tblPaymentProfile") Then
            If Not do_Table(Nothing, New tblPaymentProfile(Nothing, m_Target), Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblPaymentProfile.")
            End If
        End If
        ' All four settings columns are nullable. Only CCUrl receives an initial value below.
        If Not m_Target.Field_Exists("tblSetup", "CCMerchId") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add CCMerchId nvarchar(12) NULL;")
        End If
        If Not m_Target.Field_Exists("tblSetup", "CCUserName") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add CCUserName nvarchar(255) NULL;")
        End If
        If Not m_Target.Field_Exists("tblSetup", "CCPassword") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add CCPassword nvarchar(255) NULL;")
        End If
        ' The UPDATE sits inside the guard, so the default URL is written to every tblSetup row
        ' only in the pass that adds the column. Later changes to CCUrl survive reruns.
        If Not m_Target.Field_Exists("tblSetup", "CCUrl") Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add CCUrl nvarchar(255) NULL;")
            m_Target.Execute_Sql("update dbo.tblSetup set CCUrl = 'https://fts.cardconnect.com';")
        End If
        ' The trigger is applied after the CC columns exist on tblSetup.
        If Not do_Table(Nothing, New trgSetupCCMerchId_Update(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgSetupCCMerchId_Update.")
        End If
        ' These report procedures were also applied in do_Update_1_0_147, and they are sent
        ' through do_Table again here.
        If Not do_Table(Nothing, New usptmpWORpt(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpWORpt.")
        End If
        If Not do_Table(Nothing, New usptmpWORptCustom(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpWORptCustom.")
        End If
        ' 03/05/2020
        If Not do_Table(Nothing, New usptmpWORptCustomGetRecord(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpWORptCustomGetRecord.")
        End If
        ' usptmpPostWorkOrders is paired with its GetRecord procedure, and both are applied in
        ' sequence.
        If Not do_Table(Nothing, New usptmpPostWorkOrders(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpPostWorkOrders.")
        End If
        If Not do_Table(Nothing, New usptmpPostWorkOrdersGetRecord(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpPostWorkOrdersGetRecord.")
        End If
        If Not do_Table(Nothing, New uspJobRevenue(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspJobRevenue.")
        End If
        ' 04/17/2020 uspiFleetJobsNew
        If Not do_Table(Nothing, New uspiFleetJobsNew(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        ' 05/04/2020 AccountType
        If Not m_Target.Field_Exists("tblQBLists", "AccountType") Then
            ' The column is nullable, so existing tblQBLists rows get NULL.
            m_Target.Execute_Sql("alter table dbo.tblQBLists add AccountType nvarchar(255) NULL;")
        End If

    End Sub

    ''' <summary>
    ''' This is the smallest step: one tblUser column and two procedures.
    ''' </summary>
    Public Sub do_Update_1_0_150()

        ' 6/22/2020 raldaViaEnabledEditItems
        If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledEditItems") Then
            ' Unlike the other flag columns in this file, the default here is -1, so every
            ' existing user row gets -1 when the column is added.
            Dim sSql As String = "" & _
                "alter table dbo.tblUser" & _
                " add raldaViaEnabledEditItems [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledEditItems] DEFAULT ((-1));"
            m_Target.Execute_Sql(sSql)
        End If
        ' This procedure was also applied in do_Update_1_0_149 and is passed through do_Table
        ' again here.
        If Not do_Table(Nothing, New usptmpWORptCustomGetRecord(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptmpWORptCustomGetRecord.")
        End If
        ' This is the last object of the final step. A failure here throws after the tblUser
        ' column and the previous procedure are already in place.
        If Not do_Table(Nothing, New uspGetLastJobHistory(Nothing, m_Target), Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGetLastJobHistory.")
        End If


    End Sub
#End Region ' 1.0.148-Related Upgrade

End Class
