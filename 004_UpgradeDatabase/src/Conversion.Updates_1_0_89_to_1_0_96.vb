' Each do_Update_ method, named for a schema version, brings a SQL Server database forward through
' m_Target. Two patterns repeat: a DDL statement guarded by Field_Exists, Table_Exists,
' Trigger_Exists or Function_Exists, and an ITable object built on m_Target and handed to
' do_Table. When do_Table returns False, an Exception naming the object is thrown, and the rest of
' that method is skipped. Objects handed over without an existence check are passed to do_Table
' every time their method runs. Within a method, tables and columns come before the data
' statements that use them.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports SSSQL
Imports MIRORIA
Imports SSTEXT

Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' Adds nullable columns to USysInfo and tblUser and defaulted NOT NULL columns to tblSetup2,
    ''' creates missing tables, and passes a run of views, procedures and triggers to do_Table. It
    ''' then drops one trigger if present, fills tbliFleetDSArchive and finishes with
    ''' trgtblSalesTaxGroup. Because every DDL step is guarded, a rerun after a partial failure only
    ''' repeats the unguarded do_Table calls and the insert.
    ''' </summary>
    Sub do_Update_1_0_89()

        ' SQL Server rejects adding a column whose name already exists, so the Field_Exists check
        ' lets this method run again on a database where it already got partway.
        If Not m_Target.Field_Exists("USysInfo", "db_gcalkey") Then

            ' The column is nullable with no default, so existing USysInfo rows get NULL and the
            ' ALTER succeeds on a populated table.
            Dim l_string As String = "alter table USysInfo add db_gcalkey [nvarchar](255) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblUser", "GCalEMail") Then

            Dim l_string As String = "alter table dbo.tblUser add GCalEMail [nvarchar](255) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblUser", "RefreshToken") Then

            ' The tblUser columns added here are all nullable, so existing users keep NULL in them
            ' until something writes a value.
            Dim l_string As String = "alter table dbo.tblUser add RefreshToken [nvarchar](512) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblUser", "CalendarId") Then

            Dim l_string As String = "alter table dbo.tblUser add CalendarId [nvarchar](512) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblUser", "CalendarName") Then

            Dim l_string As String = "alter table dbo.tblUser add CalendarName [nvarchar](1024) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        ' This is a datetime rather than text. It is NULL for every existing user after the ALTER.
        If Not m_Target.Field_Exists("tblUser", "RefreshTokenDate") Then

            Dim l_string As String = "alter table dbo.tblUser add RefreshTokenDate [datetime] NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblSetup2", "gCalDescription") Then

            Dim l_string As String = "alter table dbo.tblSetup2 add gCalDescription [nvarchar](max) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        ' The table is created only when missing, so its existing rows are never touched. A False
        ' from do_Table stops this method before any of the objects after it.
        If Not m_Target.Table_Exists("tblSalesTaxGroup") Then
            Dim l_tblSalesTaxGroup As tblSalesTaxGroup

            l_tblSalesTaxGroup = New tblSalesTaxGroup(Nothing, m_Target)
            If Not Me.do_Table(Nothing, l_tblSalesTaxGroup, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblSalesTaxGroup.")
            End If
        End If

        If Not m_Target.Field_Exists("tblSetup2", "gCalNumOfDays") Then

            ' A NOT NULL column on a table that already has rows needs a default, so every
            ' existing tblSetup2 row gets 3. Naming the constraint gives it a fixed name instead
            ' of one generated by SQL Server.
            Dim l_string As String = "alter table dbo.tblSetup2 add gCalNumOfDays [tinyint] NOT NULL CONSTRAINT [DF_tblSetup2_gCalNumOfDays] DEFAULT ((3));"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblSetup2", "gCalPurge") Then

            ' Same pattern with a default of 0, so existing rows read 0 after the ALTER.
            Dim l_string As String = "alter table tblSetup2 add [gCalPurge] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_gCalPurge] DEFAULT ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblSetup2", "gCalSyncNow") Then

            Dim l_string As String = "alter table tblSetup2 add [gCalSyncNow] [smallint] NOT NULL CONSTRAINT [DF_tblSetup2_gCalSyncNow] DEFAULT ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        ' The object is built outside the existence check because Create_Indexes_And_Keys below is
        ' called on it whether the table was just created or already existed.
        Dim l_tblGCalEvents As ITable
        l_tblGCalEvents = New tblGCalEvents(Nothing, m_Target)
        If Not m_Target.Table_Exists("tblGCalEvents") Then
            If Not Me.do_Table(Nothing, l_tblGCalEvents, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblGCalEvents.")
            End If
        End If

        ' The column is NOT NULL with a default, so existing tblGCalEvents rows get an empty
        ' string and the ALTER succeeds on a populated table.
        If Not m_Target.Field_Exists("tblGCalEvents", "CalendarId") Then

            Dim l_string As String = "alter table tblGCalEvents add CalendarId nvarchar(512) NOT NULL CONSTRAINT [DF_tblGCalEvents_CalendarId] DEFAULT (N'');"
            m_Target.Execute_Sql(l_string)
        End If
        ' This runs on every pass of the method and after the CalendarId column has been added, so
        ' it works on the table's current column set.
        l_tblGCalEvents.Create_Indexes_And_Keys()

        If Not m_Target.Field_Exists("tblUser", "UDeleted") Then

            ' Existing tblUser rows get 0 through the default, so the ALTER works without touching
            ' user data.
            Dim l_string As String = "alter table tblUser add UDeleted smallint NOT NULL CONSTRAINT DF_tblUser_UDeleted DEFAULT ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        ' Like the other table creations in this method, this one is skipped when the table
        ' exists, and a failure stops the method.
        If Not m_Target.Table_Exists("tblUserCalAuthArchive") Then
            Dim l_tblUserCalAuthArchive As ITable

            l_tblUserCalAuthArchive = New tblUserCalAuthArchive(Nothing, m_Target)
            If Not Me.do_Table(Nothing, l_tblUserCalAuthArchive, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblUserCalAuthArchive.")
            End If
        End If

        If Not m_Target.Table_Exists("tblGCalRefreshToken") Then
            Dim l_tblGCalRefreshToken As ITable

            l_tblGCalRefreshToken = New tblGCalRefreshToken(Nothing, m_Target)
            If Not Me.do_Table(Nothing, l_tblGCalRefreshToken, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblGCalRefreshToken.")
            End If
        End If

        ' This table must exist before the insert near the end of this method fills it.
        If Not m_Target.Table_Exists("tbliFleetDSArchive") Then
            Dim l_tbliFleetDSArchive As ITable

            l_tbliFleetDSArchive = New tbliFleetDSArchive(Nothing, m_Target)
            If Not Me.do_Table(Nothing, l_tbliFleetDSArchive, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tbliFleetDSArchive.")
            End If
        End If

        ' The column is nullable with no default, so existing raldaVia_Settings rows read NULL.
        If Not m_Target.Field_Exists("raldaVia_Settings", "MinSendDate") Then

            Dim l_string As String = "alter table raldaVia_Settings add MinSendDate datetime NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        ' From here on, views and procedures are passed to do_Table with no existence check, so
        ' each is handed over again on every run of this method.
        Dim l_vwJobTotals As ITable

        l_vwJobTotals = New vwJobTotals(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwJobTotals, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwJobTotals.")
        End If

        Dim l_vwiFleet_WorkForceDetail As ITable

        l_vwiFleet_WorkForceDetail = New vwiFleet_WorkForceDetail(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwiFleet_WorkForceDetail, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
        End If

        Dim l_uspGetFleetQueue As ITable

        l_uspGetFleetQueue = New uspGetFleetQueue(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspGetFleetQueue, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGetFleetQueue.")
        End If

        Dim l_uspUpdateWorkForce As ITable

        l_uspUpdateWorkForce = New uspUpdateWorkForce(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspUpdateWorkForce, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspUpdateWorkForce.")
        End If

        Dim l_uspiFleetJobsNew As ITable

        l_uspiFleetJobsNew = New uspiFleetJobsNew(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspiFleetJobsNew, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        Dim l_uspGCalEventInfo As ITable

        l_uspGCalEventInfo = New uspGCalEventInfo(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspGCalEventInfo, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGCalEventInfo.")
        End If

        Dim l_uspGCalEventsNew As ITable

        l_uspGCalEventsNew = New uspGCalEventsNew(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspGCalEventsNew, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspGCalEventsNew.")
        End If

        Dim l_uspUserGCalAuth As ITable

        l_uspUserGCalAuth = New uspUserGCalAuth(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspUserGCalAuth, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspUserGCalAuth.")
        End If

        ' The trigger is dropped only when Trigger_Exists finds it, so databases that never had it
        ' don't get an error. Nothing in this method re-creates a trigger under this name.
        If m_Target.Trigger_Exists("trgJobCustomDates_insert") Then

            Dim l_string As String = "drop trigger trgJobCustomDates_insert"
            m_Target.Execute_Sql(l_string)
        End If

        ' The triggers below are passed to do_Table unconditionally, in the same way as the views
        ' and procedures above.
        Dim l_trgDeviceSchedule_Update As ITable

        l_trgDeviceSchedule_Update = New trgDeviceSchedule_Update(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgDeviceSchedule_Update, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgDeviceSchedule_Update.")
        End If

        Dim l_trgCustomerSchedule_Update As ITable

        l_trgCustomerSchedule_Update = New trgCustomerSchedule_Update(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgCustomerSchedule_Update, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgCustomerSchedule_Update.")
        End If

        Dim l_trgJobAssigns_Delete As ITable

        l_trgJobAssigns_Delete = New trgJobAssigns_Delete(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgJobAssigns_Delete, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobAssigns_Delete.")
        End If

        Dim l_trgJobAssigns_Update As ITable

        l_trgJobAssigns_Update = New trgJobAssigns_Update(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgJobAssigns_Update, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobAssigns_Update.")
        End If

        Dim l_trgJobCustomDates_Delete As ITable

        l_trgJobCustomDates_Delete = New trgJobCustomDates_Delete(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgJobCustomDates_Delete, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobCustomDates_Delete.")
        End If

        Dim l_trgJobCustomDates_Update As ITable

        l_trgJobCustomDates_Update = New trgJobCustomDates_Update(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgJobCustomDates_Update, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobCustomDates_Update.")
        End If

        Dim l_trgUserSchedule_Update As ITable

        l_trgUserSchedule_Update = New trgUserSchedule_Update(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgUserSchedule_Update, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgUserSchedule_Update.")
        End If

        Dim l_trgCorrespondence_Update As ITable

        l_trgCorrespondence_Update = New trgCorrespondence_Update(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgCorrespondence_Update, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgCorrespondence_Update.")
        End If

        Dim l_trgCorrespondence_Delete As ITable

        l_trgCorrespondence_Delete = New trgCorrespondence_Delete(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgCorrespondence_Delete, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgCorrespondence_Delete.")
        End If

        Dim l_trgEmployeeList_raldaVia As ITable

        l_trgEmployeeList_raldaVia = New trgEmployeeList_raldaVia(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgEmployeeList_raldaVia, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgEmployeeList_raldaVia.")
        End If

        ' This fills the archive table created earlier in this step, so it must stay after that
        ' creation. The left join with "a.HandsetNumber is null" skips handsets already archived,
        ' so a rerun adds no handset a second time. Only devices referenced by
        ' tblUser.raldaViaDevice are copied. A device referenced by two users gives two rows in one
        ' pass.
        m_Target.Execute_Sql("insert tbliFleetDSArchive (HandsetNumber, UserId) select s.HandsetNumber, u.UserId from tbliFleetDeviceSetup s join tblUser u on s.Id = u.raldaViaDevice left join tbliFleetDSArchive a on s.HandsetNumber = a.HandsetNumber where a.HandsetNumber is null")

        ' This trigger is handed over last, after tblSalesTaxGroup has been created earlier in the
        ' method when it was missing.
        Dim l_trgtblSalesTaxGroup As ITable

        l_trgtblSalesTaxGroup = New trgtblSalesTaxGroup(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgtblSalesTaxGroup, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgtblSalesTaxGroup.")
        End If

    End Sub

    ''' <summary>
    ''' Adds two nullable columns and then passes a set of objects to do_Table.
    ''' vwiFleet_WorkForceDetail is also passed in do_Update_1_0_89, so a database upgraded through
    ''' both methods receives it twice.
    ''' </summary>
    Sub do_Update_1_0_90()
        If Not m_Target.Field_Exists("raldaVia_Jobs", "SentRemovedTimestamp") Then

            ' The column is nullable with no default, so existing raldaVia_Jobs rows read NULL
            ' after the ALTER.
            Dim l_string As String = "alter table raldaVia_Jobs add SentRemovedTimestamp [datetime] NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("raldaVia_Image", "UserId") Then

            ' The new int column is nullable, so existing raldaVia_Image rows get NULL rather than
            ' needing a value.
            Dim l_string As String = "alter table raldaVia_Image add UserId int NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        ' Every object from here to the end of the method is passed without an existence check.
        ' The first failing do_Table call throws and skips the rest.
        Dim l_uspiFleetJobsToRemove As ITable
        l_uspiFleetJobsToRemove = New uspiFleetJobsToRemove(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspiFleetJobsToRemove, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsToRemove.")
        End If

        Dim l_vwiFleet_WorkForceDetail As ITable

        l_vwiFleet_WorkForceDetail = New vwiFleet_WorkForceDetail(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwiFleet_WorkForceDetail, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwiFleet_WorkForceDetail.")
        End If

        Dim l_fnAduitLogString As ITable

        l_fnAduitLogString = New fnAduitLogString(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_fnAduitLogString, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on fnAduitLogString.")
        End If

        Dim l_vwiFleetWorforce As ITable

        l_vwiFleetWorforce = New vwiFleetWorforce(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwiFleetWorforce, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwiFleetWorforce.")
        End If

        Dim l_vwReportAudits As ITable

        l_vwReportAudits = New vwReportAudits(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwReportAudits, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportAudits.")
        End If

        Dim l_uspCommissionAdd As ITable

        l_uspCommissionAdd = New uspCommissionAdd(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspCommissionAdd, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspCommissionAdd.")
        End If

        Dim l_trgJobItemsChange As ITable

        l_trgJobItemsChange = New trgJobItemsChange(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgJobItemsChange, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobItemsChange.")
        End If

        Dim l_trgJobItemsDelete As ITable

        l_trgJobItemsDelete = New trgJobItemsDelete(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgJobItemsDelete, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgJobItemsDelete.")
        End If

        Dim l_vwReportHistoryAssigns As ITable

        l_vwReportHistoryAssigns = New vwReportHistoryAssigns(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwReportHistoryAssigns, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryAssigns.")
        End If
    End Sub

    ''' <summary>
    ''' Passes two objects to do_Table unconditionally. uspiFleetJobsNew is also passed in
    ''' do_Update_1_0_89 and do_Update_1_0_92.
    ''' </summary>
    Sub do_Update_1_0_91()

        Dim l_uspiFleetJobsNew As ITable

        l_uspiFleetJobsNew = New uspiFleetJobsNew(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspiFleetJobsNew, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

        Dim l_vwContractTotals As ITable

        l_vwContractTotals = New vwContractTotals(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwContractTotals, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwContractTotals.")
        End If
    End Sub

    ''' <summary>
    ''' Adds posting flags and per-user item columns, makes tblJobAdditionalTime.CustomerId
    ''' nullable, copies setup values into the new user columns, and then passes views and
    ''' procedures to do_Table.
    ''' </summary>
    Sub do_Update_1_0_92()

        If Not m_Target.Field_Exists("tblSetup2", "TimesheetPostType") Then

            ' Existing tblSetup2 rows get 0 through the named default.
            Dim l_string As String = "alter table dbo.tblSetup2 add TimesheetPostType [smallint] not null CONSTRAINT [DF_tblSetup2_TimesheetPostType] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        ' This runs with no existence check on every pass. Changing the column to the same
        ' nullable uniqueidentifier definition again leaves it as it is.
        Dim l_string1 As String = "alter table dbo.tblJobAdditionalTime alter column CustomerId uniqueidentifier null;"
        m_Target.Execute_Sql(l_string1)

        ' Each flag is a smallint NOT NULL column with a default of 0, so existing customers start
        ' at 0. The next two blocks follow the same pattern.
        If Not m_Target.Field_Exists("tblCustomer", "TmTravelPosted") Then

            Dim l_string As String = "alter table dbo.tblCustomer add TmTravelPosted [smallint] not null CONSTRAINT [DF_tblCustomer_TmTravelPosted] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblCustomer", "TmJobPosted") Then

            Dim l_string As String = "alter table dbo.tblCustomer add TmJobPosted [smallint] not null CONSTRAINT [DF_tblCustomer_TmJobPosted] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblCustomer", "TmOtherPosted") Then

            Dim l_string As String = "alter table dbo.tblCustomer add TmOtherPosted [smallint] not null CONSTRAINT [DF_tblCustomer_TmOtherPosted] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        ' The same three flags are added to tblJobCustomDates, each with its own named default of
        ' 0.
        If Not m_Target.Field_Exists("tblJobCustomDates", "TmTravelPosted") Then

            Dim l_string As String = "alter table dbo.tblJobCustomDates add TmTravelPosted [smallint] not null CONSTRAINT [DF_tblJobCustomDates_TmTravelPosted] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblJobCustomDates", "TmJobPosted") Then

            Dim l_string As String = "alter table dbo.tblJobCustomDates add TmJobPosted [smallint] not null CONSTRAINT [DF_tblJobCustomDates_TmJobPosted] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblJobCustomDates", "TmOtherPosted") Then

            Dim l_string As String = "alter table dbo.tblJobCustomDates add TmOtherPosted [smallint] not null CONSTRAINT [DF_tblJobCustomDates_TmOtherPosted] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblJobAdditionalTime", "TimePosted") Then

            ' Existing tblJobAdditionalTime rows get 0 for TimePosted.
            Dim l_string As String = "alter table dbo.tblJobAdditionalTime add TimePosted [smallint] not null CONSTRAINT [DF_tblJobAdditionalTime_TimePosted] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        ' The backfill runs only inside the branch that adds the column, so it runs once and later
        ' runs never overwrite values users have since changed.
        If Not m_Target.Field_Exists("tblUser", "ProductionPayrollItem") Then

            Dim l_string As String = "alter table dbo.tblUser add ProductionPayrollItem [nvarchar](255) NULL;"
            m_Target.Execute_Sql(l_string)

            ' This is a separate statement after the ALTER, so the new column exists when SQL
            ' Server compiles the UPDATE. The CROSS JOIN pairs each user with the tblSetup2 rows.
            ' For example, with one setup row holding 'P', a user with QBEmployee 'x' gets 'P' and
            ' a user with QBEmployee NULL keeps NULL. With no setup row, no user is updated.
            l_string = "UPDATE tblUser SET ProductionPayrollItem = tblSetup2.ProductionPayrollItem FROM tblUser CROSS JOIN tblSetup2 WHERE (tblUser.QBEmployee IS NOT NULL) AND (tblUser.ProductionPayrollItem IS NULL);"
            m_Target.Execute_Sql(l_string)
        End If

        ' Same add-then-copy pattern, reading the like-named TravelPayrollItem column of
        ' tblSetup2.
        If Not m_Target.Field_Exists("tblUser", "TravelPayrollItem") Then

            Dim l_string As String = "alter table dbo.tblUser add TravelPayrollItem [nvarchar](255) NULL;"
            m_Target.Execute_Sql(l_string)

            l_string = "UPDATE tblUser SET TravelPayrollItem = tblSetup2.TravelPayrollItem FROM tblUser CROSS JOIN tblSetup2 WHERE (tblUser.QBEmployee IS NOT NULL) AND (tblUser.TravelPayrollItem IS NULL);"
            m_Target.Execute_Sql(l_string)
        End If

        ' Same pattern for OtherPayrollItem. Users whose QBEmployee is NULL are left NULL.
        If Not m_Target.Field_Exists("tblUser", "OtherPayrollItem") Then

            Dim l_string As String = "alter table dbo.tblUser add OtherPayrollItem [nvarchar](255) NULL;"
            m_Target.Execute_Sql(l_string)

            l_string = "UPDATE tblUser SET OtherPayrollItem = tblSetup2.OtherPayrollItem FROM tblUser CROSS JOIN tblSetup2 WHERE (tblUser.QBEmployee IS NOT NULL) AND (tblUser.OtherPayrollItem IS NULL);"
            m_Target.Execute_Sql(l_string)
        End If

        ' Same pattern for the service item columns, starting with ProductionServiceItem. Each
        ' copy reads the tblSetup2 column of the same name.
        If Not m_Target.Field_Exists("tblUser", "ProductionServiceItem") Then

            Dim l_string As String = "alter table dbo.tblUser add ProductionServiceItem [nvarchar](255) NULL;"
            m_Target.Execute_Sql(l_string)

            l_string = "UPDATE tblUser SET ProductionServiceItem = tblSetup2.ProductionServiceItem FROM tblUser CROSS JOIN tblSetup2 WHERE (tblUser.QBEmployee IS NOT NULL) AND (tblUser.ProductionServiceItem IS NULL);"
            m_Target.Execute_Sql(l_string)
        End If

        ' Same add-then-copy pattern for TravelServiceItem.
        If Not m_Target.Field_Exists("tblUser", "TravelServiceItem") Then

            Dim l_string As String = "alter table dbo.tblUser add TravelServiceItem [nvarchar](255) NULL;"
            m_Target.Execute_Sql(l_string)

            l_string = "UPDATE tblUser SET TravelServiceItem = tblSetup2.TravelServiceItem FROM tblUser CROSS JOIN tblSetup2 WHERE (tblUser.QBEmployee IS NOT NULL) AND (tblUser.TravelServiceItem IS NULL);"
            m_Target.Execute_Sql(l_string)
        End If

        ' Same add-then-copy pattern for OtherServiceItem, the last of the six user columns.
        If Not m_Target.Field_Exists("tblUser", "OtherServiceItem") Then

            Dim l_string As String = "alter table dbo.tblUser add OtherServiceItem [nvarchar](255) NULL;"
            m_Target.Execute_Sql(l_string)

            l_string = "UPDATE tblUser SET OtherServiceItem = tblSetup2.OtherServiceItem FROM tblUser CROSS JOIN tblSetup2 WHERE (tblUser.QBEmployee IS NOT NULL) AND (tblUser.OtherServiceItem IS NULL);"
            m_Target.Execute_Sql(l_string)
        End If

        ' The views and procedures are handed over after all of this method's column changes and
        ' backfills are done.
        Dim l_vwTimestampClockInOut As ITable

        l_vwTimestampClockInOut = New vwTimestampClockInOut(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwTimestampClockInOut, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwTimestampClockInOut.")
        End If

        Dim l_vwTimestampDetail As ITable

        l_vwTimestampDetail = New vwTimestampDetail(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwTimestampDetail, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwTimestampDetail.")
        End If

        Dim l_vwTimestampSummary As ITable

        l_vwTimestampSummary = New vwTimestampSummary(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwTimestampSummary, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwTimestampSummary.")
        End If

        Dim l_uspRescheduleRecurringService As ITable

        l_uspRescheduleRecurringService = New uspRescheduleRecurringService(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspRescheduleRecurringService, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspRescheduleRecurringService.")
        End If

        ' uspiFleetJobsNew is passed again here. A failure throws after all the column work above
        ' has already been applied.
        Dim l_uspiFleetJobsNew As ITable

        l_uspiFleetJobsNew = New uspiFleetJobsNew(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspiFleetJobsNew, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspiFleetJobsNew.")
        End If

    End Sub

    ''' <summary>
    ''' Passes a single procedure to do_Table with no existence check.
    ''' </summary>
    Sub do_Update_1_0_93()

        Dim l_uspCustomerLocations As ITable

        l_uspCustomerLocations = New uspCustomerLocations(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspCustomerLocations, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspCustomerLocations.")
        End If

    End Sub
    ''' <summary>
    ''' Unlike most objects passed to do_Table, the function is created only when Function_Exists
    ''' reports it missing. It is handled before the view that follows.
    ''' </summary>
    Sub do_Update_1_0_94()

        ' When the function already exists, it is left as it is and not rebuilt.
        If Not m_Target.Function_Exists("fnItemTypeToString") Then
            Dim l_fnItemTypeToString As fnItemTypeToString

            l_fnItemTypeToString = New fnItemTypeToString(Nothing, m_Target)
            If Not Me.do_Table(Nothing, l_fnItemTypeToString, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on fnItemTypeToString.")
            End If
        End If

        Dim l_vwReportHistoryItems As ITable

        l_vwReportHistoryItems = New vwReportHistoryItems(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_vwReportHistoryItems, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on vwReportHistoryItems.")
        End If
    End Sub

    ''' <summary>
    ''' Adds QuickBooks-related settings: a mode flag on USysInfo, the tblQboKeys table, tax and
    ''' list-id columns, and a primary key on tblBulkUpdateItemList. It then passes two procedures
    ''' and two triggers to do_Table.
    ''' </summary>
    Sub do_Update_1_0_95()

        If Not m_Target.Field_Exists("USysInfo", "qb_mode") Then

            ' Existing USysInfo rows get 0 for qb_mode through the named default.
            Dim l_string As String = "alter table dbo.USysInfo add qb_mode smallint not null CONSTRAINT [DF_USysInfo_qb_mode] default ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        ' tblQboKeys is created here only when missing. do_Update_1_0_96 adds columns to it, so
        ' that method depends on this one having run.
        If Not m_Target.Table_Exists("tblQboKeys") Then
            Dim l_tblQboKeys As ITable

            l_tblQboKeys = New tblQboKeys(Nothing, m_Target)
            If Not Me.do_Table(Nothing, l_tblQboKeys, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on tblQboKeys.")
            End If
        End If

        If Not m_Target.Field_Exists("tblSalesTax", "CQboComponentTax") Then

            ' Existing tblSalesTax rows get 0 through the default, so the NOT NULL column can be
            ' added to a populated table.
            Dim l_string As String = "alter table dbo.tblSalesTax add [CQboComponentTax] [smallint] NOT NULL CONSTRAINT [DF_tblSalesTax_CQboComponentTax] DEFAULT ((0));"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblSalesTax", "CQboTaxRefId") Then

            ' The column is nullable, so existing rows read NULL until a value is stored.
            Dim l_string As String = "alter table dbo.tblSalesTax add [CQboTaxRefId] [nvarchar](50) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblItemList", "ListId") Then

            ' The same nullable ListId column is added to tblItemList and to
            ' tblBulkUpdateItemList, each under its own guard.
            Dim l_string As String = "alter table dbo.tblItemList add ListId nvarchar(50) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblBulkUpdateItemList", "ListId") Then

            Dim l_string As String = "alter table dbo.tblBulkUpdateItemList add ListId nvarchar(50) NULL;"
            m_Target.Execute_Sql(l_string)
        End If

        If Not m_Target.Field_Exists("tblBulkUpdateItemList", "Id") Then

            ' The newid() default gives every existing row its own generated GUID while the column
            ' is being added, so the clustered primary key can be built in the same statement. SQL
            ' Server then orders the table's rows by Id.
            Dim l_string As String = "alter table dbo.tblBulkUpdateItemList add Id uniqueidentifier NOT NULL CONSTRAINT DF_tblBulkUpdateItemList_Id DEFAULT (newid()) CONSTRAINT PK_tblBulkUpdateItemList PRIMARY KEY CLUSTERED (Id ASC) ON [PRIMARY];"
            m_Target.Execute_Sql(l_string)
        End If

        Dim l_usptblBulkUpdateItemList As ITable

        ' The procedure is passed after the Id and ListId columns exist on tblBulkUpdateItemList.
        l_usptblBulkUpdateItemList = New usptblBulkUpdateItemList(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_usptblBulkUpdateItemList, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on usptblBulkUpdateItemList.")
        End If

        Dim l_uspUpdateJobItemOrder As ITable

        l_uspUpdateJobItemOrder = New uspUpdateJobItemOrder(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_uspUpdateJobItemOrder, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on uspUpdateJobItemOrder.")
        End If

        ' These two triggers were also passed in do_Update_1_0_89 and are handed over again here.
        Dim l_trgUserSchedule_Update As ITable

        l_trgUserSchedule_Update = New trgUserSchedule_Update(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgUserSchedule_Update, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgUserSchedule_Update.")
        End If

        Dim l_trgCustomerSchedule_Update As ITable

        l_trgCustomerSchedule_Update = New trgCustomerSchedule_Update(Nothing, m_Target)
        If Not Me.do_Table(Nothing, l_trgCustomerSchedule_Update, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on trgCustomerSchedule_Update.")
        End If
    End Sub
    ''' <summary>
    ''' Adds five nullable columns to tblQboKeys, the table created in do_Update_1_0_95.
    ''' </summary>
    Sub do_Update_1_0_96()

        ' Only ReconnectId is checked. All five columns are added in one statement, so if
        ' ReconnectId exists the whole ALTER is skipped.
        If Not m_Target.Field_Exists("tblQboKeys", "ReconnectId") Then

            ' All five columns are nullable, so existing tblQboKeys rows get NULL in each and the
            ' ALTER needs no defaults.
            Dim l_string As String = "alter table dbo.tblQboKeys add ReconnectId uniqueidentifier null, ReconnectStart datetime null, Upload bit null, ResultDate datetime null, Result nvarchar(max) null;"
            m_Target.Execute_Sql(l_string)
        End If
    End Sub
End Class
