' Schema upgrade steps for three consecutive database versions, written as part of the partial
' Conversion class that implements IConversion. Each do_Update method works on the shared m_Target
' object. Column and constraint changes go through Execute_Sql behind a Field_Exists or
' DefaultConstraint_Exists check, so a repeated pass skips changes that already exist. Each named
' database object is built as an ITable over m_Target and handed to do_Table. When do_Table
' returns False, an exception naming that object ends the method before any later step runs.
Imports System.Data.SqlClient
Imports SSSettings.Configuration
Imports SSSettings.Configuration.AppSettings
Imports SSSettings.Configuration.ConnectionSettings
Imports MiroRia

Partial Public Class Conversion
  Implements IConversion

  ''' <summary>
  ''' Steps for 1.0.165: a tax setting column, rebuilt customer, prospect, location and job
  ''' procedures, new user and UDF columns, then three rebuilt report views.
  ''' </summary>
  Public Sub do_Update_1_0_165()

    '**************************************************************
    If Not m_Target.Field_Exists("tblSetup", "GlobalTaxCalc") Then
      ' The column is NOT NULL with a default, so SQL Server fills every existing tblSetup row
      ' with 1 as the column is added. Without the default, this alter would fail on a table that
      ' already has rows.
      m_Target.Execute_Sql("alter table dbo.tblSetup add GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblSetup_GlobalTaxCalc DEFAULT (1);")
    End If
    ' obj is reused for each object in turn. Only the second do_Table argument is supplied; the
    ' others are Nothing in every call in this file.
    Dim obj As ITable
    obj = New uspCustomerAdd(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCustomerAdd.")

    obj = New uspProspectAdd(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectAdd.")

    obj = New uspProspectLocationFromLocation(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectLocationFromLocation.")

    obj = New uspProspectLocationOrJobAdd(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectLocationOrJobAdd.")

    obj = New uspCustomerFromProspect(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCustomerFromProspect.")

    obj = New uspJobFromProspectJob(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspJobFromProspectJob.")

    obj = New uspLocationFromProspectLocation(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspLocationFromProspectLocation.")

    obj = New uspLocationOrJobAdd(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspLocationOrJobAdd.")

    obj = New uspProspectFromCustomer(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspProspectFromCustomer.")

    obj = New uspHotlineNewJob(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspHotlineNewJob.")

    '**************************************************************
    If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledFinalizeActions") Then
      ' Existing users get -1 here and keep it. The next two columns also default to 0, but that
      ' value is replaced from raldaViaEnabledAddJobs.
      m_Target.Execute_Sql("alter table dbo.tblUser add raldaViaEnabledFinalizeActions smallint not null CONSTRAINT DF_tblUser_raldaViaEnabledFinalizeActions DEFAULT ((-1));")
    End If
    ' The update inside this block reads raldaViaEnabledAddJobs, so that column must already exist
    ' in tblUser; no statement in this file creates it.
    If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledAddCustomers") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add raldaViaEnabledAddCustomers smallint not null CONSTRAINT DF_tblUser_raldaViaEnabledAddCustomers DEFAULT ((0));")
      ' The copy from raldaViaEnabledAddJobs runs only in the same pass that creates the column.
      ' Existing users start with their add-jobs setting instead of the default 0, and a rerun
      ' never overwrites later edits.
      m_Target.Execute_Sql("update dbo.tblUser set raldaViaEnabledAddCustomers = raldaViaEnabledAddJobs;")
    End If
    If Not m_Target.Field_Exists("tblUser", "raldaViaEnabledAddLocations") Then
      m_Target.Execute_Sql("alter table dbo.tblUser add raldaViaEnabledAddLocations smallint not null CONSTRAINT DF_tblUser_raldaViaEnabledAddLocations DEFAULT ((0));")
      ' Same one-time copy as for raldaViaEnabledAddCustomers: locations inherit the add-jobs
      ' setting only when the column is first created.
      m_Target.Execute_Sql("update dbo.tblUser set raldaViaEnabledAddLocations = raldaViaEnabledAddJobs;")
    End If
    ' Adds ReqiFleetJUDF1 through ReqiFleetJUDF12, each checked on its own, so a table that
    ' already has some of them gets only the rest. For i = 3 the statement adds column
    ' ReqiFleetJUDF3, with constraint DF_tblSetupUDF_ReqiFleetJUDF3 and default 0.
    For i As Integer = 1 To 12
      If Not m_Target.Field_Exists("tblSetupUDF", "ReqiFleetJUDF" & i) Then
        Dim sSql As String = "alter table dbo.tblSetupUDF add ReqiFleetJUDF" & i & " smallint not null CONSTRAINT DF_tblSetupUDF_ReqiFleetJUDF" & i & " DEFAULT ((0));"
        m_Target.Execute_Sql(sSql)
      End If
    Next

    '**************************************************************
    obj = New vwReportJobItems(Nothing, m_Target)
    ' vwReportJobItems is built again near the end of do_Update_1_0_166, so a database taken
    ' through both steps ends with the later build.
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobItems.")

    obj = New vwReportTimesheets(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportTimesheets.")

    obj = New vwReportInvoice(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportInvoice.")

  End Sub

  ''' <summary>
  ''' Steps for 1.0.166. The do_Table calls here have no existence check and run on every pass
  ''' through this method; only the column and constraint changes are guarded.
  ''' </summary>
  Public Sub do_Update_1_0_166()

    '**************************************************************
    Dim obj As ITable

    ' uspJobFromProspectJob is also built in do_Update_1_0_165; running both steps builds it
    ' twice, and this call runs last.
    obj = New uspJobFromProspectJob(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspJobFromProspectJob.")

    obj = New vwWaitingList(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwWaitingList.")

    '**************************************************************
    If Not m_Target.Field_Exists("tblPayment", "Deposit") Then
      ' Existing payment rows receive 0 through the default when the column is added.
      m_Target.Execute_Sql("alter table dbo.tblPayment add Deposit smallint NOT NULL CONSTRAINT DF_tblPayment_Deposit DEFAULT (0);")
    End If

    '**************************************************************
    obj = New uspCreateJobPaymentTotalsView(Nothing, m_Target)
    ' The procedure is rebuilt first so that the exec on the next line runs its current body. Both
    ' steps come after the Deposit column is added earlier in this method.
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspCreateJobPaymentTotalsView.")
    ' The exec has no guard and repeats on every pass through this method.
    m_Target.Execute_Sql("exec dbo.uspCreateJobPaymentTotalsView")

    obj = New vwContractHistoryInvoice(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwContractHistoryInvoice.")

    '**************************************************************
    obj = New vwPendingForQB(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwPendingForQB.")

    '**************************************************************
    obj = New usptmpItemSearch(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on usptmpItemSearch.")

    '**************************************************************
    obj = New uspRescheduleRecurringService(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")

    '**************************************************************
    If Not m_Target.DefaultConstraint_Exists("DF_raldaVia_Settings_LimitJobResends") Then
      ' The order matters. The default covers rows inserted later, the update clears existing
      ' nulls, and only then can the column become NOT NULL, which fails while any null remains.
      m_Target.Execute_Sql("alter table dbo.raldaVia_Settings add constraint DF_raldaVia_Settings_LimitJobResends default (0) for LimitJobResends;")
      m_Target.Execute_Sql("update dbo.raldaVia_Settings set LimitJobResends = 0 where LimitJobResends is null;")
      ' Existing non-null values must fit bit for this alter to succeed; the update above only
      ' replaces nulls.
      m_Target.Execute_Sql("alter table dbo.raldaVia_Settings alter column LimitJobResends bit not null;")
    End If

    '**************************************************************
    obj = New uspGCalEventInfo(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on uspGCalEventInfo.")

    '**************************************************************
    If Not m_Target.Field_Exists("tblCustomer", "CSBingGood") Then
      ' As with the other NOT NULL additions, existing customer rows take the default 0 when the
      ' column is added.
      m_Target.Execute_Sql("alter table dbo.tblCustomer add CSBingGood smallint NOT NULL CONSTRAINT DF_tblCustomer_CSBingGood DEFAULT (0);")
    End If

    '**************************************************************
    obj = New vwReportAudits(Nothing, m_Target)
    ' The audit report view and the audit log function are rebuilt together, the view first.
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportAudits.")

    obj = New fnAduitLogString(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on fnAduitLogString.")

    '**************************************************************
    obj = New vwReportEquipment(Nothing, m_Target)
    ' A run of report view rebuilds; a failure in any one throws and leaves the views after it
    ' unbuilt in this pass.
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportEquipment.")

    obj = New vwReportJobs(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobs.")

    obj = New vwReportServicedEquipment(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportServicedEquipment.")

    obj = New vwReportScheduling(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduling.")

    obj = New vwReportScheduleAdditionalDates(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")

    obj = New vwReportScheduleAdditionalEmployees(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")

    obj = New vwReportJobCommission(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobCommission.")

    obj = New vwReportJobItems(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobItems.")

    obj = New vwReportJobAdditionalTime(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportJobAdditionalTime.")

    obj = New vwReportProspectJobs(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspectJobs.")

    obj = New vwReportProspectJobItems(Nothing, m_Target)
    If Not do_Table(Nothing, obj, Nothing, Nothing) Then Throw New Exception("Upgrade failed on vwReportProspectJobItems.")

  End Sub

  ''' <summary>
  ''' Steps for 1.0.167 only add three text columns to USysInfo, each behind its own Field_Exists
  ''' check.
  ''' </summary>
  Public Sub do_Update_1_0_167()

    '**************************************************************
    If Not m_Target.Field_Exists("USysInfo", "EcrmEid") Then
      ' The column is nullable with no default, so existing rows get NULL and no constraint name
      ' is needed. The same holds for the two columns added below.
      m_Target.Execute_Sql("alter table dbo.USysInfo add EcrmEid nvarchar(255) null;")
    End If
    If Not m_Target.Field_Exists("USysInfo", "db_GCIId") Then
      m_Target.Execute_Sql("alter table dbo.USysInfo add db_GCIId nvarchar(255) null;")
    End If
    If Not m_Target.Field_Exists("USysInfo", "db_GCIKey") Then
      m_Target.Execute_Sql("alter table dbo.USysInfo add db_GCIKey nvarchar(255) null;")
    End If

  End Sub

End Class
