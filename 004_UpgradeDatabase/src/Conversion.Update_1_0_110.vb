' Brings a target SQL Server database to the 1.0.110 level by creating tables, adding columns and
' indexes, replacing old triggers, and installing triggers, views, stored procedures and
' functions. Every step either uses m_Target for existence checks and raw SQL, or wraps the object
' as an ITable and hands it to do_Table. A False from do_Table stops the run with an exception
' naming the object. Tables, columns, indexes and views are guarded so a rerun skips what is
' already there, while triggers, procedures and functions go to do_Table on every run. Steps run
' top to bottom and their order matters: each table comes before the columns added to it, and each
' column before its index.
Imports System.Data.SqlClient


Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' Takes no input and returns nothing; its only state is the m_Target database wrapper shared
    ''' across the partial class. Failure surfaces only as a thrown Exception, and nothing here
    ''' rolls back the steps already done, so the guarded steps let a rerun pick up where the last
    ''' one stopped.
    ''' </summary>
    Public Sub do_Update_1_0_110()

        ' Each table is built only when absent. An existing table is left as it is, so changes to
        ' a table class's definition do not reach databases that already have that table.
        If Not m_Target.Table_Exists("tblRtzSync") Then
            ' The table object gets Nothing as its first argument and m_Target as its database,
            ' and do_Table gets Nothing for three of its four arguments; every do_Table call in
            ' this method follows that pattern.
            Dim tbl As ITable = New tblRtzSync(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                ' Throwing here ends the whole method, so no later table, column, trigger or view
                ' step runs in that pass.
                Throw New Exception("Upgrade failed on tblRtzSync.")
            End If
        End If

        If Not m_Target.Table_Exists("tblRtzSyncProperty") Then
            Dim tbl As ITable = New tblRtzSyncProperty(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzSyncProp.")
            End If
        End If

        If Not m_Target.Table_Exists("tblRtzDSArchive") Then
            Dim tbl As ITable = New tblRtzDSArchive(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzDSArchive.")
            End If
        End If

        If Not m_Target.Table_Exists("tblRtzUpHandset") Then
            Dim tbl As ITable = New tblRtzUpHandset(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzUpHandset.")
            End If
        End If

        ' Checked after the table step, so the column is added to a table created earlier without
        ' it and skipped when already present. NOT NULL with a DEFAULT makes SQL Server fill every
        ' existing row with 0 as the column is added; without the default the ALTER would fail on
        ' a table that holds rows.
        If Not m_Target.Field_Exists("tblRtzUpHandset", "DoReset") Then
            ' Naming the constraint gives it a fixed name instead of a system-generated one, so
            ' later scripts can refer to it by that name.
            Dim sql As String = "alter table dbo.tblRtzUpHandset add DoReset smallint NOT NULL CONSTRAINT DF_tblRtzUpHandset_DoReset DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If

        If Not m_Target.Table_Exists("tblRtzUpEstimate") Then
            Dim tbl As ITable = New tblRtzUpEstimate(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzUpEstimate.")
            End If
        End If

        If Not m_Target.Table_Exists("tblRtzUpEstimateItem") Then
            Dim tbl As ITable = New tblRtzUpEstimateItem(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzUpEstimateItem.")
            End If
        End If

        If Not m_Target.Table_Exists("tblRtzUpContact") Then
            Dim tbl As ITable = New tblRtzUpContact(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzUpContact.")
            End If
        End If

        If Not m_Target.Table_Exists("tblRtzDeviceSetup") Then
            Dim tbl As ITable = New tblRtzDeviceSetup(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzDeviceSetup.")
            End If
        End If

        If Not m_Target.Table_Exists("tblRtzDeviceAssign") Then
            Dim tbl As ITable = New tblRtzDeviceAssign(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzDeviceAssign.")
            End If
        End If

        If Not m_Target.Table_Exists("tblRtzActivity") Then
            Dim tbl As ITable = New tblRtzActivity(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzActivity.")
            End If
        End If

        ' tblRtzQueue must exist before the four column steps and the index step below, all of
        ' which alter it.
        If Not m_Target.Table_Exists("tblRtzQueue") Then
            Dim tbl As ITable = New tblRtzQueue(Nothing, m_Target)
            If Not do_Table(Nothing, tbl, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblRtzQueue.")
            End If
        End If

        ' RequestResend, RequestSent and Ignored follow the DoReset pattern: each is a NOT NULL
        ' bit with a named default, so every existing queue row starts with 0 in each flag.
        If Not m_Target.Field_Exists("tblRtzQueue", "RequestResend") Then
            Dim sql As String = _
                "alter table dbo.tblRtzQueue add RequestResend bit not null " & _
                "CONSTRAINT DF_tblRtzQueue_RequestResend  DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If

        If Not m_Target.Field_Exists("tblRtzQueue", "RequestSent") Then
            Dim sql As String = _
                "alter table dbo.tblRtzQueue add RequestSent bit not null " & _
                "CONSTRAINT DF_tblRtzQueue_RequestSent  DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If

        If Not m_Target.Field_Exists("tblRtzQueue", "Ignored") Then
            Dim sql As String = _
                "alter table dbo.tblRtzQueue add Ignored bit not null " & _
                "CONSTRAINT DF_tblRtzQueue_Ignored  DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If

        ' ObjectId is nullable with no default, so existing rows get NULL and no constraint is
        ' needed.
        If Not m_Target.Field_Exists("tblRtzQueue", "ObjectId") Then
            Dim sql As String = "alter table dbo.tblRtzQueue add ObjectId uniqueidentifier NULL;"
            m_Target.Execute_Sql(sql)
        End If

        ' This must follow the ObjectId step, because CREATE INDEX on a missing column fails. The
        ' existence test is inside the SQL, so the statement is sent on every run and SQL Server
        ' skips it once an index of that name appears in sysindexes. The lookup matches by name
        ' alone, across all tables.
        Dim DoIt As String = "if not exists(Select 1 from sysindexes " & _
        "where name ='IX_tblRtzQueue_ObjectId') " & _
        "CREATE NONCLUSTERED INDEX IX_tblRtzQueue_ObjectId " & _
        "ON dbo.tblRtzQueue (ObjectId ASC) ON [PRIMARY];"
        m_Target.Execute_Sql(DoIt)

        ' db_rtzkey is nullable, so existing USysInfo rows get NULL.
        If Not m_Target.Field_Exists("USysInfo", "db_rtzkey") Then
            Dim sql As String = "alter table dbo.USysInfo add db_rtzkey [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sql)
        End If

        ' Same NOT NULL and default 0 pattern as DoReset, so every existing tblSetup2 row reads 0
        ' after the change.
        If Not m_Target.Field_Exists("tblSetup2", "BeldaraSyncNow") Then
            Dim sql As String = _
                "alter table dbo.tblSetup2 add BeldaraSyncNow smallint NOT NULL " & _
                "CONSTRAINT DF_tblSetup2_BeldaraSyncNow  DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If

        ' NTEditSeq is added to tblCustomer, tblCorrespondence and tblJobItem in three separate
        ' guarded steps. A run that stopped partway therefore adds only the missing ones, and
        ' every existing row starts at 0.
        If Not m_Target.Field_Exists("tblCustomer", "NTEditSeq") Then
            Dim sql As String = _
                "alter table dbo.tblCustomer add NTEditSeq int NOT NULL" & _
                " CONSTRAINT DF_tblCustomer_NTEditSeq DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If

        If Not m_Target.Field_Exists("tblCorrespondence", "NTEditSeq") Then
            Dim sql As String = _
                "alter table dbo.tblCorrespondence add NTEditSeq int NOT NULL" & _
                " CONSTRAINT DF_tblCorrespondence_NTEditSeq DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If

        If Not m_Target.Field_Exists("tblJobItem", "NTEditSeq") Then
            Dim sql As String = _
                "alter table dbo.tblJobItem add NTEditSeq int NOT NULL" & _
                " CONSTRAINT DF_tblJobItem_NTEditSeq DEFAULT ((0));"
            m_Target.Execute_Sql(sql)
        End If

        ' RefId must exist before the index in the next step is built, for the same reason as
        ' ObjectId above.
        If Not m_Target.Field_Exists("tblRtzSync", "RefId") Then
            Dim sql As String = "alter table dbo.tblRtzSync add RefId uniqueidentifier NULL;"
            m_Target.Execute_Sql(sql)
        End If

        ' Sent on every run; the inline IF NOT EXISTS makes it a no-op once IX_tblRtzSync_RefId is
        ' present.
        Dim DoIt1 As String = "if not exists(Select 1 from sysindexes " & _
        "where name ='IX_tblRtzSync_RefId') " & _
        "CREATE NONCLUSTERED INDEX IX_tblRtzSync_RefId " & _
        "ON dbo.tblRtzSync (RefId ASC) ON [PRIMARY];"
        m_Target.Execute_Sql(DoIt1)

        ' From here on, triggers are not guarded: each is handed to do_Table on every run, so a
        ' rerun relies on do_Table coping with a trigger that already exists. They come after all
        ' the table and column steps, so a trigger body that refers to those tables or columns
        ' finds them in place when it is created.
        Dim tr1 As ITable = New trgRtzDeviceSetup_InsertUpdate(Nothing, m_Target)
        If Not do_Table(Nothing, tr1, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgRtzDeviceSetup_InsertUpdate.")
        End If

        Dim tr2 As ITable = New trgRtzDeviceAssign_InsertUpdate(Nothing, m_Target)
        If Not do_Table(Nothing, tr2, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgRtzDeviceAssign_InsertUpdate.")
        End If

        Dim tr3 As ITable = New trgRtzUpEstimate_Update(Nothing, m_Target)
        If Not do_Table(Nothing, tr3, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgRtzUpEstimate_Update.")
        End If

        Dim tr4 As ITable = New trgRtzUpContact_Update(Nothing, m_Target)
        If Not do_Table(Nothing, tr4, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgRtzUpContact_Update.")
        End If

        Dim tr5 As ITable = New trgCustomerBeldara_Update(Nothing, m_Target)
        If Not do_Table(Nothing, tr5, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgCustomerBeldara_Update.")
        End If

        Dim tr6 As ITable = New trgJobItemBeldara_Update(Nothing, m_Target)
        If Not do_Table(Nothing, tr6, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgJobItemBeldara_Update.")
        End If

        Dim tr7 As ITable = New trgItemListBeldara_InsertUpdateDelete(Nothing, m_Target)
        If Not do_Table(Nothing, tr7, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgItemListBeldara_InsertUpdateDelete.")
        End If

        Dim tr9 As ITable = New trgCorrespondenceBeldara_InsertUpdateDelete(Nothing, m_Target)
        If Not do_Table(Nothing, tr9, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgCorrespondenceBeldara_InsertUpdateDelete.")
        End If

        Dim tr10 As ITable = New trgSetupBeldara_InsertUpdate(Nothing, m_Target)
        If Not do_Table(Nothing, tr10, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgSetupBeldara_InsertUpdate.")
        End If

        Dim tr11 As ITable = New trgSetup2(Nothing, m_Target)
        If Not do_Table(Nothing, tr11, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgSetup2.")
        End If

        ' Views are guarded by View_Exists, so a database that already has vwSalesRep keeps its
        ' current definition.
        If Not m_Target.View_Exists("vwSalesRep") Then
            Dim v1 As ITable = New vwSalesRep(Nothing, m_Target)
            If Not do_Table(Nothing, v1, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwSalesRep.")
            End If
        End If

        ' Stored procedures, like the triggers, go to do_Table without an existence check. They
        ' follow the tables, columns and vwSalesRep created above.
        Dim sp1 As ITable = New uspRtzItemListChanges(Nothing, m_Target)
        If Not do_Table(Nothing, sp1, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRtzItemListChanges.")
        End If

        Dim sp2 As ITable = New uspRtzContacts(Nothing, m_Target)
        If Not do_Table(Nothing, sp2, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRtzContacts.")
        End If

        Dim sp3 As ITable = New uspRtzEstimates(Nothing, m_Target)
        If Not do_Table(Nothing, sp3, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRtzEstimates.")
        End If

        Dim sp4 As ITable = New uspRtzHandsets(Nothing, m_Target)
        If Not do_Table(Nothing, sp4, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRtzHandsets.")
        End If

        Dim sp5 As ITable = New uspRtzResetHandsets(Nothing, m_Target)
        If Not do_Table(Nothing, sp5, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRtzResetHandsets.")
        End If

        Dim sp6 As ITable = New uspRtzRemoveContactEstimate(Nothing, m_Target)
        If Not do_Table(Nothing, sp6, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRtzRemoveContactEstimate.")
        End If

       
        ' The old raldaVia triggers are dropped before trgSetupUDF, trgSalesTax and trgQBTaxCodes
        ' are installed below. Each drop is guarded because DROP TRIGGER fails when the trigger is
        ' absent, and that would stop a rerun.
        If m_Target.Trigger_Exists("trigger1_tblSetupUDF_raldaVia") Then
            m_Target.Execute_Sql("drop trigger trigger1_tblSetupUDF_raldaVia")
        End If

        If m_Target.Trigger_Exists("trigger2_tblSetupUDF_raldaVia") Then
            m_Target.Execute_Sql("drop trigger trigger2_tblSetupUDF_raldaVia")
        End If

        If m_Target.Trigger_Exists("trigger1_tblSalesTax_raldaVia") Then
            m_Target.Execute_Sql("drop trigger trigger1_tblSalesTax_raldaVia")
        End If

        If m_Target.Trigger_Exists("trigger2_tblSalesTax_raldaVia") Then
            m_Target.Execute_Sql("drop trigger trigger2_tblSalesTax_raldaVia")
        End If
        If m_Target.Trigger_Exists("trigger1_tblQBTaxCodes_raldaVia") Then
            m_Target.Execute_Sql("drop trigger trigger1_tblQBTaxCodes_raldaVia")
        End If

        If m_Target.Trigger_Exists("trigger2_tblQBTaxCodes_raldaVia") Then
            m_Target.Execute_Sql("drop trigger trigger2_tblQBTaxCodes_raldaVia")
        End If


        ' These installs must come after the drops above. trgMarketing and trgtblSalesTaxGroup sit
        ' among them, but no raldaVia trigger is dropped for either of them.
        Dim tr12 As ITable = New trgSetupUDF(Nothing, m_Target)
        If Not do_Table(Nothing, tr12, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgSetupUDF.")
        End If

        Dim tr13 As ITable = New trgMarketing(Nothing, m_Target)
        If Not do_Table(Nothing, tr13, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgMarketing.")
        End If

        Dim tr14 As ITable = New trgSalesTax(Nothing, m_Target)
        If Not do_Table(Nothing, tr14, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgSalesTax.")
        End If
        Dim tr15 As ITable = New trgtblSalesTaxGroup(Nothing, m_Target)
        If Not do_Table(Nothing, tr15, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgtblSalesTaxGroup.")
        End If

        Dim tr16 As ITable = New trgQBTaxCodes(Nothing, m_Target)
        If Not do_Table(Nothing, tr16, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgQBTaxCodes.")
        End If

        ' Functions are installed after every trigger and procedure and before the views below.
        ' Like the triggers and procedures, they have no existence guard.
        Dim fn0 As ITable = New fnIsBeldaraCustomer(Nothing, m_Target)
        If Not do_Table(Nothing, fn0, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnIsBeldaraCustomer.")
        End If

        Dim fn1 As ITable = New fnParentFullName(Nothing, m_Target)
        If Not do_Table(Nothing, fn1, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnParentFullName.")
        End If

        Dim fn2 As ITable = New fnChildCustomerIds(Nothing, m_Target)
        If Not do_Table(Nothing, fn2, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnChildCustomerIds.")
        End If

        Dim fn3 As ITable = New fnJobStatusToString(Nothing, m_Target)
        If Not do_Table(Nothing, fn3, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on fnJobStatusToString.")
        End If

        ' The remaining views use the same guard as vwSalesRep. They are declared with their own
        ' class types rather than ITable, yet are passed to do_Table the same way.
        If Not m_Target.View_Exists("vwMarketingData") Then
            Dim v1 As vwMarketingData = New vwMarketingData(Nothing, m_Target)
            If Not do_Table(Nothing, v1, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwMarketingData.")
            End If
        End If

        If Not m_Target.View_Exists("vwReportScheduleAdditionalDates") Then
            Dim v1 As vwReportScheduleAdditionalDates = New vwReportScheduleAdditionalDates(Nothing, m_Target)
            If Not do_Table(Nothing, v1, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
            End If
        End If

        If Not m_Target.View_Exists("vwReportScheduleAdditionalEmployees") Then
            Dim v1 As vwReportScheduleAdditionalEmployees = New vwReportScheduleAdditionalEmployees(Nothing, m_Target)
            If Not do_Table(Nothing, v1, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
            End If
        End If

        If Not m_Target.View_Exists("vwReportHistoryAssigns") Then
            Dim v1 As vwReportHistoryAssigns = New vwReportHistoryAssigns(Nothing, m_Target)
            If Not do_Table(Nothing, v1, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwReportHistoryAssigns.")
            End If
        End If

        ' vwSearchAll is the final step. If it fails, every earlier step has already been applied,
        ' and a rerun skips the guarded steps while reinstalling the unguarded triggers,
        ' procedures and functions.
        If Not m_Target.View_Exists("vwSearchAll") Then
            Dim v1 As vwSearchAll = New vwSearchAll(Nothing, m_Target)
            If Not do_Table(Nothing, v1, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwSearchAll.")
            End If
        End If

    End Sub

End Class
