' Builds the CREATE VIEW scripts for two timesheet views, vwTimestampDetail and
' vwTimestampClockInOut, as classes derived from TableBase. Each constructor passes the view name
' and the source and target databases to the base class, then sets IsView. Create_Table_Sql
' compares the given version string with 1.0.92. At or above that version it calls Drop_Object and
' returns the full CREATE VIEW text. Below it, it returns an empty string. Both views stack
' several SELECT branches with UNION ALL, so each row carries a time type and the table and key it
' came from.
Imports SSDB

''' <summary>
''' Merges Travel, Production and Other time from scheduled jobs, custom dates, job assignments and
''' additional-time rows into one list, one row per time entry, with the user's matching service and
''' payroll items attached.
''' </summary>
Public Class vwTimestampDetail
  Inherits TableBase

  ''' <summary>
  ''' The name passed to the base constructor must match the name in the CREATE VIEW statement that
  ''' Create_Table_Sql builds.
  ''' </summary>
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwTimestampDetail", pSource, pTarget)
    IsView = True
  End Sub

  ''' <summary>
  ''' pCheckVerision goes to System.Version, so it must be a dotted numeric string such as 1.0.92;
  ''' an unparsable value makes the constructor throw before any SQL is built.
  ''' </summary>
  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    '*****************************************************
    If New Version(pCheckVerision) >= New Version("1.0.92") Then
      ' Drop_Object runs only inside the gate, so below 1.0.92 neither the drop call nor any SQL
      ' happens and the method returns an empty string.
      Drop_Object()
      ' A UNION ALL view takes its column names from the first SELECT, so every later branch must
      ' list the same number of columns in the same order, even where its own aliases differ.
      sb.AppendLine("CREATE VIEW [dbo].[vwTimestampDetail]  AS")
      sb.AppendLine("")
      sb.AppendLine("	--Scheduled jobs - Travel")
      ' The scheduled-job branches take the user from c.SchedUserId and read the time fields
      ' stored on the customer row itself.
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, c.SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Travel' AS TmType, ")
      sb.AppendLine("		c.TmTravelStart AS TmStart, c.TmTravelEnd AS TmEnd, c.TmTravelMins AS TmMins, c.TmTravelDesc AS TmDesc, ")
      sb.AppendLine("		u.TravelServiceItem AS ServiceItem, u.TravelPayrollItem AS PayrollItem, ")
      ' RecordTable and RecordId let a row be traced to its source record. Travel, Production and
      ' Other rows from the same customer share one CustomerId as RecordId, so TmType is needed to
      ' tell them apart.
      sb.AppendLine("		'tblCustomer' AS RecordTable, c.CustomerId AS RecordId, c.TmTravelPosted AS TimePosted ")
      sb.AppendLine("	FROM tblCustomer c INNER JOIN tblUser u ON c.SchedUserId = u.UserId")
      ' Every branch except the last one repeats this same five-part filter on tblCustomer, so a
      ' change to the filter has to be made in each branch.
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2) ")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Custom dates - Travel")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, d.CustomDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Travel' AS TmType,")
      sb.AppendLine("		d.TmTravelStart AS TmStart, d.TmTravelEnd AS TmEnd, d.TmTravelMins AS TmMins, d.TmTravelDesc AS TmDesc, ")
      sb.AppendLine("		u.TravelServiceItem AS ServiceItem, u.TravelPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobCustomDates' AS RecordTable, d.Id AS RecordId, d.TmTravelPosted AS TimePosted ")
      ' Custom-date branches take the user from d.CustomUserId and report d.CustomDate as
      ' SchedDate instead of the customer's own date.
      sb.AppendLine("	FROM (dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON d.CustomUserId = u.UserId")
      ' The filter still requires c.SchedDate to be present, so custom dates of a customer with no
      ' SchedDate are left out even though the branch outputs d.CustomDate.
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Job assigns - Travel")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, c.SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Travel' AS TmType,")
      sb.AppendLine("		c.TmTravelStart AS TmStart, c.TmTravelEnd AS TmEnd, c.TmTravelMins AS TmMins, c.TmTravelDesc AS TmDesc, ")
      sb.AppendLine("		u.TravelServiceItem AS ServiceItem, u.TravelPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblCustomer' AS RecordTable, c.CustomerId AS RecordId, c.TmTravelPosted AS TimePosted ")
      ' UNION ALL does not remove duplicates, so a user who is both SchedUserId and listed in
      ' tblJobAssigns for the same customer gets two identical Travel rows.
      sb.AppendLine("	FROM (dbo.tblCustomer c INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON a.UserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Job assigns custom dates - Travel")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, d.CustomDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Travel' AS TmType,")
      sb.AppendLine("		d.TmTravelStart AS TmStart, d.TmTravelEnd AS TmEnd, d.TmTravelMins AS TmMins, d.TmTravelDesc AS TmDesc, ")
      sb.AppendLine("		u.TravelServiceItem AS ServiceItem, u.TravelPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobCustomDates' AS RecordTable, d.Id AS RecordId, d.TmTravelPosted AS TimePosted ")
      ' tblJobCustomDates and tblJobAssigns are both joined on CustomerId alone, so rows multiply:
      ' a customer with 2 custom dates and 3 assigned users yields 6 rows, one per date and user.
      sb.AppendLine("	FROM ((dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
      sb.AppendLine("		INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON a.UserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("	")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("	")
      sb.AppendLine("	--Scheduled jobs - Production")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, c.SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Production' AS TmType, ")
      ' When no actual job start or end is recorded, the scheduled start or end, formatted by
      ' dbo.fnFormatTime12Hour, is shown instead.
      sb.AppendLine("		COALESCE(c.TmJobStart, dbo.fnFormatTime12Hour(c.SchedStart), c.TmJobStart) AS TmStart, COALESCE(c.TmJobEnd, dbo.fnFormatTime12Hour(c.SchedEnd), c.TmJobEnd) AS TmEnd, ")
      ' TmMins is end minus start, each taken as minutes since midnight when a recorded time
      ' exists: 08:15 to 10:45 gives 645 - 495 = 150. A null recorded time falls back to the raw
      ' SchedStart or SchedEnd value, which enters the subtraction unchanged.
      sb.AppendLine("		(CASE WHEN c.TmJobEnd is null THEN c.SchedEnd ELSE (DATEPART(hour, c.TmJobEnd) * 60) + (DATEPART(minute, c.TmJobEnd)) END) - ")
      sb.AppendLine("		(CASE WHEN c.TmJobStart is null THEN c.SchedStart ELSE (DATEPART(hour, c.TmJobStart) * 60) + (DATEPART(minute, c.TmJobStart)) END) AS TmMins, c.TmJobDesc AS TmDesc, ")
      sb.AppendLine("		u.ProductionServiceItem AS ServiceItem, u.ProductionPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblCustomer' AS RecordTable, c.CustomerId AS RecordId, c.TmJobPosted AS TimePosted ")
      sb.AppendLine("	FROM tblCustomer c INNER JOIN tblUser u ON c.SchedUserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Custom dates - Production")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, d.CustomDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Production' AS TmType,")
      ' This is the same fallback logic as the scheduled Production branch, but it uses the custom
      ' date's CustomStart and CustomEnd and its own TmJob fields.
      sb.AppendLine("		COALESCE(d.TmJobStart, dbo.fnFormatTime12Hour(d.CustomStart), d.TmJobStart) AS TmStart, COALESCE(d.TmJobEnd, dbo.fnFormatTime12Hour(d.CustomEnd), d.TmJobEnd) AS TmEnd, ")
      sb.AppendLine("		(CASE WHEN d.TmJobEnd is null THEN d.CustomEnd ELSE (DATEPART(hour, d.TmJobEnd) * 60) + (DATEPART(minute, d.TmJobEnd)) END) - ")
      sb.AppendLine("		(CASE WHEN d.TmJobStart is null THEN d.CustomStart ELSE (DATEPART(hour, d.TmJobStart) * 60) + (DATEPART(minute, d.TmJobStart)) END) AS TmMins, d.TmJobDesc AS TmDesc, ")
      sb.AppendLine("		u.ProductionServiceItem AS ServiceItem, u.ProductionPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobCustomDates' AS RecordTable, d.Id AS RecordId, d.TmJobPosted AS TimePosted ")
      sb.AppendLine("	FROM (dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON d.CustomUserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Job assigns - Production")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, c.SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Production' AS TmType,")
      sb.AppendLine("		COALESCE(c.TmJobStart, dbo.fnFormatTime12Hour(c.SchedStart), c.TmJobStart) AS TmStart, COALESCE(c.TmJobEnd, dbo.fnFormatTime12Hour(c.SchedEnd), c.TmJobEnd) AS TmEnd, ")
      sb.AppendLine("		(CASE WHEN c.TmJobEnd is null THEN c.SchedEnd ELSE (DATEPART(hour, c.TmJobEnd) * 60) + (DATEPART(minute, c.TmJobEnd)) END) - ")
      sb.AppendLine("		(CASE WHEN c.TmJobStart is null THEN c.SchedStart ELSE (DATEPART(hour, c.TmJobStart) * 60) + (DATEPART(minute, c.TmJobStart)) END) AS TmMins, c.TmJobDesc AS TmDesc, ")
      sb.AppendLine("		u.ProductionServiceItem AS ServiceItem, u.ProductionPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblCustomer' AS RecordTable, c.CustomerId AS RecordId, c.TmJobPosted AS TimePosted ")
      sb.AppendLine("	FROM (dbo.tblCustomer c INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON a.UserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Job assigns custom dates - Production")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, d.CustomDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Production' AS TmType,")
      sb.AppendLine("		COALESCE(d.TmJobStart, dbo.fnFormatTime12Hour(d.CustomStart), d.TmJobStart) AS TmStart, COALESCE(d.TmJobEnd, dbo.fnFormatTime12Hour(d.CustomEnd), d.TmJobEnd) AS TmEnd, ")
      sb.AppendLine("		(CASE WHEN d.TmJobEnd is null THEN d.CustomEnd ELSE (DATEPART(hour, d.TmJobEnd) * 60) + (DATEPART(minute, d.TmJobEnd)) END) - ")
      sb.AppendLine("		(CASE WHEN d.TmJobStart is null THEN d.CustomStart ELSE (DATEPART(hour, d.TmJobStart) * 60) + (DATEPART(minute, d.TmJobStart)) END) AS TmMins, d.TmJobDesc AS TmDesc, ")
      sb.AppendLine("		u.ProductionServiceItem AS ServiceItem, u.ProductionPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobCustomDates' AS RecordTable, d.Id AS RecordId, d.TmJobPosted AS TimePosted ")
      sb.AppendLine("	FROM ((dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
      sb.AppendLine("		INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON a.UserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("	")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("	")
      sb.AppendLine("	--Scheduled jobs - Other")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, c.SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Other' AS TmType, ")
      ' Unlike the Production branches, Travel and Other take the stored TmOtherMins or
      ' TmTravelMins as they are, with no recalculation from start and end.
      sb.AppendLine("		c.TmOtherStart AS TmStart, c.TmOtherEnd AS TmEnd, c.TmOtherMins AS TmMins, c.TmOtherDesc AS TmDesc, ")
      sb.AppendLine("		u.OtherServiceItem AS ServiceItem, u.OtherPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblCustomer' AS RecordTable, c.CustomerId AS RecordId, c.TmOtherPosted AS TimePosted ")
      sb.AppendLine("	FROM tblCustomer c INNER JOIN tblUser u ON c.SchedUserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Custom dates - Other")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, d.CustomDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Other' AS TmType,")
      sb.AppendLine("		d.TmOtherStart AS TmStart, d.TmOtherEnd AS TmEnd, d.TmOtherMins AS TmMins, d.TmOtherDesc AS TmDesc, ")
      sb.AppendLine("		u.OtherServiceItem AS ServiceItem, u.OtherPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobCustomDates' AS RecordTable, d.Id AS RecordId, d.TmOtherPosted AS TimePosted ")
      sb.AppendLine("	FROM (dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON d.CustomUserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Job assigns - Other")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, c.SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Other' AS TmType,")
      sb.AppendLine("		c.TmOtherStart AS TmStart, c.TmOtherEnd AS TmEnd, c.TmOtherMins AS TmMins, c.TmOtherDesc AS TmDesc, ")
      sb.AppendLine("		u.OtherServiceItem AS ServiceItem, u.OtherPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblCustomer' AS RecordTable, c.CustomerId AS RecordId, c.TmOtherPosted AS TimePosted ")
      sb.AppendLine("	FROM (dbo.tblCustomer c INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON a.UserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Job assigns custom dates - Other")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, d.CustomDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Other' AS TmType,")
      sb.AppendLine("		d.TmOtherStart AS TmStart, d.TmOtherEnd AS TmEnd, d.TmOtherMins AS TmMins, d.TmOtherDesc AS TmDesc, ")
      sb.AppendLine("		u.OtherServiceItem AS ServiceItem, u.OtherPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobCustomDates' AS RecordTable, d.Id AS RecordId, d.TmOtherPosted AS TimePosted ")
      sb.AppendLine("	FROM ((dbo.tblCustomer c INNER JOIN tblJobCustomDates AS d ON c.CustomerId = d.CustomerId)")
      sb.AppendLine("		INNER JOIN tblJobAssigns AS a ON c.CustomerId = a.CustomerId)")
      sb.AppendLine("		INNER JOIN dbo.tblUser u ON a.UserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("")
      sb.AppendLine("	--Additional time - Travel")
      ' The additional-time branches copy the AddTmType value into the TmType literal, and
      ' AddTmType also decides which of the user's service and payroll item pairs is used.
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, t.AddTmDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Travel' AS TmType, ")
      sb.AppendLine("		t.AddTmStart AS TmStart, t.AddTmEnd AS TmEnd, t.AddTmMins AS TmMins, t.AddTmDesc AS TmDesc, ")
      sb.AppendLine("		u.TravelServiceItem AS ServiceItem, u.TravelPayrollItem AS PayrollItem, ")
      ' t.TimePosted needs no alias because the column name in the first branch already fixes the
      ' view's column name as TimePosted.
      sb.AppendLine("		'tblJobAdditionalTime' AS RecordTable, t.Id AS RecordId, t.TimePosted ")
      sb.AppendLine("	FROM dbo.tblCustomer c INNER JOIN tblJobAdditionalTime AS t ON c.CustomerId = t.CustomerId")
      sb.AppendLine("		INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("		AND (t.AddTmType = 'Travel')")
      sb.AppendLine("		")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("		")
      sb.AppendLine("	--Additional time - Other")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, t.AddTmDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Other' AS TmType, ")
      sb.AppendLine("		t.AddTmStart AS TmStart, t.AddTmEnd AS TmEnd, t.AddTmMins AS TmMins, t.AddTmDesc AS TmDesc, ")
      sb.AppendLine("		u.OtherServiceItem AS ServiceItem, u.OtherPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobAdditionalTime' AS RecordTable, t.Id AS RecordId, t.TimePosted ")
      sb.AppendLine("	FROM dbo.tblCustomer c INNER JOIN tblJobAdditionalTime AS t ON c.CustomerId = t.CustomerId")
      sb.AppendLine("		INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("		AND (t.AddTmType = 'Other')")
      sb.AppendLine("		")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("		")
      sb.AppendLine("	--Additional time - Production")
      sb.AppendLine("	SELECT     c.CustomerId, c.CName, c.CFullName, t.AddTmDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Production' AS TmType, ")
      sb.AppendLine("		t.AddTmStart AS TmStart, t.AddTmEnd AS TmEnd, t.AddTmMins AS TmMins, t.AddTmDesc AS TmDesc, ")
      sb.AppendLine("		u.ProductionServiceItem AS ServiceItem, u.ProductionPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobAdditionalTime' AS RecordTable, t.Id AS RecordId, t.TimePosted ")
      sb.AppendLine("	FROM dbo.tblCustomer c INNER JOIN tblJobAdditionalTime AS t ON c.CustomerId = t.CustomerId")
      sb.AppendLine("		INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
      sb.AppendLine("	WHERE     (c.Deleted = 0) AND (c.CIsActive = - 1) AND (c.CJobStatus = 1) AND (c.SchedDate IS NOT NULL) AND (c.RecordType = 2)")
      sb.AppendLine("		AND (t.AddTmType = 'Production')")
      sb.AppendLine("		")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("		")
      sb.AppendLine("	--Additional time - Other - Unaccounted")
      ' CName and CFullName are NULL because this branch has no customer to join. CustomerId still
      ' comes from t, where it is always NULL.
      sb.AppendLine("	SELECT     t.CustomerId, NULL AS CName, NULL AS CFullName, t.AddTmDate AS SchedDate, u.UserId, u.UInitial, u.QBEmployee, 'Other' AS TmType, ")
      sb.AppendLine("		t.AddTmStart AS TmStart, t.AddTmEnd AS TmEnd, t.AddTmMins AS TmMins, t.AddTmDesc AS TmDesc, ")
      sb.AppendLine("		u.OtherServiceItem AS ServiceItem, u.OtherPayrollItem AS PayrollItem, ")
      sb.AppendLine("		'tblJobAdditionalTime' AS RecordTable, t.Id AS RecordId, t.TimePosted ")
      ' This branch applies no tblCustomer filter and takes only the 'Other' type, so Travel or
      ' Production additional time with no customer does not appear in the view.
      sb.AppendLine("	FROM tblJobAdditionalTime AS t INNER JOIN tblUser u ON t.CustomUserId = u.UserId")
      sb.AppendLine("	WHERE     (t.CustomerId IS NULL) AND (t.AddTmType = 'Other')")
    End If
    '*****************************************************
    Return sb.ToString
  End Function

End Class

''' <summary>
''' Builds vwTimestampClockInOut from clock-in/out rows in raldaVia_WorkForce plus Lunch and Break
''' rows from tblJobAdditionalTime, for users whose raldaViaDevice is set.
''' </summary>
Public Class vwTimestampClockInOut
  Inherits TableBase

  ''' <summary>
  ''' The name passed to the base must match the CREATE VIEW name built below.
  ''' </summary>
  Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
    MyBase.New("vwTimestampClockInOut", pSource, pTarget)
    IsView = True
  End Sub

  ''' <summary>
  ''' The version gate, the empty result below 1.0.92 and the Drop_Object call work the same way as
  ''' in vwTimestampDetail.
  ''' </summary>
  Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String
    Dim sb As New System.Text.StringBuilder
    '*****************************************************
    If New Version(pCheckVerision) >= New Version("1.0.92") Then
      Drop_Object()
      sb.AppendLine("CREATE VIEW [dbo].[vwTimestampClockInOut]  AS")
      sb.AppendLine("")
      sb.AppendLine("	--Clock in/out time")
      ' Every branch outputs TmType, TmDate, TmStart, TmEnd, TmMins, UserId, UInitial, RecordTable
      ' and RecordId in that order. The first SELECT fixes these names for the whole view.
      sb.AppendLine("	SELECT 'Clock In/Out' as TmType, f.ActivityTimestamp as TmDate, f.ClockInStartDay as TmStart, ClockOutEndDay as TmEnd, ")
      ' The outer CASE returns 0 when either end is missing, so the inner null checks never fire.
      ' Otherwise 07:30 to 16:00 gives 960 - 450 = 510, and a span crossing midnight such as 22:00
      ' to 02:00 gives 120 - 1320 = -1200.
      sb.AppendLine("		CASE WHEN (f.ClockInStartDay is null) OR (f.ClockOutEndDay is null) THEN 0 ELSE ")
      sb.AppendLine("			(CASE WHEN f.ClockOutEndDay is null THEN 0 ELSE (DATEPART(hour, f.ClockOutEndDay) * 60) + (DATEPART(minute, f.ClockOutEndDay)) END) - ")
      sb.AppendLine("			(CASE WHEN f.ClockInStartDay is null THEN 0 ELSE (DATEPART(hour, f.ClockInStartDay) * 60) + (DATEPART(minute, f.ClockInStartDay)) END) END AS TmMins, ")
      sb.AppendLine("		u.UserId, u.UInitial, ")
      sb.AppendLine("		'raldaVia_WorkForce' as RecordTable, f.Id as RecordId")
      sb.AppendLine("	FROM tblUser u JOIN raldaVia_WorkForce f ON u.UserId = f.Userid")
      ' Users without an raldaViaDevice are left out of all three branches, even when they have
      ' Lunch or Break entries.
      sb.AppendLine("	WHERE u.raldaViaDevice is not null ")
      sb.AppendLine("	")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("	")
      sb.AppendLine("	--Additional time - Lunch")
      sb.AppendLine("	SELECT 'Lunch' as TmType, f.AddTmDate as TmDate, f.AddTmStart as TmStart, f.AddTmEnd as TmEnd, ")
      sb.AppendLine("		CASE WHEN (f.AddTmStart is null) OR (f.AddTmEnd is null) THEN 0 ELSE ")
      sb.AppendLine("			(CASE WHEN f.AddTmEnd is null THEN 0 ELSE (DATEPART(hour, f.AddTmEnd) * 60) + (DATEPART(minute, f.AddTmEnd)) END) - ")
      sb.AppendLine("			(CASE WHEN f.AddTmStart is null THEN 0 ELSE (DATEPART(hour, f.AddTmStart) * 60) + (DATEPART(minute, f.AddTmStart)) END) END AS TmMins, ")
      sb.AppendLine("		u.UserId, u.UInitial, ")
      sb.AppendLine("		'tblJobAdditionalTime' as RecordTable, f.Id as RecordId")
      ' Lunch and Break rows link a user through CustomUserId, the same column that
      ' vwTimestampDetail uses for additional time.
      sb.AppendLine("	FROM tblUser u JOIN tblJobAdditionalTime f ON u.UserId = f.CustomUserId")
      ' Only the AddTmType value separates this branch from the Break branch below; the minutes
      ' formula is identical.
      sb.AppendLine("	WHERE u.raldaViaDevice is not null AND f.AddTmType = 'Lunch'")
      sb.AppendLine("	")
      sb.AppendLine("	UNION ALL")
      sb.AppendLine("	")
      sb.AppendLine("	--Additional time - Break")
      sb.AppendLine("	SELECT 'Break' as TmType, f.AddTmDate as TmDate, f.AddTmStart as TmStart, f.AddTmEnd as TmEnd, ")
      sb.AppendLine("		CASE WHEN (f.AddTmStart is null) OR (f.AddTmEnd is null) THEN 0 ELSE ")
      sb.AppendLine("			(CASE WHEN f.AddTmEnd is null THEN 0 ELSE (DATEPART(hour, f.AddTmEnd) * 60) + (DATEPART(minute, f.AddTmEnd)) END) - ")
      sb.AppendLine("			(CASE WHEN f.AddTmStart is null THEN 0 ELSE (DATEPART(hour, f.AddTmStart) * 60) + (DATEPART(minute, f.AddTmStart)) END) END AS TmMins, ")
      sb.AppendLine("		u.UserId, u.UInitial, ")
      sb.AppendLine("		'tblJobAdditionalTime' as RecordTable, f.Id as RecordId")
      sb.AppendLine("	FROM tblUser u JOIN tblJobAdditionalTime f ON u.UserId = f.CustomUserId")
      sb.AppendLine("	WHERE u.raldaViaDevice is not null AND f.AddTmType = 'Break'")
    End If
    '*****************************************************
    Return sb.ToString
  End Function

End Class
