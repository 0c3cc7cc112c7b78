' Brings a target database schema forward through updates 1.0.47 to 1.0.50, one method per update,
' all working on the shared m_Target connection of the partial Conversion class. Column changes
' are sent as raw ALTER and UPDATE statements through m_Target.Execute_Sql, mostly behind a
' Field_Exists check so that a repeated run skips columns already handled. Views, stored
' procedures, triggers and one table are built as ITable objects over m_Target and handed to
' do_Table, and a False result from it becomes an exception that ends the method. Steps that ran
' before such an exception are not undone here. Some objects, such as uspiFleetJobsNew and
' vwtmptblSetup, are handed to do_Table again by more than one update.
Imports System.Data.SqlClient
Imports SSDB_Interface
Imports MiroRia
Imports ObraVan

Partial Public Class Conversion
    Implements IConversion

    ''' <summary>
    ''' Widens user-defined and report-filter columns to nullable NVARCHAR, adds missing columns,
    ''' and creates procedures, views, triggers and the raldaVia_Image table. It finishes by adding
    ''' email and report settings columns to raldaVia_Settings and seeding some of them.
    ''' </summary>
    Public Sub do_Update_1_0_47()
        Dim Upgrade_item As vwSearchAll
        Dim vwSeachEquip2 As vwSearchEquipment
        Dim i As Integer
        Dim sSql As String

        Dim tmpDB As Database = Nothing

        ' Both search views are dropped before any column is altered, and the same objects are
        ' passed to do_Table further down. The views are therefore absent while the columns change
        ' type and are recreated only after every alter has run.
        Upgrade_item = New vwSearchAll(tmpDB, m_Target)
        Upgrade_item.Drop_Object()

        tmpDB = Nothing
        vwSeachEquip2 = New vwSearchEquipment(tmpDB, m_Target)
        vwSeachEquip2.Drop_Object()

        ' Each loop builds column names from a fixed prefix and the counter, for example i = 3
        ' gives "ALTER TABLE tblAssetUsage ALTER COLUMN AUUDF3 NVARCHAR(255) NULL". A number with
        ' no matching column is skipped, so a table with only AUUDF1 to AUUDF8 gets eight
        ' statements.
        For i = 1 To 12
            If m_Target.Field_Exists("tblAssetUsage", "AUUDF" & i) Then
                sSql = "ALTER TABLE tblAssetUsage ALTER COLUMN AUUDF" & i & " NVARCHAR(255) NULL"
                m_Target.Execute_Sql(sSql)
            End If
        Next

        For i = 1 To 12
            If m_Target.Field_Exists("tblCustomer", "CUDF" & i) Then
                sSql = "ALTER TABLE tblCustomer ALTER COLUMN CUDF" & i & " NVARCHAR(255) NULL"
                m_Target.Execute_Sql(sSql)
            End If
        Next

        ' This loop also targets tblCustomer, but with the JUDF prefix, so tblCustomer can receive
        ' up to 24 alters across this loop and the CUDF loop.
        For i = 1 To 12
            If m_Target.Field_Exists("tblCustomer", "JUDF" & i) Then
                sSql = "ALTER TABLE tblCustomer ALTER COLUMN JUDF" & i & " NVARCHAR(255) NULL"
                m_Target.Execute_Sql(sSql)
            End If
        Next

        For i = 1 To 12
            If m_Target.Field_Exists("tblEquipment", "EUDF" & i) Then
                sSql = "ALTER TABLE tblEquipment ALTER COLUMN EUDF" & i & " NVARCHAR(255) NULL"
                m_Target.Execute_Sql(sSql)
            End If
        Next

        For i = 1 To 12
            If m_Target.Field_Exists("tblJobItem", "JItemUDF" & i) Then
                sSql = "ALTER TABLE tblJobItem ALTER COLUMN JItemUDF" & i & " NVARCHAR(255) NULL"
                m_Target.Execute_Sql(sSql)
            End If
        Next


        ' Recreates the view dropped above. A False result throws, which leaves the view missing
        ' in the target until the update runs again.
        If Not Me.do_Table(Nothing,
            Upgrade_item, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " & _
                "vwSearchAll" & ".")
        End If


        If Not Me.do_Table(Nothing,
                vwSeachEquip2, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
            "vwSearchEquipment" & ".")
        End If

        ' Need to make columns nullable for the new report filter design
        For i = 1 To 4
            ' Counts only to 4 here, so i = 2 gives fld2Val1 and fld2Val2, and fld5 onward are
            ' never touched.
            If m_Target.Field_Exists("tblReportLayout", "fld" & i & "Val1") Then
                Dim sSqlKill As String = "ALTER TABLE tblReportLayout ALTER COLUMN fld" & i & "Val1 NVARCHAR(255) NULL"
                m_Target.Execute_Sql(sSqlKill)
            End If
        Next

        For i = 1 To 4
            If m_Target.Field_Exists("tblReportLayout", "fld" & i & "Val2") Then
                Dim sSqlKill As String = "ALTER TABLE tblReportLayout ALTER COLUMN fld" & i & "Val2 NVARCHAR(255) NULL"
                m_Target.Execute_Sql(sSqlKill)
            End If
        Next

        For i = 1 To 4
            If m_Target.Field_Exists("tblReportLayout", "fltr" & i) Then
                ' The filter columns are made wider than the value columns, NVARCHAR(1000) against
                ' 255.
                Dim sSqlKill As String = "ALTER TABLE tblReportLayout ALTER COLUMN fltr" & i & " NVARCHAR(1000) NULL"
                m_Target.Execute_Sql(sSqlKill)
            End If
        Next

        ' The ADD runs only when the column is absent. A second run of this update therefore skips
        ' it rather than failing on a duplicate column.
        If Not m_Target.Field_Exists("tblCustomer", "CMemo") Then
            sSql = "alter table dbo.tblCustomer add CMemo [nvarchar](max) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        ' if upgrading from old versions and new stored proc and views have not been added yet
        Dim uspLocationOrJobAdd As ITable = New uspLocationOrJobAdd(Nothing, m_Target)

        ' The stored procedures below have no existence check and are handed to do_Table on every
        ' run. The views and triggers further down are built only when View_Exists or
        ' Trigger_Exists reports them missing.
        If Not Me.do_Table(Nothing,
            uspLocationOrJobAdd, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " & _
             "uspLocationOrJobAdd" & ".")
        End If

        Dim uspProspectLocationOrJobAdd As ITable = New uspProspectLocationOrJobAdd(Nothing, m_Target)
        If Not Me.do_Table(Nothing,
            uspProspectLocationOrJobAdd, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
             "uspProspectLocationOrJobAdd" & ".")
        End If

        Dim uspProspectFromCustomer As ITable = New uspProspectFromCustomer(Nothing, m_Target)
        If Not Me.do_Table(Nothing,
            uspProspectFromCustomer, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
             "uspProspectFromCustomer" & ".")
        End If

        Dim uspProspectLocationFromLocation As ITable = New uspProspectLocationFromLocation(Nothing, m_Target)
        If Not Me.do_Table(Nothing,
            uspProspectLocationFromLocation, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
             "uspProspectLocationFromLocation" & ".")
        End If

        Dim uspCustomerFromProspect As ITable = New uspCustomerFromProspect(Nothing, m_Target)
        If Not Me.do_Table(Nothing,
            uspCustomerFromProspect, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
             "uspCustomerFromProspect" & ".")
        End If

        Dim uspLocationFromProspectLocation As ITable = New uspLocationFromProspectLocation(Nothing, m_Target)
        If Not Me.do_Table(Nothing,
            uspLocationFromProspectLocation, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
             "uspLocationFromProspectLocation" & ".")
        End If

        Dim uspJobFromProspectJob As ITable = New uspJobFromProspectJob(Nothing, m_Target)
        If Not Me.do_Table(Nothing,
            uspJobFromProspectJob, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
             "uspJobFromProspectJob" & ".")
        End If


        ' An existing view with this name is left as it is, even if its definition differs from
        ' the one the ITable object would build.
        If Not m_Target.View_Exists("vwtmpPrintWorkOrder") Then
            Dim vwtmpPrintWorkOrder As ITable = New vwtmpPrintWorkOrder(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpPrintWorkOrder, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpPrintWorkOrder" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwColumnFields") Then
            Dim vwcolumnfields As ITable = New vwColumnFields(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwcolumnfields, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwColumnFields" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwtmpCustomWorkOrders") Then

            Dim vwtmpCustomWorkOrders As ITable = New vwtmpCustomWorkOrders(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpCustomWorkOrders, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpCustomWorkOrders" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwtmpCustomWorkOrderAssetUsage") Then

            Dim vwtmpCustomWorkOrderAssetUsage As ITable = New vwtmpCustomWorkOrderAssetUsage(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpCustomWorkOrderAssetUsage, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpCustomWorkOrderAssetUsage" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwtmpCustomWorkOrderAssets") Then

            Dim vwtmpCustomWorkOrderAssets As ITable = New vwtmpCustomWorkOrderAssets(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpCustomWorkOrderAssets, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpCustomWorkOrderAssets" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwtmpCustomWorkOrderCorrespondence") Then

            Dim vwCSRCorrespondence As ITable = New vwtmpCustomWorkOrderCorrespondence(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwCSRCorrespondence, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpCustomWorkOrderCorrespondence" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwtmpCustomWorkOrderEquipment") Then

            Dim vwtmpCustomWorkOrderEquipment As ITable = New vwtmpCustomWorkOrderEquipment(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpCustomWorkOrderEquipment, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpCustomWorkOrderEquipment" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwtmpCustomWorkOrderHistory") Then

            Dim vwtmpCustomWorkOrderHistory As ITable = New vwtmpCustomWorkOrderHistory(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpCustomWorkOrderHistory, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpCustomWorkOrderHistory" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwtmpCustomWorkOrderHistoryItem") Then

            Dim vwtmpCustomWorkOrderHistoryItem As ITable = New vwtmpCustomWorkOrderHistoryItem(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpCustomWorkOrderHistoryItem, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpCustomWorkOrderHistoryItem" & ".")
            End If
        End If

        If Not m_Target.View_Exists("vwtmpCustomWorkOrderJobAssigns") Then

            Dim vwtmpCustomWorkOrderJobAssigns As ITable = New vwtmpCustomWorkOrderJobAssigns(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpCustomWorkOrderJobAssigns, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                 "vwtmpCustomWorkOrderJobAssigns" & ".")
            End If
        End If


        ' The object is built even when the table already exists, but it is used only inside the
        ' branch below.
        Dim raldaViaImage As New raldaVia_Image(Nothing, m_Target)

        If Not m_Target.Table_Exists("raldaVia_Image") Then
            If Not Me.do_Table(Nothing,
                                raldaViaImage, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                                       "raldaVia_Image" & ".")
            End If
            ' Indexes and keys are created only after do_Table has created the table, and only in
            ' the same branch. A table that already exists keeps whatever indexes it has.
            raldaViaImage.Create_Indexes_And_Keys()
        End If

        If Not m_Target.View_Exists("vwtmpiFleetImage") Then

            Dim vwtmpiFleetImage As ITable = New vwtmpiFleetImage(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmpiFleetImage, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                "vwtmpiFleetImage" & ".")
            End If

        End If

        If Not m_Target.View_Exists("vwtmptblSetup") Then

            Dim vwtmptblSetup As ITable = New vwtmptblSetup(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                vwtmptblSetup, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                "vwtmptblSetup" & ".")
            End If

        End If

        ' The triggers follow the same rule as the views above. They are created only when
        ' missing, and an existing trigger is not replaced.
        If Not m_Target.Trigger_Exists("trgCustomerSchedule_Update") Then

            Dim trgCustomerSchedule_Update As ITable = New trgCustomerSchedule_Update(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                trgCustomerSchedule_Update, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                "trgCustomerSchedule_Update" & ".")
            End If

        End If

        If Not m_Target.Trigger_Exists("trgDeviceSchedule_Update") Then

            Dim trgDeviceSchedule_Update As ITable = New trgDeviceSchedule_Update(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                trgDeviceSchedule_Update, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                "trgDeviceSchedule_Update" & ".")
            End If

        End If

        If Not m_Target.Trigger_Exists("trgUserSchedule_Update") Then

            Dim trgUserSchedule_Update As ITable = New trgUserSchedule_Update(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                trgUserSchedule_Update, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                "trgUserSchedule_Update" & ".")
            End If

        End If


        ' These two procedures are passed to do_Table unconditionally. uspiFleetJobsNew is passed
        ' again in updates 1.0.48 and 1.0.50.
        Dim uspiFleetJobsNew As ITable = New uspiFleetJobsNew(Nothing, m_Target)
        If Not Me.do_Table(Nothing, uspiFleetJobsNew, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " & _
             "uspiFleetJobsNew" & ".")
        End If

        Dim uspiFleetJobsToRemove As ITable = New uspiFleetJobsToRemove(Nothing, m_Target)
        If Not Me.do_Table(Nothing, uspiFleetJobsToRemove, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " & _
             "uspiFleetJobsToRemove" & ".")
        End If

        ' Each settings column is added on its own, so a table that already has some of them gets
        ' only the missing ones. The email columns are added with no default, so existing rows
        ' hold NULL in them.
        If Not m_Target.Field_Exists("raldaVia_Settings", "EmailHost") Then
            sSql = "alter table dbo.raldaVia_Settings add EmailHost [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EmailPort") Then
            sSql = "alter table dbo.raldaVia_Settings add EmailPort [int] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EmailUserID") Then
            sSql = "alter table dbo.raldaVia_Settings add EmailUserID [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EmailPassword") Then
            sSql = "alter table dbo.raldaVia_Settings add EmailPassword [nvarchar](255) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EmailFromAddress") Then
            sSql = "alter table dbo.raldaVia_Settings add EmailFromAddress [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EmailEnableSSL") Then
            sSql = "alter table dbo.raldaVia_Settings add EmailEnableSSL [bit] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "WOBody") Then
            sSql = "alter table dbo.raldaVia_Settings add WOBody [nvarchar](max) NULL;"
            m_Target.Execute_Sql(sSql)
            ' The UPDATE is sent as a separate call after the ALTER, because SQL Server compiles a
            ' whole batch before running it and could not resolve a column added in the same
            ' batch. The template sits inside a single-quoted SQL literal, so it must contain no
            ' single quote. The VB "" pairs become plain double quotes in the HTML, and the
            ' {Customer:...}, {Job:...} and {Technician:...} tokens are stored as literal text.
            ' Having no WHERE clause, the UPDATE seeds every row.
            sSql = "update dbo.raldaVia_Settings set WOBody = '" _
                   & "<body bgcolor=""#ffcc00""><p style=""margin-left: 40px"">Dear {Customer:CSalutation} {Customer:CLastName},</p>" _
                   & "<p style=""margin-left: 40px""> " _
                   & " &nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " _
                   & "Your Work Order for {Job:CName} will be found in the attachment.</p>" _
                   & "<p style=""margin-left: 40px""> &nbsp;</p>" _
                   & "<p style=""margin-left: 40px""> " _
                   & "If you have any questions please call.</p>" _
                   & "<p style=""margin-left: 40px"">{Technician:SCompany} {Technician:UFullName}<br /> " _
                   & "{Technician:UPhone}<br /> " _
                   & "{Technician:UEMail}" _
                   & "</p>" _
                   & "</body>'"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EstBody") Then
            sSql = "alter table dbo.raldaVia_Settings add EstBody [nvarchar](max) NULL;"
            m_Target.Execute_Sql(sSql)
            ' The same template as WOBody, with "Estimate" in place of "Work Order". The seeding
            ' runs only in the branch that adds the column, so a body edited after an earlier run
            ' is not overwritten.
            sSql = "update dbo.raldaVia_Settings set EstBody = '" _
                   & "<body bgcolor=""#ffcc00""><p style=""margin-left: 40px"">Dear {Customer:CSalutation} {Customer:CLastName},</p>" _
                   & "<p style=""margin-left: 40px""> " _
                   & " &nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp; " _
                   & "Your Estimate for {Job:CName} will be found in the attachment.</p>" _
                   & "<p style=""margin-left: 40px""> &nbsp;</p>" _
                   & "<p style=""margin-left: 40px""> " _
                   & "If you have any questions please call.</p>" _
                   & "<p style=""margin-left: 40px"">{Technician:SCompany} {Technician:UFullName}<br /> " _
                   & "{Technician:UPhone}<br /> " _
                   & "{Technician:UEMail}" _
                   & "</p>" _
                   & "</body>'"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EstSubject") Then
            sSql = "alter table dbo.raldaVia_Settings add EstSubject [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
            ' Existing rows get the subject text. Rows inserted later get NULL, since the column
            ' has no default.
            sSql = "update dbo.raldaVia_Settings set EstSubject = 'Estimate'"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "WOSubject") Then
            sSql = "alter table dbo.raldaVia_Settings add WOSubject [nvarchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
            sSql = "update dbo.raldaVia_Settings set WOSubject = 'Work Order'"
            m_Target.Execute_Sql(sSql)

        End If

        ' The report file and name columns are added without seeding, so they stay NULL until
        ' something writes them.
        If Not m_Target.Field_Exists("raldaVia_Settings", "WOReportFile") Then
            sSql = "alter table dbo.raldaVia_Settings add WOReportFile [varchar](250) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "WOReportName") Then
            sSql = "alter table dbo.raldaVia_Settings add WOReportName [varchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EstReportFile") Then
            sSql = "alter table dbo.raldaVia_Settings add EstReportFile [varchar](250) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "EstReportName") Then
            sSql = "alter table dbo.raldaVia_Settings add EstReportName [varchar](50) NULL;"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "ProcessEmail") Then
            sSql = "alter table dbo.raldaVia_Settings add ProcessEmail [bit] NULL;"
            m_Target.Execute_Sql(sSql)
            ' Both processing flags start at 0 for existing rows. The column has no default
            ' constraint, so rows inserted later get NULL, not 0.
            sSql = "update dbo.raldaVia_Settings set ProcessEmail = 0"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "ProcessPDF") Then
            sSql = "alter table dbo.raldaVia_Settings add ProcessPDF [bit] NULL;"
            m_Target.Execute_Sql(sSql)
            sSql = "update dbo.raldaVia_Settings set ProcessPDF = 0"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "RowVer") Then
            ' SQL Server fills timestamp (rowversion) values itself, so no UPDATE follows.
            sSql = "alter table dbo.raldaVia_Settings add RowVer [timestamp] NULL;"
            m_Target.Execute_Sql(sSql)
        End If

    End Sub

    ''' <summary>
    ''' Passes the uspiFleetJobsNew procedure to do_Table once more, with no existence check, and
    ''' throws if it fails.
    ''' </summary>
    Public Sub do_Update_1_0_48()

        Dim tmpDB As Database = Nothing


        Dim uspiFleetJobsNew As ITable = New uspiFleetJobsNew(tmpDB, m_Target)
        If Not Me.do_Table(Nothing, uspiFleetJobsNew, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " & _
             "uspiFleetJobsNew" & ".")
        End If


    End Sub

    ''' <summary>
    ''' Rebuilds the job totals and setup views, adds a sort-order column and a memo column to the
    ''' history tables, refreshes uspAppendHistory, and creates vwJobTotalsOnly if it is missing.
    ''' </summary>
    Public Sub do_Update_1_0_49()



        Dim vwJobTotals As New vwJobTotals(Nothing, m_Target)
        If Not Me.do_Table(Nothing, vwJobTotals, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " & _
             "vwJobTotals" & ".")
        End If

        ' Unlike update 1.0.47, which built vwtmptblSetup only when it was missing, this call has
        ' no View_Exists check, so the view is passed to do_Table on every run.
        Dim vwtmptblSetup As New vwtmptblSetup(Nothing, m_Target)
        If Not Me.do_Table(Nothing, vwtmptblSetup, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " & _
             "vwtmptblSetup" & ".")
        End If

        If Not m_Target.Field_Exists("tblHistoryItem", "JItemSortOrder") Then
            ' A NOT NULL column can be added to a table that already has rows only because the
            ' named DEFAULT constraint supplies 0. Every existing history item therefore starts
            ' with JItemSortOrder 0.
            Dim sSql = "alter table dbo.tblHistoryItem add JItemSortOrder [smallint] NOT NULL CONSTRAINT [DF_tblHistoryItem_JItemSortOrder] DEFAULT ((0));"
            m_Target.Execute_Sql(sSql)
        End If

        If Not m_Target.Field_Exists("tblHistory", "CMemo") Then
            ' The memo column on tblHistory is nullable with no default, matching the CMemo column
            ' added to tblCustomer in update 1.0.47.
            Dim sSql = "alter table dbo.tblHistory add CMemo [nvarchar](max) NULL;"
            m_Target.Execute_Sql(sSql)
        End If


        ' The procedure is rebuilt only after both history columns are in place. Nothing here
        ' checks what the procedure uses; the order of steps is the only guarantee.
        Dim uspAppendHistory As ITable = New uspAppendHistory(Nothing, m_Target)
        If Not Me.do_Table(Nothing, uspAppendHistory, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " & _
             "uspAppendHistory" & ".")
        End If

        ' Only this view has a View_Exists guard in this update. vwJobTotals above is rebuilt each
        ' time, while vwJobTotalsOnly is left alone once it exists.
        If Not m_Target.View_Exists("vwJobTotalsOnly") Then

            Dim vwJobTotalsOnly As New vwJobTotalsOnly(Nothing, m_Target)
            If Not Me.do_Table(Nothing, vwJobTotalsOnly, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " & _
                 "vwJobTotalsOnly" & ".")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates the two job item triggers if they are missing, refreshes uspCommissionAdd and
    ''' uspiFleetJobsNew, and adds a history limit setting.
    ''' </summary>
    Public Sub do_Update_1_0_50()


        ' The two triggers are checked separately, so a database that has only trgJobItemsChange
        ' still gets trgJobItemsDelete.
        If Not m_Target.Trigger_Exists("trgJobItemsChange") Then

            Dim trgJobItemsChange As ITable = New trgJobItemsChange(Nothing, m_Target)
            If Not Me.do_Table(Nothing,
                trgJobItemsChange, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                    "trgJobItemsChange" & ".")
            End If
        End If

        If Not m_Target.Trigger_Exists("trgJobItemsDelete") Then

            Dim trgJobItemsDelete As ITable = New trgJobItemsDelete(Nothing, m_Target)

            If Not Me.do_Table(Nothing,
                trgJobItemsDelete, Nothing, Nothing) Then
                Throw New System.Exception("Upgrade failed on " &
                    "trgJobItemsDelete" & ".")
            End If
        End If

        ' This procedure has no existence guard and goes through do_Table on every run.
        Dim uspCommissionAdd As ITable = New uspCommissionAdd(Nothing, m_Target)
        If Not Me.do_Table(Nothing, uspCommissionAdd, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
             "uspCommissionAdd" & ".")
        End If

        If Not m_Target.Field_Exists("raldaVia_Settings", "Max_history") Then
            Dim sSql = "alter table dbo.raldaVia_Settings add Max_history [int] NULL;"
            m_Target.Execute_Sql(sSql)
            ' Existing settings rows get 20. The column has no default, so rows inserted later get
            ' NULL.
            sSql = "update dbo.raldaVia_Settings set Max_history = 20"
            m_Target.Execute_Sql(sSql)
        End If

        ' This is the third update to pass uspiFleetJobsNew to do_Table. Whatever definition that
        ' object builds when this runs is what the procedure ends up with.
        Dim uspiFleetJobsNew As ITable = New uspiFleetJobsNew(Nothing, m_Target)
        If Not Me.do_Table(Nothing, uspiFleetJobsNew, Nothing, Nothing) Then
            Throw New System.Exception("Upgrade failed on " &
             "uspiFleetJobsNew" & ".")
        End If
    End Sub

End Class
