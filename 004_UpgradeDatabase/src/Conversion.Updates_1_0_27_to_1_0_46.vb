' Applies the database schema changes for versions 1.0.27 to 1.0.46, with one public Sub per
' version, all working on the database held in m_Target. Most steps first ask m_Target whether a
' column, table, view, function, procedure or trigger already exists, or how wide a column is, so
' a rerun skips work already done. Other steps rebuild an object every time. Each object is built
' as an ITable bound to m_Target and passed to do_Table; a False result becomes an Exception
' naming the object, which stops the rest of that version's Sub. Later versions build on earlier
' ones: for example, 1.0.46 adds columns to raldaVia_Settings, which 1.0.33 creates when it is
' missing, so the Subs must run in version order.
Imports MiroRia

Partial Public Class Conversion
    Implements IConversion

    '***************************************************************************
    '   1.0.27
    '
    '***************************************************************************
    Public Sub do_Update_1_0_27()

        Dim Table As ITable

        ' No existence check guards this, so the procedure goes through do_Table on every call of
        ' this Sub. Whether a rerun succeeds therefore depends on how do_Table handles an object
        ' that already exists.
        Table = New uspJobFromProspectJob(Nothing, m_Target)

        ' do_Table's Boolean result is the only failure signal checked. Throwing ends the Sub, so
        ' nothing after a failed object runs against a partly upgraded schema.
        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspJobFromProspectJob.")
        End If

    End Sub

    '***************************************************************************
    '   1.0.28
    '
    '***************************************************************************
    Public Sub do_Update_1_0_28()

        Dim Sql As String
        Dim tblSetupUrls As tblSetupUrls

        If Not m_Target.Field_Exists("tblSetup", "SCustomForms") Then
            ' The named DEFAULT is what allows a NOT NULL column on a table that already has rows:
            ' SQL Server fills each existing row with 0 when the column is added.
            Sql = "alter table dbo.tblSetup add SCustomForms [smallint] NOT NULL CONSTRAINT [DF_tblSetup_SCustomForms] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        ' The object is built before the existence check but is used only when the table is
        ' missing.
        tblSetupUrls = New tblSetupUrls(Nothing, m_Target)

        If m_Target.Table_Exists("tblSetupUrls") = False Then
            If Not Me.do_Table(Nothing, tblSetupUrls, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on tblSetupUrls.")
            End If

            ' Indexes, keys and initial data follow only a fresh creation, in that order. An
            ' existing tblSetupUrls keeps its rows, so a rerun does not insert the initial data
            ' twice.
            tblSetupUrls.Create_Indexes_And_Keys()
            tblSetupUrls.Insert_Initial_Data()
        End If

    End Sub

    '***************************************************************************
    '   1.0.29
    '
    '***************************************************************************
    Public Sub do_Update_1_0_29()

        Dim Table As ITable

        Table = New uspRescheduleRecurringService(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If

    End Sub

    '***************************************************************************
    '   1.0.30
    '
    '***************************************************************************
    Public Sub do_Update_1_0_30()

        Dim Table As ITable

        Table = New uspCustomDatesAdd(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspCustomDatesAdd.")
        End If

    End Sub

    '***************************************************************************
    '   1.0.31
    '
    '***************************************************************************
    Public Sub do_Update_1_0_31()

        Dim Sql As String

        ' Each column has its own guard. A table that already has SOTxnID but lacks SOEditSequence
        ' gets only the missing column. Both columns are NULL, so existing rows need no default.
        If Not m_Target.Field_Exists("tblCustomer", "SOTxnID") Then
            Sql = "alter table dbo.tblCustomer add SOTxnID [nvarchar](50) NULL;"

            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblCustomer", "SOEditSequence") Then
            Sql = "alter table dbo.tblCustomer add SOEditSequence [nvarchar](50) NULL;"

            m_Target.Execute_Sql(Sql)
        End If

    End Sub

    '***************************************************************************
    '   1.0.32
    '
    '***************************************************************************
    Public Sub do_Update_1_0_32()

        Dim i As Integer
        Dim Sql As String

        ' Builds one UPDATE per pair. For i = 3 the text reads SET tblCustomer.CUDF3 =
        ' tblCustomer.JUDF3, tblCustomer.JUDF3 = Null ... And (tblCustomer.JUDF3 Is Not Null), and
        ' the Integer i is concatenated as its digits. Only rows with RecordType 0, 1, 10 or 11
        ' are touched.
        For i = 1 To 12
            ' In a T-SQL UPDATE, every right-hand side reads the row's values from before the
            ' update. CUDFn therefore receives the old JUDFn even though JUDFn is set to Null in
            ' the same SET. A rerun moves only the JUDF values that are non-null at that time,
            ' writing over the matching CUDF.
            Sql = "UPDATE tblCustomer SET tblCustomer.CUDF" & i & " = tblCustomer.JUDF" & i & ", tblCustomer.JUDF" & i & " = Null WHERE(((tblCustomer.RecordType = 0) Or (tblCustomer.RecordType = 1) Or (tblCustomer.RecordType = 10) Or (tblCustomer.RecordType = 11)) And (tblCustomer.JUDF" & i & " Is Not Null))"
            m_Target.Execute_Sql(Sql)
        Next

    End Sub

    '***************************************************************************
    '   1.0.33
    '
    '***************************************************************************
    Public Sub do_Update_1_0_33()

        Dim Sql As String
        Dim Table As ITable

        ' This guard is the reverse of the add guards: the DROP runs only while the column is
        ' still present, so a rerun issues nothing.
        If m_Target.Field_Exists("tblUser", "HandsetNumber") Then
            Sql = "alter table dbo.tblUser drop column HandsetNumber;"

            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblUser", "raldaViaDevice") Then
            Sql = "alter table dbo.tblUser add raldaViaDevice [uniqueidentifier] NULL;"

            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("USysInfo", "db_ifleetkey") Then
            Sql = "alter table dbo.USysInfo add db_ifleetkey [nvarchar](255) NULL;"

            m_Target.Execute_Sql(Sql)
        End If

        ' Indexes and keys are created only along with the table. An existing raldaVia_SetupChanges
        ' is left as it is.
        If Not m_Target.Table_Exists("raldaVia_SetupChanges") Then
            ' Declared inside the If block, so the variable exists only when the table is being
            ' created.
            Dim raldaVia_SetupChanges As raldaVia_SetupChanges = New raldaVia_SetupChanges(Nothing, m_Target)

            If Not Me.do_Table(Nothing, raldaVia_SetupChanges, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on raldaVia_SetupChanges.")
            End If

            raldaVia_SetupChanges.Create_Indexes_And_Keys()
        End If

        If Not m_Target.Table_Exists("raldaVia_Settings") Then
            Dim raldaVia_Settings As raldaVia_Settings = New raldaVia_Settings(Nothing, m_Target)

            If Not Me.do_Table(Nothing, raldaVia_Settings, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on raldaVia_Settings.")
            End If

            raldaVia_Settings.Create_Indexes_And_Keys()
        End If

        ' Unlike the two tables above, these four are not built in this Sub. They are passed by
        ' name to check_Missing_Table.
        Me.check_Missing_Table("raldaVia_Handsets")
        Me.check_Missing_Table("raldaVia_Jobs")
        Me.check_Missing_Table("raldaVia_Activity")
        Me.check_Missing_Table("tbliFleetDeviceSetup")

        ' Functions, views, procedures and triggers from here on are each checked with the
        ' matching existence method. Once an object exists, this Sub never replaces it, so a
        ' changed definition needs an unguarded do_Table call, as 1.0.46 does for uspiFleetJobsNew
        ' and uspiFleetJobsToRemove.
        If Not m_Target.Function_Exists("fnQbItemTypeText") Then
            Table = New fnQbItemTypeText(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnQbItemTypeText.")
            End If
        End If

        If Not m_Target.Function_Exists("fnJobValue") Then
            Table = New fnJobValue(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnJobValue.")
            End If
        End If

        If Not m_Target.View_Exists("vwiFleetSettings") Then
            Table = New vwiFleetSettings(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwiFleetSettings.")
            End If
        End If

        If Not m_Target.Stored_Procedure_Exists("uspiFleetJobsNew") Then
            Table = New uspiFleetJobsNew(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
            End If
        End If

        If Not m_Target.Stored_Procedure_Exists("uspiFleetJobsToRemove") Then
            Table = New uspiFleetJobsToRemove(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspiFleetJobsToRemove.")
            End If
        End If

        If Not m_Target.Stored_Procedure_Exists("uspiFleetLogSetupChange") Then
            Table = New uspiFleetLogSetupChange(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspiFleetLogSetupChange.")
            End If
        End If

        ' Each trigger is checked under its own name. A database that lacks only one trigger of a
        ' pair gets just that one.
        If Not m_Target.Trigger_Exists("trigger1_tblAssets_raldaVia") Then
            Table = New trigger1_tblAssets_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger1_tblAssets_raldaVia.")
            End If
        End If

        If Not m_Target.Trigger_Exists("trigger2_tblAssets_raldaVia") Then
            Table = New trigger2_tblAssets_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger2_tblAssets_raldaVia.")
            End If
        End If

        If Not m_Target.Trigger_Exists("trigger1_tblItemList_raldaVia") Then
            Table = New trigger1_tblItemList_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger1_tblItemList_raldaVia.")
            End If
        End If

        If Not m_Target.Trigger_Exists("trigger2_tblItemList_raldaVia") Then
            Table = New trigger2_tblItemList_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger2_tblItemList_raldaVia.")
            End If
        End If

        If Not m_Target.Trigger_Exists("trigger1_tblQBLists_raldaVia") Then
            Table = New trigger1_tblQBLists_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger1_tblQBLists_raldaVia.")
            End If
        End If

        If Not m_Target.Trigger_Exists("trigger2_tblQBLists_raldaVia") Then
            Table = New trigger2_tblQBLists_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger2_tblQBLists_raldaVia.")
            End If
        End If

    End Sub

    '***************************************************************************
    '   1.0.34
    '
    '***************************************************************************
    Public Sub do_Update_1_0_34()

        Dim Sql As String
        Dim Table As ITable

        If Not m_Target.Field_Exists("tblSetup2", "ProspectJobNaming") Then
            ' Existing tblSetup2 rows receive the text 'Prospect Name - Date' as the column is
            ' added, which satisfies NOT NULL.
            Sql = "alter table dbo.tblSetup2 add ProspectJobNaming [nvarchar](50) NOT NULL CONSTRAINT [DF_tblSetup2_ProspectJobNaming] DEFAULT 'Prospect Name - Date';"
            m_Target.Execute_Sql(Sql)
        End If

        ' This procedure is also rebuilt without a guard in 1.0.36 and 1.0.40. Each time it uses
        ' the same uspSmartFindAvailableSlots class, so every run applies the definition that
        ' class builds.
        Table = New uspSmartFindAvailableSlots(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspSmartFindAvailableSlots.")
        End If

    End Sub

    '***************************************************************************
    '   1.0.35
    '
    '***************************************************************************
    Public Sub do_Update_1_0_35()

        Dim Table As ITable
        Dim vwReportAudits As vwReportAudits

        ' uspCustomDatesAdd was already rebuilt in 1.0.30, and here it is rebuilt again without a
        ' check.
        Table = New uspCustomDatesAdd(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspCustomDatesAdd.")
        End If

        vwReportAudits = New vwReportAudits(Nothing, m_Target)

        ' The variable has the concrete type vwReportAudits and is passed to do_Table directly,
        ' where the other calls go through an ITable variable.
        If Not Me.do_Table(Nothing, vwReportAudits, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwReportAudits.")
        End If

    End Sub

    '***************************************************************************
    '   1.0.36
    '
    '***************************************************************************
    Public Sub do_Update_1_0_36()

        Dim Sql As String
        Dim SmartFindAvailableSlots As uspSmartFindAvailableSlots

        SmartFindAvailableSlots = New uspSmartFindAvailableSlots(Nothing, m_Target)

        If Not Me.do_Table(Nothing, SmartFindAvailableSlots, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspSmartFindAvailableSlots.")
        End If

        If Not m_Target.Field_Exists("tblSetup2", "QBListsCheck") Then
            ' 'Yes' fills all three characters of nvarchar(3). Existing rows receive it because
            ' the column is NOT NULL with a named default.
            Sql = "alter table dbo.tblSetup2 add QBListsCheck nvarchar(3) not null CONSTRAINT [DF_tblSetup2_QBListsCheck] default ('Yes');"

            m_Target.Execute_Sql(Sql)
        End If

    End Sub

    '***************************************************************************
    '   1.0.37
    '
    '***************************************************************************
    Public Sub do_Update_1_0_37()

        Dim Table As ITable
        Dim vwSearchEquipment As vwSearchEquipment

        Dim uspSearchEquipment As uspSearchEquipment = New uspSearchEquipment(Nothing, m_Target)
        ' The procedure and then the view are dropped before the ALTER on tblEquipment.EItem
        ' below, and the view is rebuilt only after the column change.
        uspSearchEquipment.Drop_Object()

        vwSearchEquipment = New vwSearchEquipment(Nothing, m_Target)
        vwSearchEquipment.Drop_Object()

        ' 510 is 255 × 2, the byte length of nvarchar(255), so the comparison reads Field_Size as
        ' a byte count. An nvarchar(100) column would report 200 and be widened, while a column
        ' already at nvarchar(255) or wider reports 510 or more and is left alone.
        If m_Target.Field_Size("tblEquipment", "EItem") < 510 Then
            m_Target.Execute_Sql("alter table [tblEquipment] alter column [EItem] nvarchar(255) null")
        End If

        ' Rebuilds the view from the same object that was used for the drop, so it is compiled
        ' against the widened EItem column.
        Table = vwSearchEquipment

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwSearchEquipment.")
        End If

        Table = New vwWorkOrderSummary(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwWorkOrderSummary.")
        End If

    End Sub

    '***************************************************************************
    '   1.0.38
    '
    '***************************************************************************
    Public Sub do_Update_1_0_38()

        ' The same 510 threshold is applied to five tblHistory columns, each checked on its own,
        ' so only the narrow ones are altered. Each ALTER also makes that column nullable.
        If m_Target.Field_Size("tblHistory", "CTypeRef") < 510 Then
            m_Target.Execute_Sql("alter table [tblHistory] alter column [CTypeRef] nvarchar(255) null")
        End If

        If m_Target.Field_Size("tblHistory", "CTermsRef") < 510 Then
            m_Target.Execute_Sql("alter table [tblHistory] alter column [CTermsRef] nvarchar(255) null")
        End If

        If m_Target.Field_Size("tblHistory", "CItemSalesTaxRef") < 510 Then
            m_Target.Execute_Sql("alter table [tblHistory] alter column [CItemSalesTaxRef] nvarchar(255) null")
        End If

        If m_Target.Field_Size("tblHistory", "CJobTypeRef") < 510 Then
            m_Target.Execute_Sql("alter table [tblHistory] alter column [CJobTypeRef] nvarchar(255) null")
        End If

        If m_Target.Field_Size("tblHistory", "CClass") < 510 Then
            m_Target.Execute_Sql("alter table [tblHistory] alter column [CClass] nvarchar(255) null")
        End If

    End Sub

    '***************************************************************************
    '   1.0.39
    '
    '***************************************************************************
    Public Sub do_Update_1_0_39()

        Dim Table As ITable
        Dim vwScheduledDates As vwScheduledDates

        vwScheduledDates = New vwScheduledDates(Nothing, m_Target)

        ' The concrete vwScheduledDates reference and the ITable variable point to the same
        ' object. Only the ITable variable is passed on.
        Table = vwScheduledDates

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on vwScheduledDates.")
        End If

    End Sub

    '***************************************************************************
    '   1.0.40
    '
    '***************************************************************************
    Public Sub do_Update_1_0_40()

        Dim Sql As String
        Dim Table As ITable

        If Not m_Target.Field_Exists("tblSetup2", "ToBeEmailed") Then
            ' Both flags are added NOT NULL with a default of 0, so existing tblSetup2 rows start
            ' at 0. Each flag has its own guard so that a partly upgraded table gets only what is
            ' missing.
            Sql = "alter table dbo.tblSetup2 add ToBeEmailed [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ToBeEmailed] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblSetup2", "ToBeEmailedBatch") Then
            Sql = "alter table dbo.tblSetup2 add ToBeEmailedBatch [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_ToBeEmailedBatch] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        ' This procedure is rebuilt without a check, while the view below is created only when
        ' missing, so an existing vwSchedulerSearch keeps its current definition.
        Table = New uspSmartFindAvailableSlots(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspSmartFindAvailableSlots.")
        End If

        If Not m_Target.View_Exists("vwSchedulerSearch") Then
            Table = New vwSchedulerSearch(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwSchedulerSearch.")
            End If
        End If

    End Sub

    '***************************************************************************
    '   1.0.41
    '
    '***************************************************************************
    Public Sub do_Update_1_0_41()

        Dim Sql As String

        If Not m_Target.Field_Exists("tblSetupScheduler", "DSchedRefreshRate") Then
            ' Existing tblSetupScheduler rows receive 300 as the new column is added.
            Sql = "alter table dbo.tblSetupScheduler add [DSchedRefreshRate] [int] NOT NULL CONSTRAINT [DF_tblSetupScheduler_DSchedRefreshRate] DEFAULT ((300));"
            m_Target.Execute_Sql(Sql)
        End If

    End Sub

    '***************************************************************************
    '   1.0.42
    '
    '***************************************************************************
    Public Sub do_Update_1_0_42()

        Dim Sql As String

        If Not m_Target.Field_Exists("tblItemList", "GroupItemOrder") Then
            ' Existing items all start with GroupItemOrder 0.
            Sql = "alter table dbo.tblItemList add GroupItemOrder [smallint] NOT NULL CONSTRAINT [DF_tblItemList_GroupItemOrder] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

    End Sub

    '***************************************************************************
    '   1.0.43
    '
    '***************************************************************************
    Public Sub do_Update_1_0_43()

        Dim Sql As String

        If Not m_Target.Field_Exists("tblCustomer", "CLatitude") Then
            ' decimal(18, 15) keeps 15 digits after the point and 3 before it, so it holds values
            ' up to ±999.999999999999999. Existing customers start at 0 for both coordinates.
            Sql = "alter table dbo.tblCustomer add CLatitude [decimal](18, 15) NOT NULL CONSTRAINT [DF_tblCustomer_CLatitude] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("tblCustomer", "CLongitude") Then
            Sql = "alter table dbo.tblCustomer add CLongitude [decimal](18, 15) NOT NULL CONSTRAINT [DF_tblCustomer_CLongitude] DEFAULT ((0));"
            m_Target.Execute_Sql(Sql)
        End If

    End Sub

    '***************************************************************************
    '   1.0.44
    '
    '***************************************************************************
    Public Sub do_Update_1_0_44()

        Dim Table As ITable

        ' This trigger is rebuilt with no Trigger_Exists guard, unlike the triggers in 1.0.33 and
        ' 1.0.46, so it goes through do_Table on every call.
        Table = New trgCustomerGeoData_Update(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on trgCustomerGeoData_Update.")
        End If

    End Sub

    '***************************************************************************
    '   1.0.45
    '
    '***************************************************************************
    Public Sub do_Update_1_0_45()

        Dim Table As ITable

        ' The three views are each created only when missing. Existing definitions are not
        ' replaced.
        If Not m_Target.View_Exists("vwiFleetActivity") Then
            Table = New vwiFleetActivity(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwiFleetActivity.")
            End If
        End If

        If Not m_Target.View_Exists("vwiFleetHandsets") Then
            Table = New vwiFleetHandsets(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwiFleetHandsets.")
            End If
        End If

        If Not m_Target.View_Exists("vwiFleetSetupChanges") Then
            Table = New vwiFleetSetupChanges(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on vwiFleetSetupChanges.")
            End If
        End If

    End Sub

    '***************************************************************************
    '   1.0.46
    '
    '***************************************************************************
    Public Sub do_Update_1_0_46()

        Dim Sql As String
        Dim Table As ITable

        If Not m_Target.Field_Exists("raldaVia_Jobs", "SchedEnd") Then
            'Fails on already sent until we delete data.
            Sql = "delete dbo.raldaVia_Jobs;"
            ' The delete sits inside the column guard, so every raldaVia_Jobs row is removed once,
            ' when SchedEnd is first added, and not on later reruns.
            m_Target.Execute_Sql(Sql)

            ' SchedEnd is nullable. With the table just emptied, no rows need a value.
            Sql = "alter table dbo.raldaVia_Jobs add SchedEnd [smallint] NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        ' These three columns have separate guards and none of them repeats the delete above. A
        ' table that already has SchedEnd but lacks any of them keeps its rows.
        If Not m_Target.Field_Exists("raldaVia_Jobs", "CreateID") Then
            Sql = "alter table dbo.raldaVia_Jobs add CreateID [uniqueidentifier] NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Jobs", "CreateTable") Then
            Sql = "alter table dbo.raldaVia_Jobs add CreateTable [nvarchar](50) NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Jobs", "CPriceLevel") Then
            Sql = "alter table dbo.raldaVia_Jobs add CPriceLevel [nvarchar](50) NULL;"
            m_Target.Execute_Sql(Sql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "Max_history") Then
            ' The ALTER and the UPDATE are sent as two separate Execute_Sql calls because SQL
            ' Server will not compile a batch that references a column added earlier in that same
            ' batch.
            Sql = "alter table dbo.raldaVia_Settings add Max_history [int] NULL;"
            m_Target.Execute_Sql(Sql)

            ' Runs only in the same guard as the column add, so each settings row present at that
            ' moment gets 20 once. The column has no default, so rows inserted later hold NULL
            ' until set.
            Sql = "update dbo.raldaVia_Settings set Max_history = 20"
            m_Target.Execute_Sql(Sql)
        End If

        Me.check_Missing_Table("raldaVia_Queue")

        ' fnFormatDate and uspGetFleetQueue are created only when missing, unlike the two
        ' procedures rebuilt below.
        If Not m_Target.Function_Exists("fnFormatDate") Then
            Table = New fnFormatDate(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on fnFormatDate.")
            End If
        End If

        If Not m_Target.Stored_Procedure_Exists("uspGetFleetQueue") Then
            Table = New uspGetFleetQueue(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on uspGetFleetQueue.")
            End If
        End If

        ' Both procedures are recreated without an existence check, after the raldaVia_Jobs columns
        ' above have been added. That way, any definition naming them finds them.
        Table = New uspiFleetJobsNew(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        Table = New uspiFleetJobsToRemove(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspiFleetJobsToRemove.")
        End If

        ' The four triggers follow the create-if-missing pattern from 1.0.33. Each one is checked
        ' under its own name.
        If Not m_Target.Trigger_Exists("trigger1_tblEquipment_raldaVia") Then
            Table = New trigger1_tblEquipment_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger1_tblEquipment_raldaVia.")
            End If
        End If

        If Not m_Target.Trigger_Exists("trigger1_tblPriceLevel_raldaVia") Then
            Table = New trigger1_tblPriceLevel_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger1_tblPriceLevel_raldaVia.")
            End If
        End If

        If Not m_Target.Trigger_Exists("trigger1_tblSetup_raldaVia") Then
            Table = New trigger1_tblSetup_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger1_tblSetup_raldaVia.")
            End If
        End If

        If Not m_Target.Trigger_Exists("trigger1_DeltblEquipment_raldaVia") Then
            Table = New trigger1_DeltblEquipment_raldaVia(Nothing, m_Target)

            If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
                Throw New Exception("Upgrade failed on trigger1_DeltblEquipment_raldaVia.")
            End If
        End If

        ' This is the last step and it is unguarded, so it is reached only after every earlier
        ' step of 1.0.46 has succeeded, and it is rebuilt on every call.
        Table = New uspPricingUpdatePriceLevel(Nothing, m_Target)

        If Not Me.do_Table(Nothing, Table, Nothing, Nothing) Then
            Throw New Exception("Upgrade failed on uspPricingUpdatePriceLevel.")
        End If

    End Sub

End Class
