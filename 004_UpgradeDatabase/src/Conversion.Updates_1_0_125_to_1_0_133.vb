' Upgrades a SQL Server target database through version steps 1.0.125 to 1.0.133, with one public
' method per step and all of them working on the shared m_Target. Each step mixes two kinds of
' change. Direct DDL and seed rows are guarded by Field_Exists, Table_Exists, Field_Size or a
' Count(*) query, so running a step again does not repeat them. Database objects are built as
' ITable instances with a Nothing source and handed to do_Table, and a False result stops the step
' with an exception. Changes made earlier in that step are not undone by the throw, and within a
' step the statements run in the order written.
Imports System.Text

Partial Public Class Conversion
	Implements IConversion

	''' <summary>
	''' Step 1.0.125 adds flag columns to setup and customer tables, a recurrence end column and an
	''' exclusions table, and seeds fifteen scheduler colors. It also rebuilds procedures, triggers,
	''' report views and recurrence functions. Every NOT NULL column added here carries a named
	''' default of 0, which lets SQL Server add it to a table that already has rows and fills those
	''' rows with 0.
	''' </summary>
	Public Sub do_Update_1_0_125()
		Dim pTable As ITable
		Dim strSQL As String
		Dim pSource As Database = Nothing

		' The source is Nothing for every object built in this file, so each object is constructed
		' from the target alone, and do_Table gets Nothing for its other three arguments.
		pTable = New uspiFleetJobsNew(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
		End If

		' Checking for the column first keeps the ALTER from failing with a duplicate column error
		' when the step runs against a database that already has it.
		If Not m_Target.Field_Exists("tblSetupRequired", "ReqCEMail") Then
			strSQL = "alter table dbo.tblSetupRequired add ReqCEMail smallint NOT NULL CONSTRAINT DF_tblSetupRequired_ReqCEMail DEFAULT ((0));"
			m_Target.Execute_Sql(strSQL)
		End If

		pSource = Nothing
		pTable = New uspCheckRequiredFields(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspCheckRequiredFields.")
		End If

		' The two customer columns are checked separately, so a database that has one but not the
		' other still gets the missing one.
		If Not m_Target.Field_Exists("tblCustomer", "CBAddrCertified") Then
			strSQL = "alter table dbo.tblCustomer add CBAddrCertified smallint NOT NULL CONSTRAINT DF_tblCustomer_CBAddrCertified DEFAULT ((0));"
			m_Target.Execute_Sql(strSQL)
		End If

		If Not m_Target.Field_Exists("tblCustomer", "CSAddrCertified") Then
			strSQL = "alter table dbo.tblCustomer add CSAddrCertified smallint NOT NULL CONSTRAINT DF_tblCustomer_CSAddrCertified DEFAULT ((0));"
			m_Target.Execute_Sql(strSQL)
		End If

		pSource = Nothing
		' The three job assignment triggers go to do_Table for insert, update and delete in turn,
		' with no existence check made here before each call.
		pTable = New trgJobAssigns_Insert(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgJobAssigns_Insert.")
		End If

		pSource = Nothing
		pTable = New trgJobAssigns_Update(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgJobAssigns_Update.")
		End If

		pSource = Nothing
		pTable = New trgJobAssigns_Delete(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgJobAssigns_Delete.")
		End If

		pSource = Nothing
		pTable = New trgJobCustomDates_Update(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgJobCustomDates_Update.")
		End If

		pSource = Nothing
		pTable = New uspGetScheduler(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGetScheduler.")
		End If

		' A color row is inserted only when no row matches either its value at ColorType 0 or its
		' key at any ColorType. Because either match blocks the insert, a renamed or recolored row
		' is not duplicated. For example, a table holding ('White', 123, 1) counts 1 here, so no
		' new White row is added.
		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 16777215) or (ColorKey = 'White')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('White', 16777215, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 8421631) or (Colorkey = 'Light Red')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Light Red', 8421631, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 7321599) or (ColorKey = 'Light Orange')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Light Orange', 7321599, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 8454143) or (ColorKey = 'Light Yellow')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Light Yellow', 8454143, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 8454016) or (ColorKey = 'Light Green')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Light Green', 8454016, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 16759671) or (ColorKey = 'Light Blue')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Light Blue', 16759671, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 16744703) or (ColorKey = 'Light Pink')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Light Pink', 16744703, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 16745665) or (ColorKey = 'Light Purple')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Light Purple', 16745665, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		' The dark colors follow the same rule as the light ones, each checked and inserted on its
		' own, so a partly seeded table only gains the entries it lacks.
		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 255) or (ColorKey = 'Dark Red')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Dark Red', 255, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 4227327) or (ColorKey = 'Dark Orange')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Dark Orange', 4227327, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If


		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 65535) or (ColorKey = 'Dark Yellow')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Dark Yellow', 65535, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If


		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 65280) or (ColorKey = 'Dark Green')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Dark Green', 65280, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If


		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 12615680) or (ColorKey = 'Dark Blue')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Dark Blue', 12615680, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 16711935) or (ColorKey = 'Dark Pink')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Dark Pink', 16711935, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If


		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 16711808) or (ColorKey = 'Dark Purple')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('Dark Purple', 16711808, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		pSource = Nothing
		' Each report view goes to do_Table unconditionally. The first one that returns False
		' stops the step before the remaining views and the recurrence changes below can run.
		pTable = New vwReportJobs(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportJobs.")
		End If

		pSource = Nothing
		pTable = New vwReportJobAdditionalTime(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportJobAdditionalTime.")
		End If

		pSource = Nothing
		pTable = New vwReportJobCommission(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportJobCommission.")
		End If

		pSource = Nothing
		pTable = New vwReportJobItems(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportJobItems.")
		End If

		pSource = Nothing
		pTable = New vwReportScheduling(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportScheduling.")
		End If

		pSource = Nothing
		pTable = New vwReportScheduleAdditionalDates(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportScheduleAdditionalDates.")
		End If

		pSource = Nothing
		pTable = New vwReportScheduleAdditionalEmployees(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportScheduleAdditionalEmployees.")
		End If

		pSource = Nothing
		pTable = New vwReportProspectJobs(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportProspectJobs.")
		End If
		pSource = Nothing
		pTable = New vwReportProspectJobItems(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwReportProspectJobItems.")
		End If

		If Not m_Target.Field_Exists("tblCustomer", "SchedRecurEnd") Then
			' SchedRecurEnd is added as a nullable DATETIME with no default, so existing customer
			' rows get NULL.
			strSQL = "alter table tblCustomer add SchedRecurEnd DATETIME NULL;"
			m_Target.Execute_Sql(strSQL)
		End If

		' Unlike the views and routines, the exclusions table reaches do_Table only when it is
		' missing. It uses its own variable, so pTable is left as it was.
		If Not m_Target.Table_Exists("tblRecurDateExclusions") Then
			pSource = Nothing
			Dim pTableRecurDateExclusions As ITable = New tblRecurDateExclusions(pSource, m_Target)
			If Not Me.do_Table(Nothing, pTableRecurDateExclusions, Nothing, Nothing) Then
				Throw New Exception("Upgrade failed on tblRecurDateExclusions.")
			End If
		End If

		' Each RALDAVIA flag is added only when absent and defaults to 0 on existing rows. Its
		' constraint name is bracketed, which SQL Server accepts the same as the unbracketed names
		' above.
		If Not m_Target.Field_Exists("tblSetup", "RALDAVIARequireSerialNumber") Then
			strSQL = "ALTER TABLE tblSetup ADD RALDAVIARequireSerialNumber smallint NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIARequireSerialNumber] DEFAULT ((0));"
			m_Target.Execute_Sql(strSQL)
		End If

		If Not m_Target.Field_Exists("tblSetup", "RALDAVIARequireModelNumber") Then
			strSQL = "ALTER TABLE tblSetup ADD RALDAVIARequireModelNumber smallint NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIARequireModelNumber] DEFAULT ((0));"
			m_Target.Execute_Sql(strSQL)
		End If

		pSource = Nothing
		pTable = New vwSchedulerSearch(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwSchedulerSearch.")
		End If

		pSource = Nothing
		' The date and recurrence functions and procedures are created after SchedRecurEnd and
		' tblRecurDateExclusions are in place, so any of them that refer to those objects find
		' them at creation time.
		pTable = New fnDateFromParts(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnDateFromParts.")
		End If

		pSource = Nothing
		pTable = New fnIsDateInExcludedPeriod(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnIsDateInExcludedPeriod.")
		End If

		pSource = Nothing
		pTable = New fnIsAdditionalDateValid(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnIsAdditionalDateValid.")
		End If

		pSource = Nothing
		pTable = New uspCustomDatesAdd(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspCustomDatesAdd.")
		End If

		pSource = Nothing
		pTable = New fnNextRecurDateEx(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnNextRecurDateEx.")
		End If

		pSource = Nothing
		pTable = New uspRescheduleRecurringService(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspRescheduleRecurringService.")
		End If

	End Sub

	''' <summary>
	''' Step 1.0.126 rebuilds two total views and two fleet job procedures. uspiFleetJobsNew was
	''' already rebuilt in 1.0.125 and goes through do_Table again here.
	''' </summary>
	Public Sub do_Update_1_0_126()
		Dim pTable As ITable
		Dim pSource As Database = Nothing

		pTable = New vwGetHistoryItemTotals(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwGetHistoryItemTotals.")
		End If
		pSource = Nothing
		pTable = New vwJobTotals(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwJobTotals.")
		End If

		pSource = Nothing
		pTable = New uspiFleetJobsNew(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspiFleetJobsNew.")
		End If

		pSource = Nothing
		pTable = New uspiFleetJobsToRemove(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspiFleetJobsToRemove.")
		End If

	End Sub

	''' <summary>
	''' Step 1.0.127 widens tblSetup.SCompany and turns the white scheduler color into a 'None'
	''' entry. It then rebuilds a bulk prospect procedure, vwJobTotals (also rebuilt in 1.0.126), a
	''' search view and the invoice number procedure.
	''' </summary>
	Public Sub do_Update_1_0_127()
		' 510 is 255 characters at two bytes each for nvarchar, so the alter runs only while
		' Field_Size reports less than that. The alter also makes SCompany nullable.
		If m_Target.Field_Size("tblSetup", "SCompany") < 510 Then
			m_Target.Execute_Sql("alter table dbo.tblSetup alter column SCompany nvarchar(255) null")
		End If

		' There are three cases. If no row holds value 16777215 at ColorType 0 and no row is keyed
		' 'None', a 'None' row is inserted. Otherwise an existing 'None' row at ColorType 0 is set
		' to 16777215. Failing both, a ColorType 0 row holding 16777215 is renamed 'None'. For
		' example, a table where 1.0.125 inserted ('White', 16777215, 0) fails the first two
		' tests, and that row is renamed.
		If m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 16777215) or (ColorKey = 'None')")) = 0 Then
			Dim strSQLInsert As New StringBuilder
			strSQLInsert.AppendLine("insert into tblSetupSchedulerColor (ColorKey, ColorValue, ColorType)")
			strSQLInsert.AppendLine("values ('None', 16777215, 0);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		ElseIf m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorKey = 'None')")) <> 0 Then
			Dim strSQLInsert As New StringBuilder
			' This update touches every ColorType 0 row keyed 'None', so if there are duplicates
			' they all end up with the same value.
			strSQLInsert.AppendLine("update tblSetupSchedulerColor set ColorValue = 16777215 where (ColorType = 0 and ColorKey = 'None');")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		ElseIf m_Target.Execute_Scalar_Integer(String.Format("Select Count(*) as TableCount from dbo.tblSetupSchedulerColor where (ColorType = 0 and ColorValue = 16777215)")) <> 0 Then
			Dim strSQLInsert As New StringBuilder
			' The rename applies to every ColorType 0 row holding 16777215, including one keyed
			' 'White', so no entry at that value keeps another key.
			strSQLInsert.AppendLine("update tblSetupSchedulerColor set ColorKey = 'None' where (ColorType = 0 and ColorValue = 16777215);")
			m_Target.Execute_Sql(strSQLInsert.ToString)
		End If

		Dim pSource As Database = Nothing
		' From here on the step uses the same build pattern as 1.0.125, with the first do_Table
		' failure ending it.
		Dim pTable As ITable = New uspProspectsLocationsBulkCreate(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspProspectsLocationsBulkCreate.")
		End If

		pSource = Nothing
		pTable = New vwJobTotals(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwJobTotals.")
		End If

		pSource = Nothing
		pTable = New vwSearchAllWithoutLastServiceDate(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwSearchAllWithoutLastServiceDate.")
		End If

		pSource = Nothing
		pTable = New uspGenerateInvoiceNumber(pSource, m_Target)
		If Not Me.do_Table(Nothing, pTable, Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspGenerateInvoiceNumber.")
		End If
	End Sub

	''' <summary>
	''' Steps 128 to 133 bring in the timestamp tables and the objects gated at 1.0.129 to 1.0.133.
	''' Step 134 converts the old time fields once Converted132 says they have not been converted.
	''' </summary>
	Public Sub do_Update_1_0_128()
		' Seed data is written only in the run that creates tblTimeStampEvents. A later run finds
		' the table and skips both the build and Insert_Initial_Data, so the rows are not inserted
		' twice. If do_Table fails, the throw comes before any seeding.
		If Not m_Target.Table_Exists("tblTimeStampEvents") Then
			Dim oTable As ITable = New tblTimeStampEvents(Nothing, m_Target)
			If Not do_Table(Nothing, oTable, Nothing, Nothing) Then
				Throw New Exception("Upgrade failed on tblTimeStampEvents.")
			End If
			oTable.Insert_Initial_Data()
		End If

		' tblTimeStamps is created after tblTimeStampEvents and is given no initial data.
		If Not m_Target.Table_Exists("tblTimeStamps") Then
			If Not do_Table(Nothing, New tblTimeStamps(Nothing, m_Target), Nothing, Nothing) Then
				Throw New Exception("Upgrade failed on tblTimeStamps.")
			End If
		End If
	End Sub

	''' <summary>
	''' Step 1.0.129 only rebuilds vwCorrespondence, on every run and without an existence check.
	''' </summary>
	Public Sub do_Update_1_0_129()
		If Not do_Table(Nothing, New vwCorrespondence(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwCorrespondence.")
		End If
	End Sub

	''' <summary>
	''' Step 1.0.130 makes no changes to the target.
	''' </summary>
	Public Sub do_Update_1_0_130()

	End Sub

	''' <summary>
	''' Step 1.0.131 makes no changes to the target.
	''' </summary>
	Public Sub do_Update_1_0_131()

	End Sub

	''' <summary>
	''' Step 1.0.132 adds the Converted132 flag to USysInfo. It then rebuilds time conversion
	''' functions, a timestamp total view, version compare and backup routines and three triggers,
	''' stopping at the first do_Table failure.
	''' </summary>
	Public Sub do_Update_1_0_132()
		' An existing database starts unconverted (0), so step 134 converts its time fields. A new
		' database is created with 1.
		If Not m_Target.Field_Exists("USysInfo", "Converted132") Then
			m_Target.Execute_Sql("alter table dbo.USysInfo add Converted132 bit not null constraint DF_USysInfo_Converted132 default ((0));")
		End If

		' The helper functions come before vwTimestampTotal and the triggers, so any later object
		' in this list that calls them can be created.
		If Not do_Table(Nothing, New fnDateOnlyForConversion(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnDateOnlyForConversion.")
		End If
		If Not do_Table(Nothing, New fnTimeDuration(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnTimeDuration.")
		End If
		If Not do_Table(Nothing, New fnTimeDurationInMinutes(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnTimeDurationInMinutes.")
		End If
		If Not do_Table(Nothing, New fnTimeMinsToHrs(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnTimeMinsToHrs.")
		End If
		If Not do_Table(Nothing, New vwTimestampTotal(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on vwTimestampTotal.")
		End If
		' fnVersionCompare and uspBackupNow are passed to do_Table on every run of this step, like
		' the other objects here, with no check of whether they already exist.
		If Not do_Table(Nothing, New fnVersionCompare(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on fnVersionCompare.")
		End If
		If Not do_Table(Nothing, New uspBackupNow(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on uspBackupNow.")
		End If
		' The three obsolete time field triggers are created last, after Converted132 has been
		' added above, so any reference they make to that column resolves.
		If Not do_Table(Nothing, New trgCustomerObsoleteTimeFields(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgCustomerObsoleteTimeFields.")
		End If
		If Not do_Table(Nothing, New trgJobAdditionalTimeObsoleteTimeFields(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgJobAdditionalTimeObsoleteTimeFields.")
		End If
		If Not do_Table(Nothing, New trgJobCustomDatesObsoleteTimeFields(Nothing, m_Target), Nothing, Nothing) Then
			Throw New Exception("Upgrade failed on trgJobCustomDatesObsoleteTimeFields.")
		End If
	End Sub

	''' <summary>
	''' Step 1.0.133 makes no changes to the target.
	''' </summary>
	Public Sub do_Update_1_0_133()

	End Sub

End Class
