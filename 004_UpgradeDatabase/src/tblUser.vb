' Copies the user table from the source database to the target. It supplies the target's create
' script and pairs source columns with target columns. It then turns each source row into an
' insert statement. Get_Field_List reads the source schema and builds the pairs, which
' Build_Sql_For_Record walks, passing each value through Build_Sql_For_Field. The source's
' per-feature Allow columns are packed into the three Permissions integer columns, and password
' text goes through SSEncryption before it is written. Insert_Initial_Data writes a single demo
' user into the target.
Imports System.Text
Imports ObraVan.ObraVan
Imports MiroRia.SSTable
Imports ObraVan

Public Class tblUser
    Inherits TableBase

#Region "Constructor"

    ''' <summary>
    ''' Records the views, tables, stored procedures, triggers and functions that reference tblUser
    ''' in the base class's dependency lists. The name passed to MyBase.New is what TableName
    ''' returns in the insert and identity statements below.
    ''' </summary>
    Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        ' set table name in base 
        MyBase.New("tblUser", pSource, pTarget)


        DependentViews.Add("vwMarketingData")
        DependentViews.Add("vwScheduledDates")

        DependentTables.Add("tblJobCommission")
        DependentTables.Add("tblUserSettings")
        DependentTables.Add("tblToDo")
        DependentTables.Add("tblJobCustomDates")
        DependentTables.Add("tblCallDetails")
        DependentTables.Add("tblTimeTracking")

        DependentProcs.Add("uspAppendHistory")
        DependentProcs.Add("uspSmartFindAvailableSlots")
        DependentProcs.Add("uspiFleetJobsNew")
        DependentProcs.Add("uspUserGCalAuth")
        DependentProcs.Add("uspCommissionAdd")
        DependentProcs.Add("uspGCalEventsNew")
        DependentProcs.Add("uspGetFleetQueue")
        DependentProcs.Add("uspGetScheduler")
        DependentProcs.Add("uspGetUserAttachments")
        DependentProcs.Add("uspGetUserDatabase")
        DependentProcs.Add("uspSchedEmployee")
        DependentProcs.Add("uspUpdateWorkForce")

        DependentViews.Add("vwCustomerUser")
        DependentViews.Add("vwiFleet_WorkForceDetail")
        DependentViews.Add("vwiFleetWorforce")
        DependentViews.Add("vwMobileWorkForceJobSummary")
        DependentViews.Add("vwReportScheduleAdditionalDates")
        DependentViews.Add("vwReportScheduleAdditionalEmployees")
        DependentViews.Add("vwtmpCustomWorkOrderJobAssigns")
        DependentViews.Add("vwtmpCustomWorkOrders")
        DependentViews.Add("vwtmpPrintWorkOrder")
        DependentViews.Add("vwUserMapAddress")
        DependentViews.Add("vwWorkForceLocation")

        DependentTriggers.Add("trgEmployeeList_raldaVia")
        DependentTriggers.Add("trgUserSchedule_Update")

        DependentFunctions.Add("fnGetUser")


    End Sub

#End Region

#Region "Public Methods"

    Public Overrides Function Create_Table_Sql(pCheckVerision As String) As String

        Dim sb As New StringBuilder

        ' drop the table
        Drop_Object()

        ' Drop_Object above runs at once and is not part of the returned text, so the script holds
        ' only the session settings, the create statement and the index.
        sb.AppendLine("SET ANSI_NULLS ON;")
        sb.AppendLine("SET QUOTED_IDENTIFIER ON;")

        sb.AppendLine("CREATE TABLE [dbo].[tblUser](")
        ' UserId is an identity column; copied rows keep their source numbers only because
        ' Build_Sql_For_Record wraps SQL Server inserts in IDENTITY_INSERT on and off.
        sb.AppendLine("    [UserId] [int] IDENTITY(1,1) NOT NULL,")
        ' UInitial defaults to an empty string but is covered by the unique index at the end, so
        ' two rows with the same initials, or two left empty, make the second insert fail.
        sb.AppendLine("    [UInitial] [nvarchar](255) NOT NULL CONSTRAINT [DF_tblUser_UInitial] DEFAULT (''),")
        sb.AppendLine("    [UIsActive] [smallint] NOT NULL CONSTRAINT [DF_tblUser_UIsActive] DEFAULT ((0)),")
        sb.AppendLine("    [UFullName] [nvarchar](255) NULL,")
        sb.AppendLine("    [UDepartment] [nvarchar](50) NULL,")
        sb.AppendLine("    [ULocation] [nvarchar](50) NULL,")
        ' note this string will be encrypted
        sb.AppendLine("    [UPassword] [nvarchar](255) NULL,")
        sb.AppendLine("    [USMSAddress] [nvarchar](50) NULL,")
        sb.AppendLine("    [USMSNumber] [nvarchar](50) NULL,")
        sb.AppendLine("    [UNotes] [nvarchar](max) NULL,")
        sb.AppendLine("    [UCompany] [nvarchar](50) NULL,")
        sb.AppendLine("    [USalutation] [nvarchar](50) NULL,")
        sb.AppendLine("    [UFirst] [nvarchar](50) NULL,")
        sb.AppendLine("    [UMiddle] [nvarchar](50) NULL,")
        sb.AppendLine("    [ULast] [nvarchar](50) NULL,")
        sb.AppendLine("    [UAddress1] [nvarchar](50) NULL,")
        sb.AppendLine("    [UAddress2] [nvarchar](50) NULL,")
        sb.AppendLine("    [UAddress3] [nvarchar](50) NULL,")
        sb.AppendLine("    [UCity] [nvarchar](50) NULL,")
        sb.AppendLine("    [UState] [nvarchar](50) NULL,")
        sb.AppendLine("    [UPostal] [nvarchar](50) NULL,")
        ' decimal(18, 15) keeps 3 digits before the point and 15 after, so values up to
        ' 999.999999999999999 fit, which covers any latitude or longitude in degrees.
        sb.AppendLine("    ULatitude decimal(18, 15) NOT NULL CONSTRAINT DF_tblUser_ULatitude DEFAULT (0),")
        sb.AppendLine("    ULongitude decimal(18, 15) NOT NULL CONSTRAINT DF_tblUser_ULongitude DEFAULT (0),")
        sb.AppendLine("    [UContact] [nvarchar](50) NULL,")
        sb.AppendLine("    [UPhone] [nvarchar](50) NULL,")
        sb.AppendLine("    [UFax] [nvarchar](50) NULL,")
        sb.AppendLine("    [UAltPhone] [nvarchar](50) NULL,")
        sb.AppendLine("    [UAltContact] [nvarchar](50) NULL,")
        sb.AppendLine("    [UEMail] [nvarchar](255) NULL,")
        sb.AppendLine("    [GCalEMail] [nvarchar](255) NULL,")
        sb.AppendLine("    [RefreshToken] [nvarchar](512) NULL,")
        sb.AppendLine("    [CalendarId] [nvarchar](512) NULL,")
        sb.AppendLine("    [CalendarName] [nvarchar](1024) NULL,")
        sb.AppendLine("    [RefreshTokenDate] [datetime] NULL,")
        sb.AppendLine("    [UDeleted] [smallint] NOT NULL CONSTRAINT [DF_tblUser_UDeleted] DEFAULT ((0)),")
        sb.AppendLine("    [UIsVendor] [smallint] NOT NULL CONSTRAINT [DF_tblUser_UIsVendor] DEFAULT ((0)),")
        ' decimal(9, 7) leaves two digits before the point: 12.5 fits, while 100 overflows and
        ' fails the insert.
        sb.AppendLine("    [SalesComm] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblUser_SalesComm] DEFAULT ((0)),")
        sb.AppendLine("    [ProductionComm] [decimal](9, 7) NOT NULL CONSTRAINT [DF_tblUser_ProductionComm] DEFAULT ((0)),")
        sb.AppendLine("    [CurrDispositionTime] [datetime] NULL,")
        sb.AppendLine("    [CurrDispositionStatus] [nvarchar](50) NULL,")
        sb.AppendLine("    [CurrDispositionDesc] [nvarchar](50) NULL,")
        sb.AppendLine("    [CurrDispositionCListID] [nvarchar](50) NULL,")
        sb.AppendLine("    [QBEmployee] [nvarchar](50) NULL,")
        sb.AppendLine("    [QBInventorySite] [nvarchar](50) NULL,")
        sb.AppendLine("    [QBInventoryBin] [nvarchar](50) NULL,")
        ' These three columns are not copied from source columns; Build_Sql_For_Record computes
        ' them from the source's Allow flags and appends them to every insert.
        sb.AppendLine("    [Permissions01] [int] NOT NULL CONSTRAINT [DF_tblUser_Permissions01] DEFAULT ((0)),")
        sb.AppendLine("    [Permissions02] [int] NOT NULL CONSTRAINT [DF_tblUser_Permissions02] DEFAULT ((0)),")
        sb.AppendLine("    [Permissions03] [int] NOT NULL CONSTRAINT [DF_tblUser_Permissions03] DEFAULT ((0)),")
        sb.AppendLine("    [raldaViaDevice] [uniqueidentifier] NULL,")
        sb.AppendLine("    [UDefaultStartDirections] [smallint] NOT NULL CONSTRAINT [DF_tblUser_UDefaultStartDirections] DEFAULT ((0)),")
        sb.AppendLine("    UDefaultEndDirections smallint NOT NULL CONSTRAINT DF_tblUser_UDefaultEndDirections DEFAULT (0),")
        sb.AppendLine("    DisplayPopupNotifications smallint NOT NULL CONSTRAINT DF_tblUser_DisplayPopupNotifications DEFAULT (0),")
        sb.AppendLine("    PromptToClockInOut smallint NOT NULL CONSTRAINT DF_tblUser_PromptToClockInOut DEFAULT (0),")
        sb.AppendLine("    [ProductionPayrollItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [TravelPayrollItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [OtherPayrollItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [ProductionServiceItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [TravelServiceItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [OtherServiceItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [PostLunch] [smallint] NOT NULL CONSTRAINT [DF_tblUser_PostLunch] DEFAULT ((0)),")
        sb.AppendLine("    [LunchPayrollItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [LunchClass] [nvarchar](255) NULL,")
        sb.AppendLine("    [PostBreak] [smallint] NOT NULL CONSTRAINT [DF_tblUser_PostBreak] DEFAULT ((0)),")
        sb.AppendLine("    [BreakPayrollItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [BreakClass] [nvarchar](255) NULL,")
        sb.AppendLine("    [UnaccountedClass] [nvarchar](255) NULL,")
        sb.AppendLine("    [Exempt] [smallint] NOT NULL CONSTRAINT [DF_tblUser_Exempt] DEFAULT ((0)),")
        sb.AppendLine("    [OvertimePayrollItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [DoubleTimePayrollItem] [nvarchar](255) NULL,")
        sb.AppendLine("    [RoutesavvyEnabled] [smallint] NOT NULL CONSTRAINT [DF_tblUser_RoutesavvyEnabled] DEFAULT ((0)),")
        sb.AppendLine("    [RoutesavvyAuthDate] [nvarchar](255) NULL,")
        sb.AppendLine("    [RoutesavvyWS] [nvarchar](255) NULL,")
        sb.AppendLine("    [raldaViaEnabledEditEmail] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledEditEmail] DEFAULT ((0)),")
        sb.AppendLine("    [raldaViaEnabledAddCustomerNotes] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledAddCustomerNotes] DEFAULT ((0)),")
        ' This column and raldaViaEnabledFinalizeActions default to -1, which is True in VB's
        ' convention, so they are on unless a value is copied. The other raldaViaEnabled* flags
        ' default to 0.
        sb.AppendLine("    [raldaViaEnabledEditItems] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledEditItems] DEFAULT ((-1)),")
        sb.AppendLine("    [raldaViaEnabledAddCustomers] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledAddCustomers] DEFAULT ((0)),")
        sb.AppendLine("    [raldaViaEnabledAddLocations] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledAddLocations] DEFAULT ((0)),")
        sb.AppendLine("    [raldaViaEnabledAddJobs] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledAddJobs] DEFAULT ((0)),")
        sb.AppendLine("    [raldaViaEnabledAddProspects] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledAddProspects] DEFAULT ((0)),")
        sb.AppendLine("    [raldaViaEnabledAddProspectLocations] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledAddProspectLocations] DEFAULT ((0)),")
        sb.AppendLine("    [raldaViaEnabledAddProspectJobs] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledAddProspectJobs] DEFAULT ((0)),")
        sb.AppendLine("    [raldaViaEnabledFinalizeActions] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledFinalizeActions] DEFAULT ((-1)),")
        sb.AppendLine("    [raldaViaEnabledPhoneCallsReminders] [smallint] NOT NULL CONSTRAINT [DF_tblUser_raldaViaEnabledPhoneCallsReminders] DEFAULT ((0)),")
        sb.AppendLine("    NewsUrlGuid uniqueidentifier null,")
        sb.AppendLine("    QBListId nvarchar(50) null,")
        sb.AppendLine("    TSheetId int null,")
        sb.AppendLine("    TSheetDate datetime null,")
        ' A timestamp column is filled by SQL Server on each write and cannot be given an explicit
        ' value in an insert.
        sb.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sb.AppendLine("    CONSTRAINT [PK_tblUser] PRIMARY KEY CLUSTERED ([UserId] Asc)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")

        sb.AppendLine("CREATE UNIQUE NONCLUSTERED INDEX [IX_tblUser_UInitial] ON [dbo].[tblUser] ([UInitial] Asc) ON [PRIMARY];")

        Return sb.ToString

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' SQL Server allows IDENTITY_INSERT on for only one table per session at a time, which is why
    ''' each insert also turns it off again with the method below.
    ''' </summary>
    Protected Overrides Function Identity_Insert_On() As String

        Return "set IDENTITY_INSERT [" & Me.TableName & "] on;"

    End Function

    Protected Overrides Function Identity_Insert_Off() As String

        Return "set IDENTITY_INSERT [" & Me.TableName & "] off;"

    End Function

    ''' <summary>
    ''' Chooses the value to write for one field and hands it to the base only when it is not
    ''' DBNull. Null source values and empty passwords are therefore left out of the insert
    ''' entirely, and the target column takes its default or NULL.
    ''' </summary>
    Protected Overrides Sub Build_Sql_For_Field(ByRef pTxFld As TxField, pSourceValue As Object)
        ' set the value to insert
        Dim oFldValue As Object = System.DBNull.Value
        ' if the target field is UPassword then encrypt the value for the database
        Select Case pTxFld.TargetFieldName
            Case "UPassword"
                ' A null or empty password is not encrypted; oFldValue stays DBNull, so the column
                ' is skipped and UPassword ends up NULL in the target.
                If Not IsDBNull(pSourceValue) AndAlso pSourceValue.ToString.Length <> 0 Then
                    ' save unecrypted value 
                    oFldValue = pSourceValue
                    ' encrypt value when saving to target
                    oFldValue = (New SSEncryption).Encrypt(pSourceValue.ToString)
                End If
            Case Else
                oFldValue = pSourceValue
        End Select

        ' build sql if value is not db null
        If Not IsDBNull(oFldValue) Then
            MyBase.Build_Sql_For_Field(pTxFld, oFldValue)
        End If
    End Sub

    ''' <summary>
    ''' Builds one insert statement for a source row. Only fields with both a source and a target
    ''' name are copied. The Allow columns, which Get_Field_List paired with an empty target, are
    ''' read by name below and packed into the permission integers instead.
    ''' </summary>
    Protected Overrides Function Build_Sql_For_Record(ByRef pDr As DataRow) As String

        For Each fld As TxField In m_Fields.Values
            If fld.TargetFieldName.Length > 0 AndAlso fld.SourceFieldName.Length > 0 Then
                ' A null cell's type is DBNull, not DateTime, so null dates take the Else branch
                ' and are dropped by Build_Sql_For_Field; only real dates reach the range check.
                If pDr(fld.SourceFieldName).GetType().Name.ToLower() = "datetime" Then
                    If Not IsDBNull(pDr(fld.SourceFieldName)) Then
                        Dim d As Date = CDate(pDr(fld.SourceFieldName))

                        ' Both bounds are strict and follow the datetime range of SQL Server. A
                        ' date of 1/1/1753, DateTime.MinValue or 12/31/9999 is left out, so the
                        ' column takes its default instead of failing the insert.
                        If d > DateSerial(1753, 1, 1) AndAlso d < DateSerial(9999, 12, 31) Then
                            Build_Sql_For_Field(fld, d)
                        End If
                    End If
                Else
                    Build_Sql_For_Field(fld, pDr(fld.SourceFieldName))
                End If
            End If
        Next

        ' The lookups below index the row by column name, so the source row must carry every one
        ' of these columns or the DataRow indexer throws. A DBNull flag counts as off through
        ' ToBool.
        Dim iper As New UserPermissions
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.Login) = ToBool(pDr("GAllowLogin"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.Backup) = ToBool(pDr("GAllowBackup"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.Setup) = ToBool(pDr("SAllowSetup"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.CustomerAdd) = ToBool(pDr("CAllowAdd"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.CustomerEdit) = ToBool(pDr("CAllowEdit"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.CustomerDelete) = ToBool(pDr("CAllowDelete"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.JobAdd) = ToBool(pDr("JAllowAdd"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.JobEdit) = ToBool(pDr("JAllowEdit"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.JobDelete) = ToBool(pDr("JAllowDelete"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.PrintWO) = ToBool(pDr("OAllowPrintWO"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.RecordWO) = ToBool(pDr("OAllowRecordWO"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.OwnersMgtDashboard) = ToBool(pDr("OAllowOMD"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.MktgAdd) = ToBool(pDr("MAllowAdd"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.MktgEdit) = ToBool(pDr("MAllowEdit"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.MktgDelete) = ToBool(pDr("MAllowDelete"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.UserAdd) = ToBool(pDr("UAllowAdd"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.UserEdit) = ToBool(pDr("UAllowEdit"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.UserDelete) = ToBool(pDr("UAllowDelete"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.AssetAdd) = ToBool(pDr("AAllowAdd"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.AssetEdit) = ToBool(pDr("AAllowEdit"))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.AssetDelete) = ToBool(pDr("AAllowDelete"))

        iper.HasPermission02(IUserPermissions.PERMISSION02_NAME.CorrespondenceAdd) = ToBool(pDr("CorrAllowAdd"))
        iper.HasPermission02(IUserPermissions.PERMISSION02_NAME.CorrespondenceEdit) = ToBool(pDr("CorrAllowEdit"))
        iper.HasPermission02(IUserPermissions.PERMISSION02_NAME.CorrespondenceDelete) = ToBool(pDr("CorrAllowDelete"))
        iper.HasPermission02(IUserPermissions.PERMISSION02_NAME.AllowBalance) = ToBool(pDr("OAllowBalance"))
        iper.HasPermission02(IUserPermissions.PERMISSION02_NAME.CustomerInfoSync) = ToBool(pDr("GAllowCustomerInfoSync"))
        iper.HasPermission02(IUserPermissions.PERMISSION02_NAME.AllowCommission) = ToBool(pDr("GAllowCommission"))

        ' These two are derived rather than read. They must follow the JobAdd and JobEdit
        ' assignments above, or they would see the unset values. For example, JobAdd on and
        ' JobEdit off gives SchedulerView (viewing the customer) on and SchedulerEdit (viewing the
        ' job) off.
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.SchedulerView) = (iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.JobAdd) Or iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.JobEdit))
        iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.SchedulerEdit) = iper.HasPermission01(IUserPermissions.PERMISSION01_NAME.JobEdit)

        Dim sql As String

        ' m_FieldList and m_ValueList are filled by the base's Build_Sql_For_Field calls above.
        ' The three permission columns and their integer values are appended to the ends of the
        ' two lists.
        sql = "insert into [" & Me.TableName & "] (" & m_FieldList & ", Permissions01, Permissions02, Permissions03) " & vbCrLf &
              "values (" & m_ValueList & "," & iper.Permissions01 & "," & iper.Permissions02 & "," & iper.Permissions03 & ");"

        ' On SQL Server the insert is wrapped so the source's UserId can be written into the
        ' identity column, and all three statements are returned as one string.
        If Me.m_Target.IsSqlServer Then
            ' sql server - can identity insert
            sql = Identity_Insert_On() & vbCrLf & sql & vbCrLf & Identity_Insert_Off()
        End If

        Return sql

    End Function

    ''' <summary>
    ''' Reads the source table's columns without fetching any rows, since 1 = 2 is never true, and
    ''' pairs each column with a target column name. A pair whose target is empty is skipped by
    ''' Build_Sql_For_Record.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable

        Dim hash As New Hashtable
        Dim sql As String
        Dim fieldName As String

        sql = "select top 1 * from [" & TableName & "] where 1 = 2"

        Using dt As DataTable = m_Source.Execute_DataTable(sql)

            For Each dc As DataColumn In dt.Columns

                fieldName = dc.ColumnName
                ' Select Case True takes the first case whose test is true, so UCounter is matched
                ' before the Allow test. The Allow test is a case-sensitive substring match, so
                ' any column whose name contains Allow, such as GAllowLogin or CorrAllowAdd, gets
                ' no target.
                Select Case True

                    Case Is = fieldName = "UCounter"
                        hash.Add(fieldName, New TxField(fieldName, "UserId"))
                    Case Is = fieldName.Contains("Allow")
                        hash.Add(fieldName, New TxField(fieldName, String.Empty))
                    Case Is = fieldName = "UDefaultStartDirections"
                        hash.Add(fieldName, New TxField(fieldName, String.Empty))
                    Case Is = fieldName = "QBRDS"
                        hash.Add(fieldName, New TxField(fieldName, String.Empty))
                    Case Else
                        ' Every other column keeps its own name in the target. Hashtable.Add
                        ' throws on a repeated key, which a DataTable's column collection cannot
                        ' contain.
                        hash.Add(dc.ColumnName, New TxField(dc.ColumnName, dc.ColumnName))
                End Select

            Next
        End Using

        Return hash

    End Function

    ''' <summary>
    ''' Turns a flag cell into a Boolean. DBNull gives False, and other values go through CType: 0
    ''' gives False, any other number such as -1 gives True, and a value that cannot convert throws.
    ''' </summary>
    Private Function ToBool(pValue As Object) As Boolean

        If IsDBNull(pValue) Then
            Return False
        Else
            Return CType(pValue, Boolean)
        End If

    End Function

#End Region

#Region "Base Overrides"

    ''' <summary>
    ''' Seeds the target with a single active demo account, with UIsActive set to -1. The encrypted
    ''' password sits inside a string literal, so any single quote in it is doubled to keep the
    ''' statement valid. The three permission integers are written as fixed values rather than built
    ''' through UserPermissions.
    ''' </summary>
    Public Overrides Sub Insert_Initial_Data()
        Dim sql As New System.Text.StringBuilder
        Dim s As New SSEncryption
        sql.AppendLine("insert into tblUser (UInitial, UIsActive, UFullName, UDepartment, ULocation, UPassword, Permissions01, Permissions02, Permissions03)")
        sql.AppendLine("values ('DEMO', -1, 'Demo User', 'Administrative', 'Columbus, OH', '" & s.Encrypt("demo").Replace("'", "''") & "', 1912602623, 2147483647, 2147483647)")
        m_Target.Execute_Sql(sql.ToString)
    End Sub

#End Region

End Class
