' Schema upgrade steps that move a database through three consecutive versions, one public method
' per step. Every change goes through the shared m_Target object and the do_Table helper of this
' partial Conversion class. Each step can be re-run: plain column, table and index additions are
' checked first with Field_Exists, Table_Exists or Index_Exists, while views, functions and
' procedures are handed to do_Table on every run. A False result from do_Table throws an exception
' naming the object, which ends the step at that point. Within a step, columns and base tables are
' created before the objects listed after them.
Imports SSDAO
Imports SSDAO.Common2

Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' Moves the schema from 1.0.182 to 1.0.183. No transaction wraps the method, so when a
    ''' do_Table call fails and the exception is thrown, every column and object created before it
    ''' stays in place. A re-run then skips those through the existence checks and carries on with
    ''' the missing pieces. Only the Patch182 block further down opens its own transaction.
    ''' </summary>
    Public Sub do_Update_1_0_182()
        '-------------------------------------------------------------------------------------
        ' 1.0.182 -> 1.0.183
        '-------------------------------------------------------------------------------------

        'BANK ACCOUNT (tblSetup2):
        If Not (m_Target.Field_Exists("USysInfo", "RegisterSMS")) Then
            ' SQL Server fills every existing row with the default when a not null column is added
            ' with a default constraint. So current USysInfo rows read RegisterSMS = 0 right after
            ' this runs, and the not null rule cannot fail on old data.
            m_Target.Execute_Sql("alter table dbo.USysInfo add RegisterSMS smallint not null constraint DF_USysInfo_RegisterSMS default (0);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPIsRegistered")) Then
            ' BPIsRegistered starts at -1 rather than 0 in existing tblSetup2 rows. The remaining
            ' BP columns below are nullable with no default, so they start as null in every
            ' existing row.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPIsRegistered smallint not null constraint DF_tblSetup2_BPIsRegistered default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPBusinessName")) Then
            ' Each column is checked and added on its own. A database that already has some of
            ' these columns, for example after a partly finished run, only gains the missing ones.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPBusinessName nvarchar(1024) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPBusinessType")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPBusinessType nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPCompanyType")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPCompanyType nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPIndustry")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPIndustry nvarchar(256) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPRegistrationIdentifier")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPRegistrationIdentifier nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPRegionOfOperations")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPRegionOfOperations nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPEmail")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPEmail nvarchar(1024) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPPhone")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPPhone nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPStreet")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPStreet nvarchar(1024) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPCity")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPCity nvarchar(1024) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPStateProvince")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPStateProvince nvarchar(256) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPPostal")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPPostal nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPCountry")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPCountry nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPStockExchange")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPStockExchange nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPStockTicker")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPStockTicker nvarchar(128) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "BPWebsite")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add BPWebsite nvarchar(2048) null;")
        End If

        'QUOTE/RECEIPT AUTO-BILL (tblSetup2):
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBill")) Then
            ' SAAutoBill starts at 0 on existing rows, unlike most of the Include flags below,
            ' which start at -1.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBill smallint not null constraint DF_tblSetup2_SAAutoBill default (0);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteHeader")) Then
            ' Adding a nullable column with a default does not put that default into existing
            ' rows; SQL Server applies it only to later inserts unless WITH VALUES is given. The
            ' update that follows is therefore needed to put 'Quote' into rows already present. It
            ' sits inside the same guard, so it runs only on the run that creates the column.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteHeader nvarchar(50) null constraint DF_tblSetup2_SAAutoBillQuoteHeader default 'Quote';")
            ' The is null filter would keep a header that was already set. Inside this guard,
            ' though, the column is brand new, so every existing row is null and gets 'Quote'.
            m_Target.Execute_Sql("update dbo.tblSetup2 set SAAutoBillQuoteHeader = 'Quote' where SAAutoBillQuoteHeader is null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteType")) Then
            ' SAAutoBillQuoteType defaults to 1, the same value its receipt counterpart gets
            ' below.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteType smallint not null constraint DF_tblSetup2_SAAutoBillQuoteType default (1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeCompanyName")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeCompanyName smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeCompanyName default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeServiceAddress")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeServiceAddress smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeServiceAddress default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeSANotes")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeSANotes smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeSANotes default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteNote1")) Then
            ' The two note texts are nvarchar(max) and start null. Their paired IncludeNote flags
            ' below are not null and start at -1, so a flag can be set while its note is still
            ' empty.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteNote1 nvarchar(max) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteNote2")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteNote2 nvarchar(max) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeNote1")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeNote1 smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeNote1 default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeNote2")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeNote2 smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeNote2 default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeSAName")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeSAName smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeSAName default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeSAType")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeSAType smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeSAType default (-1);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteCustPricing")) Then
            ' CustPricing is the one quote setting here whose default is 2 instead of 0 or -1. The
            ' receipt counterpart below uses the same 2.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteCustPricing smallint not null constraint DF_tblSetup2_SAAutoBillQuoteCustPricing default (2);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteCustQty")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteCustQty smallint not null constraint DF_tblSetup2_SAAutoBillQuoteCustQty default (-1);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteColor1")) Then
            ' The two colour columns are plain int values with fixed defaults. The receipt colour
            ' columns below use exactly the same pair, so quotes and receipts start out alike.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteColor1 int not null constraint DF_tblSetup2_SAAutoBillQuoteColor1 default (11260901);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteColor2")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteColor2 int not null constraint DF_tblSetup2_SAAutoBillQuoteColor2 default (15921906);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeContractLength")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeContractLength smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeContractLength default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillQuoteIncludeContractExpiry")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillQuoteIncludeContractExpiry smallint not null constraint DF_tblSetup2_SAAutoBillQuoteIncludeContractExpiry default (-1);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptHeader")) Then
            ' This follows the quote header pattern: the nullable column's default covers only
            ' future inserts, so the update fills 'Receipt' into rows that existed before the
            ' column.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptHeader nvarchar(50) null constraint DF_tblSetup2_SAAutoBillReceiptHeader default 'Receipt';")
            m_Target.Execute_Sql("update dbo.tblSetup2 set SAAutoBillReceiptHeader = 'Receipt' where SAAutoBillReceiptHeader is null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptType")) Then
            ' Each receipt column from here mirrors a quote column above, with the same type and
            ' default. A change to a default in one set has a counterpart in the other.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptType smallint not null constraint DF_tblSetup2_SAAutoBillReceiptType default (1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeCompanyName")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeCompanyName smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeCompanyName default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeServiceAddress")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeServiceAddress smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeServiceAddress default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeSANotes")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeSANotes smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeSANotes default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptNote1")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptNote1 nvarchar(max) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptNote2")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptNote2 nvarchar(max) null;")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeNote1")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeNote1 smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeNote1 default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeNote2")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeNote2 smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeNote2 default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeSAName")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeSAName smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeSAName default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeSAType")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeSAType smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeSAType default (-1);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptCustPricing")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptCustPricing smallint not null constraint DF_tblSetup2_SAAutoBillReceiptCustPricing default (2);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptCustQty")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptCustQty smallint not null constraint DF_tblSetup2_SAAutoBillReceiptCustQty default (-1);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptColor1")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptColor1 int not null constraint DF_tblSetup2_SAAutoBillReceiptColor1 default (11260901);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptColor2")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptColor2 int not null constraint DF_tblSetup2_SAAutoBillReceiptColor2 default (15921906);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeContractLength")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeContractLength smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeContractLength default (-1);")
        End If
        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillReceiptIncludeContractExpiry")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillReceiptIncludeContractExpiry smallint not null constraint DF_tblSetup2_SAAutoBillReceiptIncludeContractExpiry default (-1);")
        End If

        If Not (m_Target.Field_Exists("tblSetup2", "SAAutoBillSetPendingWhenDeclined")) Then
            ' SetPendingWhenDeclined starts at 0 for existing rows, like SAAutoBill.
            m_Target.Execute_Sql("alter table dbo.tblSetup2 add SAAutoBillSetPendingWhenDeclined smallint not null constraint DF_tblSetup2_SAAutoBillSetPendingWhenDeclined default (0);")
        End If

        'CONTRACT AUTO-BILL:
        If Not (m_Target.Field_Exists("tblPayment", "SaveProfileOnFile")) Then
            ' tblPayment gains the save-profile flag, which is 0 on existing payments, and a
            ' nullable processed date. That date stays null for every existing payment until
            ' something writes it.
            m_Target.Execute_Sql("alter table dbo.tblPayment add SaveProfileOnFile smallint not null constraint DF_tblPayment_SaveProfileOnFile default (0);")
        End If
        If Not (m_Target.Field_Exists("tblPayment", "SaveProfileOnFileProcessedDate")) Then
            m_Target.Execute_Sql("alter table dbo.tblPayment add SaveProfileOnFileProcessedDate datetime null;")
        End If
        If Not (m_Target.Field_Exists("tblContract", "AutoBill")) Then
            ' Existing contracts get AutoBill = 0, while ProfileId and NextBillDate start null.
            ' This step alone leaves no existing contract holding a bill date.
            m_Target.Execute_Sql("alter table dbo.tblContract add AutoBill smallint not null constraint DF_tblContract_AutoBill default (0);")
        End If
        If Not (m_Target.Field_Exists("tblContract", "ProfileId")) Then
            m_Target.Execute_Sql("alter table dbo.tblContract add ProfileId nvarchar(50) null;")
        End If
        If Not (m_Target.Field_Exists("tblContract", "NextBillDate")) Then
            m_Target.Execute_Sql("alter table dbo.tblContract add NextBillDate datetime null;")
        End If
        If Not (m_Target.Field_Exists("tblContract", "SchedRecurOpt1")) Then
            ' 1 = monthly, 2 = yearly. Monthy = same date every month, Yearly = same day-of-month within the same month each year.
            m_Target.Execute_Sql("alter table dbo.tblContract add SchedRecurOpt1 smallint not null constraint DF_tblContract_SchedRecurOpt1 default (1);")
        End If
        If Not (m_Target.Field_Exists("tblContract", "SchedRecurOpt2")) Then
            ' months of the year (1-12), ex: 2,3,6,7,11, if SchedRecurOpt1 = 2, else null if SchedRecurOpt1 = 1.
            m_Target.Execute_Sql("alter table dbo.tblContract add SchedRecurOpt2 nvarchar(255) null;")
        End If
        If Not (m_Target.Field_Exists("tblContract", "SchedRecurDesc")) Then
            ' plain english description of scheduled payments (ex: 'Monthly, next Feb 2, 2018').
            m_Target.Execute_Sql("alter table dbo.tblContract add SchedRecurDesc nvarchar(255) null;")
        End If

        ' These two contract invoice views go through do_Table on every run of this step. They
        ' come after the tblContract columns above, so if their definitions select any of the new
        ' columns, those columns already exist.
        If Not (do_Table(Nothing, New vwContractInvoice(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on vwContractInvoice.")
        If Not (do_Table(Nothing, New vwContractHistoryInvoice(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on vwContractHistoryInvoice.")

        If Not (m_Target.Table_Exists("tblSetupEmailContractQuote")) Then
            ' Table creation and seeding both sit inside the Table_Exists guard, so
            ' Insert_Initial_Data runs only on the run that creates the table. On a re-run the
            ' existing table and its rows are left untouched, and no seed rows are added twice.
            Dim o As ITable = New tblSetupEmailContractQuote(Nothing, m_Target)
            If Not (do_Table(Nothing, o, Nothing, Nothing)) Then Throw New Exception("Upgrade failed on tblSetupEmailContractQuote.")
            o.Insert_Initial_Data()
        End If
        If Not (m_Target.Table_Exists("tblSetupEmailContractReceipt")) Then
            ' This uses the same create-then-seed pattern, guarded by the table's absence.
            Dim o As ITable = New tblSetupEmailContractReceipt(Nothing, m_Target)
            If Not (do_Table(Nothing, o, Nothing, Nothing)) Then Throw New Exception("Upgrade failed on tblSetupEmailContractReceipt.")
            o.Insert_Initial_Data()
        End If
        If Not (m_Target.Table_Exists("tblSetupEmailPaymentFailure")) Then
            ' This uses the same create-then-seed pattern again; the seed rows are inserted only
            ' right after the table is built.
            Dim o As ITable = New tblSetupEmailPaymentFailure(Nothing, m_Target)
            If Not (do_Table(Nothing, o, Nothing, Nothing)) Then Throw New Exception("Upgrade failed on tblSetupEmailPaymentFailure.")
            o.Insert_Initial_Data()
        End If

        If Not (m_Target.Field_Exists("tblPayment", "ContractRecordId")) Then
            ' The foreign key is declared inline, so tblContract with its Id column must already
            ' exist when this runs. The guard checks only the column, so a tblPayment that already
            ' has ContractRecordId gets no foreign key from here.
            m_Target.Execute_Sql("alter table dbo.tblPayment add ContractRecordId uniqueidentifier null constraint FK_tblPayment_ContractRecordId foreign key (ContractRecordId) references tblContract (Id);")
        End If
        If Not (m_Target.Index_Exists("tblPayment", "IX_tblPayment_ContractRecordId")) Then
            ' The index has its own Index_Exists guard, separate from the column's. A database
            ' where the column exists but the index does not still gets the index.
            m_Target.Execute_Sql("CREATE NONCLUSTERED INDEX IX_tblPayment_ContractRecordId ON dbo.tblPayment (ContractRecordId ASC) ON [PRIMARY];")
        End If

        'uspCreateJobPaymentTotalsView pre-version requirements:
        If Not (do_Table(Nothing, New uspCreateJobPaymentTotalsView(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspCreateJobPaymentTotalsView.")
        ' This exec has no guard and runs on every pass, right after do_Table has put the
        ' procedure in place. It must come after that call, because executing a procedure that
        ' does not yet exist fails. It also runs ahead of vwPayment and the other objects that
        ' follow.
        m_Target.Execute_Sql("exec dbo.uspCreateJobPaymentTotalsView")

        ' The auto-bill views and functions below are processed in the listed order. A False
        ' result from do_Table throws and leaves every object after it unprocessed until the next
        ' run.
        If Not (do_Table(Nothing, New vwPayment(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on vwPayment.")
        If Not (do_Table(Nothing, New vwSaveProfileOnFile(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on vwSaveProfileOnFile.")
        If Not (do_Table(Nothing, New vwContractAutoBillDue(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on vwContractAutoBillDue.")
        ' fnNextMonthlyDate comes before fnNextContractAutoBillDate and
        ' uspUpdateContractNextBillDate. If either of those refers to it, it is already present
        ' when they are built.
        If Not (do_Table(Nothing, New fnNextMonthlyDate(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on fnNextMonthlyDate.")
        If Not (do_Table(Nothing, New fnNextContractAutoBillDate(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on fnNextContractAutoBillDate.")
        If Not (do_Table(Nothing, New uspUpdateContractNextBillDate(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspUpdateContractNextBillDate.")
        If Not (do_Table(Nothing, New fnContractStatusToString(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on fnContractStatusToString.")
        If Not (do_Table(Nothing, New vwContractAutoBillWithLastPayment(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on vwContractAutoBillWithLastPayment.")

        If Not (m_Target.Field_Exists("USysInfo", "Patch182")) Then
            ' The Patch182 bit column serves as a run-once marker. As a not null bit with default
            ' 0, it gives existing USysInfo rows 0, which lets the permission change below go
            ' through once.
            m_Target.Execute_Sql("alter table dbo.USysInfo add Patch182 bit not null CONSTRAINT DF_USysInfo_Patch182 DEFAULT ((0));")
        End If
        ' Execute_Scalar_Integer reads Patch182 from the top row, and 0 means the permission
        ' change has not been applied yet. The tblUser update and setting Patch182 to 1 are sent
        ' in one batch inside one transaction. Once Patch182 reads 1, later runs skip the block,
        ' so the flag clear is not repeated.
        If m_Target.Execute_Scalar_Integer("select top 1 Patch182 from dbo.USysInfo") = 0 Then
            m_Target.Execute_Sql("begin transaction update dbo.tblUser set Permissions02 = dbo.fnBitFlagClear(Permissions02, 8); update dbo.USysInfo set Patch182 = 1; commit transaction")
        End If

        If Not (m_Target.Field_Exists("USysInfo", "AutoBillSemaphoreGuid")) Then
            ' The semaphore guid and date columns are nullable and start null in every row. They
            ' are added before uspMsgSemaphore is processed, so the columns are in place if the
            ' procedure refers to them.
            m_Target.Execute_Sql("alter table dbo.USysInfo add AutoBillSemaphoreGuid uniqueidentifier null;")
        End If
        If Not (m_Target.Field_Exists("USysInfo", "AutoBillSemaphoreDate")) Then
            m_Target.Execute_Sql("alter table dbo.USysInfo add AutoBillSemaphoreDate datetime null;")
        End If
        If Not (do_Table(Nothing, New uspMsgSemaphore(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspMsgSemaphore.")

        If Not (m_Target.Field_Exists("tblPaymentOrphan", "ContractRecordId")) Then
            ' tblPaymentOrphan gets the same two column names as tblPayment above, but both are
            ' nullable, with no default and no foreign key. Existing orphan rows therefore hold
            ' null in each.
            m_Target.Execute_Sql("alter table dbo.tblPaymentOrphan add ContractRecordId uniqueidentifier null;")
        End If
        If Not (m_Target.Field_Exists("tblPaymentOrphan", "SaveProfileOnFile")) Then
            m_Target.Execute_Sql("alter table dbo.tblPaymentOrphan add SaveProfileOnFile smallint null;")
        End If

        ' This is processed after the tblPayment and tblPaymentOrphan columns are added. If the
        ' procedure writes ContractRecordId or SaveProfileOnFile to either table, the columns are
        ' there.
        If Not (do_Table(Nothing, New uspReceiveHppPayment(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspReceiveHppPayment.")

        If Not (m_Target.Field_Exists("raldaVia_Settings", "NtDbInstanceId")) Then
            ' The column is nullable with no default, so existing settings rows get null, not a
            ' generated identifier.
            m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add NtDbInstanceId uniqueidentifier null;")
        End If

        ' This is the last object of this step and, like the other do_Table calls, runs on every
        ' pass regardless of earlier runs.
        If Not (do_Table(Nothing, New uspiFleetRemindersRefresh(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspiFleetRemindersRefresh.")

    End Sub

    ''' <summary>
    ''' Moves the schema from 1.0.183 to 1.0.184 by passing seven prospect, customer, job and
    ''' location procedures to do_Table. There are no existence checks and no column changes, so
    ''' every run redoes all seven. The first False result throws and leaves the rest for a later
    ''' run.
    ''' </summary>
    Public Sub do_Update_1_0_183()
        '-------------------------------------------------------------------------------------
        ' 1.0.183 -> 1.0.184
        '-------------------------------------------------------------------------------------

        'NEW PROPS AND FIELDS FOR PROSPECT DOCS

        If Not (do_Table(Nothing, New uspCustomerFromProspect(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspCustomerFromProspect.")
        If Not (do_Table(Nothing, New uspJobFromProspectJob(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
        If Not (do_Table(Nothing, New uspLocationFromProspectLocation(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")
        ' Each procedure here is handled independently; a failure at this point leaves the
        ' conversion procedures before it already processed and the ones after it untouched.
        If Not (do_Table(Nothing, New uspLocationOrJobAdd(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspLocationOrJobAdd.")
        If Not (do_Table(Nothing, New uspProspectFromCustomer(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspProspectFromCustomer.")
        If Not (do_Table(Nothing, New uspProspectLocationFromLocation(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspProspectLocationFromLocation.")
        If Not (do_Table(Nothing, New uspProspectLocationOrJobAdd(Nothing, m_Target), Nothing, Nothing)) Then Throw New Exception("Upgrade failed on uspProspectLocationOrJobAdd.")

    End Sub

    ''' <summary>
    ''' Moves the schema from 1.0.184 to 1.0.185 by adding a nullable NewsUrlGuid to both tblSetup
    ''' and tblUser. With no default, every existing setup and user row starts with null. Each table
    ''' is checked separately, so a database that already has the column on one table gains it only
    ''' on the other.
    ''' </summary>
    Public Sub do_Update_1_0_184()
        '-------------------------------------------------------------------------------------
        ' 1.0.184 -> 1.0.185
        '-------------------------------------------------------------------------------------

        If Not (m_Target.Field_Exists("tblSetup", "NewsUrlGuid")) Then
            m_Target.Execute_Sql("alter table dbo.tblSetup add NewsUrlGuid uniqueidentifier null;")
        End If
        If Not (m_Target.Field_Exists("tblUser", "NewsUrlGuid")) Then
            m_Target.Execute_Sql("alter table dbo.tblUser add NewsUrlGuid uniqueidentifier null;")
        End If

    End Sub

End Class
