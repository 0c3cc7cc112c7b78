''' <summary>
''' Defines the upgrade steps for the setup table. The constructor lists the procedures and triggers
''' that depend on the table, and Create_Table_Sql drops the table and returns its CREATE script.
''' The identity overrides return the statements that switch explicit SCounter inserts on and off.
''' Get_Field_List reads the source table's columns and pairs each one with either its own name or
''' an empty string. Insert_Initial_Data seeds the target with one row and then fills that row's two
''' work order notes through parameters.
''' </summary>
Public Class tblSetup
    Inherits TableBase

    ''' <summary>
    ''' Registers two stored procedures and three triggers by name as dependents of this table, each
    ''' with its remaining three arguments left as Nothing, and sets UseDefaultIfNull for the base
    ''' class to act on.
    ''' </summary>
    Public Sub New(ByRef pSource As Database, ByRef pTarget As Database)
        MyBase.New("tblSetup", pSource, pTarget)
        '
        Me.DependentProcs.Add("uspCustomerAdd", Nothing, Nothing, Nothing)
        Me.DependentProcs.Add("uspSmartFindAvailableSlots", Nothing, Nothing, Nothing)
        Me.DependentTriggers.Add("trgSetupBeldara_InsertUpdate", Nothing, Nothing, Nothing)
        Me.DependentTriggers.Add("trigger1_tblSetup_raldaVia", Nothing, Nothing, Nothing)
        Me.DependentTriggers.Add("trgSetupCCMerchId_Update", Nothing, Nothing, Nothing)
        '
        Me.UseDefaultIfNull = True
        '
    End Sub

    ''' <summary>
    ''' Drop_Object runs as soon as this function is called, so the existing table is removed before
    ''' the caller receives the returned CREATE text or runs it; calling this only to inspect the
    ''' script still drops the table.
    ''' </summary>
    Public Overrides Function Create_Table_Sql(ByVal pCheckVerision As String) As String

        Dim sql As New System.Text.StringBuilder()
        '
        Me.Drop_Object()
        '
        '
        sql.AppendLine("SET ANSI_NULLS ON;")
        sql.AppendLine("SET QUOTED_IDENTIFIER ON;")
        '
        sql.AppendLine("CREATE TABLE [dbo].[tblSetup](")
        ' IDENTITY(1,1) numbers rows from 1 upward in steps of 1, so the first row inserted into
        ' the new empty table gets SCounter 1; explicit values need the statements from
        ' Identity_Insert_On and Identity_Insert_Off.
        sql.AppendLine("    [SCounter] [int] IDENTITY(1,1) NOT NULL,")
        sql.AppendLine("    [SWorkstations] [int] NOT NULL CONSTRAINT [DF_tblSetup_SWorkstations] DEFAULT ((0)),")
        sql.AppendLine("    [SLicenseExpires] [datetime] NULL,")
        sql.AppendLine("    [SLicenseDemo] [int] NOT NULL CONSTRAINT [DF_tblSetup_SLicenseDemo] DEFAULT ((0)),")
        sql.AppendLine("    [SQBUSorCA] [nvarchar](2) NULL,")
        sql.AppendLine("    [SAutomatedTaxEnabled] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_SAutomatedTaxEnabled] DEFAULT (0),")
        sql.AppendLine("    [SAutomatedTaxItemGet] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_SAutomatedTaxItemGet] DEFAULT (0),")
        sql.AppendLine("    [SCompany] [nvarchar](255) NULL,")
        sql.AppendLine("    [SAddress1] [nvarchar](50) NULL,")
        sql.AppendLine("    [SAddress2] [nvarchar](50) NULL,")
        sql.AppendLine("    [SCity] [nvarchar](50) NULL,")
        sql.AppendLine("    [SState] [nvarchar](50) NULL,")
        sql.AppendLine("    [SZip] [nvarchar](50) NULL,")
        sql.AppendLine("    [SPhone1] [nvarchar](50) NULL,")
        sql.AppendLine("    [SPhone2] [nvarchar](50) NULL,")
        sql.AppendLine("    [SEMail] [nvarchar](50) NULL,")
        sql.AppendLine("    [SWebSite] [nvarchar](50) NULL,")
        ' varbinary(max) is a large-value type, like the nvarchar(max) columns below, and its data
        ' is placed by the TEXTIMAGE_ON clause at the end of the statement.
        sql.AppendLine("    [SLogo] [varbinary](max) NULL,")
        ' decimal(18, 15) leaves 3 digits before the point and 15 after it, so values run up to
        ' ±999.999999999999999; -122.5 fits, but any value with 4 integer digits is rejected.
        sql.AppendLine("    SLatitude decimal(18, 15) NOT NULL CONSTRAINT DF_tblSetup_SLatitude DEFAULT (0),")
        sql.AppendLine("    SLongitude decimal(18, 15) NOT NULL CONSTRAINT DF_tblSetup_SLongitude DEFAULT (0),")
        sql.AppendLine("    [SPrintInfo] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_SPrintInfo] DEFAULT ((-1)),")
        sql.AppendLine("    [DCClass] [nvarchar](50) NULL,")
        sql.AppendLine("    [DCTypeRef] [nvarchar](50) NULL,")
        sql.AppendLine("    [DCTermsRef] [nvarchar](50) NULL,")
        sql.AppendLine("    [DCSalesRepRef] [nvarchar](50) NULL,")
        sql.AppendLine("    [DCSalesTaxCodeRef] [nvarchar](50) NULL,")
        sql.AppendLine("    [DCItemSalesTaxRef] [nvarchar](50) NULL,")
        sql.AppendLine("    [DCJobTypeRef] [nvarchar](50) NULL,")
        ' These scheduling columns are smallint, so every value stored in them, defaults included,
        ' must stay within -32768 to 32767.
        sql.AppendLine("    [DCJobStatus] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DCJobStatus] DEFAULT ((1)),")
        sql.AppendLine("    [DSchedStart] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DSchedStart] DEFAULT ((480)),")
        sql.AppendLine("    [DSchedDuration] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DSchedDuration] DEFAULT ((30)),")
        sql.AppendLine("    [DSchedBegin] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DSchedBegin] DEFAULT ((480)),")
        sql.AppendLine("    [DSchedEnd] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DSchedEnd] DEFAULT ((1080)),")
        sql.AppendLine("    [DSchedPrimeBegin] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DSchedPrimeBegin] DEFAULT ((480)),")
        sql.AppendLine("    [DSchedPrimeEnd] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DSchedPrimeEnd] DEFAULT ((1020)),")
        ' A DEFAULT on a nullable column applies only when an insert leaves the column out; an
        ' insert that passes NULL explicitly still stores NULL, and the same holds for WOHeader,
        ' JobNaming and ESTHeader.
        sql.AppendLine("    [DSchedView] [nvarchar](50) NULL CONSTRAINT [DF_tblSetup_DSchedView] DEFAULT 'Work Week',")
        sql.AppendLine("    [DSchedTimeUnits] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DSchedTimeUnits] DEFAULT ((2)),")
        sql.AppendLine("    [DSchedSmartPane] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_DSchedSmartPane] DEFAULT ((-1)),")
        sql.AppendLine("    [WOHeader] [nvarchar](50) NULL CONSTRAINT [DF_tblSetup_WOHeader] DEFAULT 'Work Order',")
        sql.AppendLine("    [WONote1] [nvarchar](max) NULL,")
        sql.AppendLine("    [WONote2] [nvarchar](max) NULL,")
        sql.AppendLine("    [WOType] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOType] DEFAULT ((1)),")
        sql.AppendLine("    [WOEquipment] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOEquipment] DEFAULT ((0)),")
        sql.AppendLine("    [WOAdds] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOAdds] DEFAULT ((-1)),")
        sql.AppendLine("    [WOCover] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOCover] DEFAULT ((-1)),")
        sql.AppendLine("    [WOPrice] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOPrice] DEFAULT ((-1)),")
        sql.AppendLine("    [WOBalance] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOBalance] DEFAULT ((-1)),")
        sql.AppendLine("    [WOCUDF] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOCUDF] DEFAULT ((-1)),")
        sql.AppendLine("    [WOJUDF] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOJUDF] DEFAULT ((-1)),")
        sql.AppendLine("    [WOIPM] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOIPM] DEFAULT ((0)),")
        sql.AppendLine("    [WOGenInvoice] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOGenInvoice] DEFAULT ((0)),")
        sql.AppendLine("    [WOSummaryNotes] [nvarchar](max) NULL,")
        sql.AppendLine("    [QBCheck] [nvarchar](3) NULL,")
        sql.AppendLine("    [JobNaming] [nvarchar](50) NULL CONSTRAINT [DF_tblSetup_JobNaming] DEFAULT 'Customer Name - Date',")
        sql.AppendLine("    [NextJobNum] [int] NOT NULL CONSTRAINT [DF_tblSetup_NextJobNum] DEFAULT ((0)),")
        sql.AppendLine("    [WOLineQtyAndPrice] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOLineQtyAndPrice] DEFAULT ((0)),")
        sql.AppendLine("    [DCJobBillType] [int] NOT NULL CONSTRAINT [DF_tblSetup_DCJobBillType] DEFAULT ((0)),")
        sql.AppendLine("    [ESTHeader] [nvarchar](50) NULL CONSTRAINT [DF_tblSetup_ESTHeader] DEFAULT 'Estimate',")
        sql.AppendLine("    [ESTNote1] [nvarchar](max) NULL,")
        sql.AppendLine("    [ESTNote2] [nvarchar](max) NULL,")
        sql.AppendLine("    [ESTType] [int] NOT NULL CONSTRAINT [DF_tblSetup_ESTType] DEFAULT ((1)),")
        sql.AppendLine("    [ESTLineQtyAndPrice] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_ESTLineQtyAndPrice] DEFAULT ((-1)),")
        sql.AppendLine("    [ESTCUDF] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_ESTCUDF] DEFAULT ((-1)),")
        sql.AppendLine("    [ESTJUDF] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_ESTJUDF] DEFAULT ((-1)),")
        sql.AppendLine("    [SQBOrganization] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_SQBOrganization] DEFAULT ((2)),")
        sql.AppendLine("    [SWebInterface] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_SWebInterface] DEFAULT ((0)),")
        sql.AppendLine("    [DSchedRefreshRate] [int] NOT NULL CONSTRAINT [DF_tblSetup_DSchedRefreshRate] DEFAULT ((0)),")
        sql.AppendLine("    [WOInActivateOnPost] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WOInActivateOnPost] DEFAULT ((-1)),")
        sql.AppendLine("    [WODisplayOnPost] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_WODisplayOnPost] DEFAULT ((0)),")
        sql.AppendLine("    [PostToQB] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_PostToQB] DEFAULT ((-1)),")
        sql.AppendLine("    [ToBePrinted] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_ToBePrinted] DEFAULT ((-1)),")
        sql.AppendLine("    [ToBePrintedBatch] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_ToBePrintedBatch] DEFAULT ((-1)),")
        sql.AppendLine("    [ImagesDir] [nvarchar](255) NULL,")
        sql.AppendLine("    [SysAnnouncement] [nvarchar](max) NULL,")
        sql.AppendLine("    [QBNonTaxableCodeDefault] [nvarchar](3) NULL,")
        sql.AppendLine("    QBOSendCustomerMemo smallint not null CONSTRAINT DF_tblSetup_QBOSendCustomerMemo DEFAULT ((0)),")
        sql.AppendLine("    [RALDAVIADisplayCustomerNotes] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIADisplayCustomerNotes] DEFAULT ((0)),")
        sql.AppendLine("    [RALDAVIAEnableStandardWO] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAEnableStandardWO] DEFAULT ((-1)),")
        sql.AppendLine("    [RALDAVIAEnableCustomWO] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAEnableCustomWO] DEFAULT ((0)),")
        sql.AppendLine("    [IFLEETWOTemplate] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_IFLEETWOTemplate] DEFAULT ((2)),")
        sql.AppendLine("    [IFLEETESTTemplate] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_IFLEETESTTemplate] DEFAULT ((2)),")
        sql.AppendLine("    [RALDAVIADisplayOneJob] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIADisplayOneJob] DEFAULT ((0)),")
        sql.AppendLine("    [RALDAVIAEditNotes] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAEditNotes] DEFAULT ((0)),")
        sql.AppendLine("    [RALDAVIAHideBillAddr] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAHideBillAddr] DEFAULT ((0)),")
        sql.AppendLine("    RALDAVIAEnablePO smallint NOT NULL CONSTRAINT DF_tblSetup_RALDAVIAEnablePO DEFAULT ((0)),")
        sql.AppendLine("    [RALDAVIAHideCost] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAHideCost] DEFAULT ((0)),")
        sql.AppendLine("    [RALDAVIAHideCostEst] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAHideCostEst] DEFAULT ((0)),")
        sql.AppendLine("    [RALDAVIACustomerNotifications] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIACustomerNotifications] DEFAULT ((0)),")
        sql.AppendLine("    [RALDAVIACustomerNotificationsTemplate] [nvarchar](max) NULL,")
        sql.AppendLine("    [RALDAVIAJobCompleteEmailTemplate] [nvarchar](max) NULL,")
        sql.AppendLine("    [RALDAVIAJobCompleteEmailMsgFrom] [nvarchar](255) NULL,")
        sql.AppendLine("    [RALDAVIAJobCompleteEmailMsgSubject] [nvarchar](max) NULL,")
        sql.AppendLine("    [RALDAVIAEstimateCompleteEmailTemplate] [nvarchar](max) NULL,")
        sql.AppendLine("    [RALDAVIAEstimateCompleteEmailMsgFrom] [nvarchar](255) NULL,")
        sql.AppendLine("    [RALDAVIAEstimateCompleteEmailMsgSubject] [nvarchar](max) NULL,")
        sql.AppendLine("    [QBAdvancedInventory] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_QBAdvancedInventory] DEFAULT ((0)),")
        sql.AppendLine("    [QBEnhacedInventoryReceiving] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_QBEnhacedInventoryReceiving] DEFAULT ((0)),")
        sql.AppendLine("    [QBAdvancedInventoryBinsEnabled] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_QBAdvancedInventoryBinsEnabled] DEFAULT ((0)),")
        sql.AppendLine("    BillAddressMapping smallint NOT NULL CONSTRAINT DF_tblSetup_BillAddressMapping DEFAULT ((0)),")
        sql.AppendLine("    [EnableCost] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_EnableCost] DEFAULT ((-1)),")
        sql.AppendLine("    RALDAVIARequireSerialNumber smallint NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIARequireSerialNumber] DEFAULT ((0)),")
        sql.AppendLine("    RALDAVIARequireModelNumber smallint NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIARequireModelNumber] DEFAULT ((0)),")
        sql.AppendLine("    NewsUrl nvarchar(4000) NULL,")
        sql.AppendLine("    NewsUrlCheckDate datetime NULL,")
        sql.AppendLine("    ColorScheme smallint NOT NULL CONSTRAINT DF_tblSetup_ColorScheme DEFAULT ((4)),")
        '
        sql.AppendLine("    CCMerchId nvarchar(12) NULL,")
        sql.AppendLine("    CCUserName nvarchar(255) NULL,")
        sql.AppendLine("    CCPassword nvarchar(255) NULL,")
        sql.AppendLine("    CCUrl nvarchar(255) NULL,")
        '
        sql.AppendLine("    EnableHPP [smallint] NOT NULL CONSTRAINT [DF_tblSetup_EnableHPP] DEFAULT ((0)),")
        sql.AppendLine("    HPPUrl nvarchar(255) NULL,")
        sql.AppendLine("    HPPButtonColor int NOT NULL CONSTRAINT DF_tblSetup_HPPButtonColor DEFAULT ((16711680)),")
        sql.AppendLine("    RALDAVIAEnableEstimateHPP [smallint] NOT NULL CONSTRAINT [DF_tblSetup_RALDAVIAEnableEstimateHPP] DEFAULT ((0)),")
        sql.AppendLine("    ESTAmtToCollectPercent float not null constraint DF_tblSetup_ESTAmtToCollectPercent default (1),")
        sql.AppendLine("    ESTEmpPricing smallint NOT NULL CONSTRAINT DF_tblSetup_ESTEmpPricing DEFAULT ((0)),")
        sql.AppendLine("    ESTEmpQty smallint NOT NULL CONSTRAINT DF_tblSetup_ESTEmpQty DEFAULT ((-1)),")
        sql.AppendLine("    ESTCustPricing smallint NOT NULL CONSTRAINT DF_tblSetup_ESTCustPricing DEFAULT ((0)),")
        sql.AppendLine("    ESTCustQty smallint NOT NULL CONSTRAINT DF_tblSetup_ESTCustQty DEFAULT ((-1)),")
        sql.AppendLine("    WOEmpPricing smallint NOT NULL CONSTRAINT DF_tblSetup_WOEmpPricing DEFAULT ((0)),")
        sql.AppendLine("    WOEmpQty smallint NOT NULL CONSTRAINT DF_tblSetup_WOEmpQty DEFAULT ((-1)),")
        sql.AppendLine("    WOCustPricing smallint NOT NULL CONSTRAINT DF_tblSetup_WOCustPricing DEFAULT ((0)),")
        sql.AppendLine("    WOCustQty smallint NOT NULL CONSTRAINT DF_tblSetup_WOCustQty DEFAULT ((-1)),")
        '
        sql.AppendLine("    PmtMethodAmex nvarchar(255) NULL,")
        sql.AppendLine("    PmtMethodDiners nvarchar(255) NULL,")
        sql.AppendLine("    PmtMethodDiscover nvarchar(255) NULL,")
        sql.AppendLine("    PmtMethodECheck nvarchar(255) NULL,")
        sql.AppendLine("    PmtMethodJCB nvarchar(255) NULL,")
        sql.AppendLine("    PmtMethodMC nvarchar(255) NULL,")
        sql.AppendLine("    PmtMethodVisa nvarchar(255) NULL,")
        '
        sql.AppendLine("    GlobalTaxCalc tinyint NOT NULL CONSTRAINT DF_tblSetup_GlobalTaxCalc DEFAULT (1),")
        sql.AppendLine("    MsgCustomerInvoice nvarchar(max) null,")
        sql.AppendLine("    MsgCustomerEstimate nvarchar(max) null,")
        sql.AppendLine("    NewsUrlGuid uniqueidentifier null,")
        sql.AppendLine("    TSheetEnabled smallint not null constraint DF_tblSetup_TSheetEnabled default (0),")
        ' The server sets the row version and changes it on every update of the row, so no insert
        ' or update can give it a value.
        sql.AppendLine("    [RowVer] [timestamp] NOT NULL,")
        sql.AppendLine("    [SCustomForms] [smallint] NOT NULL CONSTRAINT [DF_tblSetup_SCustomForms] DEFAULT ((0)),")
        '
        sql.AppendLine("    CONSTRAINT [PK_tblSetup] PRIMARY KEY CLUSTERED ([SCounter] ASC)) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];")
        '
        Return (sql.ToString)

    End Function
    ''' <summary>
    ''' Returns the statement that lets explicit values go into the SCounter identity column, but
    ''' does not run it. SQL Server allows only one table per session to have this setting on, so
    ''' the matching off statement must run before another table's is switched on.
    ''' </summary>
    Protected Overrides Function Identity_Insert_On() As String
        Dim sql As String

        sql = "set IDENTITY_INSERT [" & Me.TableName & "] on;"
        '
        Return (sql)
        '
    End Function

    ''' <summary>
    ''' Returns the statement that restores automatic SCounter numbering; it has to run in the same
    ''' session as the on statement to undo it.
    ''' </summary>
    Protected Overrides Function Identity_Insert_Off() As String
        Dim sql As String
        '
        sql = "set IDENTITY_INSERT [" & Me.TableName & "] off;"
        '
        Return (sql)
        '
    End Function
    ''' <summary>
    ''' Builds a Hashtable keyed by column name from the source table's current schema. Each value
    ''' is a TxField whose second argument is empty for columns starting with PUDF, CUDF, JUDF or
    ''' Req and for SGUID, and is the column's own name for every other column.
    ''' </summary>
    Protected Overrides Function Get_Field_List() As Hashtable
        Dim retVal As New Hashtable()

        Dim sql As String

        ' The condition 1 = 2 is never true, so the query returns no rows but still carries every
        ' column of the table, which lets the schema be read without moving any data.
        sql = "select top 1 * from [" & Me.TableName & "] where 1 = 2"

        '
        Using table As DataTable = m_Source.Execute_DataTable(sql)

            ' A DataTable's column names are unique, so Hashtable.Add, which throws on a repeated
            ' key, does not meet a duplicate here.
            For Each col As DataColumn In table.Columns
                ' Left takes the first four characters, or the whole name if it is shorter; for
                ' example, CUDF3 gives CUDF and matches, while WOCUDF gives WOCU and falls through
                ' to the checks below.
                Select Case Microsoft.VisualBasic.Left(col.ColumnName, 4)
                    Case "PUDF", "CUDF", "JUDF"
                        retVal.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))
                    Case Else
                        ' StartsWith with a plain string argument compares with case sensitivity,
                        ' so a column that starts with a lowercase req keeps its own name.
                        If col.ColumnName.StartsWith("Req") Then
                            retVal.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))
                        ElseIf col.ColumnName = "SGUID" Then
                            ' SGUID has to match the whole name; a column such as SGUID2 keeps its
                            ' own name.
                            retVal.Add(col.ColumnName, New TxField(col.ColumnName, String.Empty))
                        Else
                            ' For example, SCompany becomes TxField("SCompany", "SCompany").
                            retVal.Add(col.ColumnName, New TxField(col.ColumnName, col.ColumnName))
                        End If
                End Select

            Next col

        End Using


        ' The Using block has disposed the DataTable by this point; only the Hashtable and the
        ' TxField objects built from the column names are returned.
        Return retVal

    End Function

    ''' <summary>
    ''' Seeds the target database with a first setup row and then writes the two default work order
    ''' notes into it. The insert has to come first, because the notes are set with an update and
    ''' not in the insert itself.
    ''' </summary>
    Public Overrides Sub Insert_Initial_Data()

        Dim sql As New System.Text.StringBuilder()

        ' Only nine columns are listed. Every other column, SCounter and RowVer included, takes
        ' its identity, row version or DEFAULT value, and the four pricing columns get 2 in place
        ' of their default 0.
        sql.AppendLine("insert into tblSetup (SWorkstations, SLicenseDemo, SCompany, QBCheck, CCUrl, ESTEmpPricing, ESTCustPricing, WOEmpPricing, WOCustPricing)")
        sql.AppendLine("values (1, -1, 'Company Name', 'No', 'https://fts.cardconnect.com', 2, 2, 2, 2)")

        ' This runs against m_Target, so the row goes into the target database, not the source.
        m_Target.Execute_Sql(sql.ToString)

        ' Each pair maps a parameter name to its value, and the names have to match the @val1 and
        ' @val2 placeholders in the update text.
        Dim paramList As New List(Of KeyValuePair(Of String, Object))
        Dim note1 As String
        Dim note2 As String

        ' Two vbCrLf in a row end the heading line and leave a blank line before the paragraph.
        note1 = "Terms for additional services:" & vbCrLf & vbCrLf
        note1 += "Service required on weekends is billed at time and a half. On-site coaching visits are billed in ¼ hour increments with a ½ hour minimum. On-site travel charges, and phone and e-mail coaching, are billed in six-minute increments."

        With paramList
            ' Passing the notes as parameters keeps their text out of the SQL string, so
            ' characters such as ¼, ½ and $ need no quoting or escaping.
            .Add(New KeyValuePair(Of String, Object)("@val1", note1))
        End With

        ' The same vbCrLf pairs separate the three paragraphs of the second note.
        note2 = "Payment is expected at time of service for discount or 15 days after receipt of invoice at Standard Rate." & vbCrLf & vbCrLf
        note2 += "Late payments are subject to 1.5% late fee per month calculated from the day of service." & vbCrLf & vbCrLf
        note2 += "Returned checks result in a $35 returned check charge."

        With paramList
            .Add(New KeyValuePair(Of String, Object)("@val2", note2))
        End With

        ' A fresh StringBuilder replaces the one that held the insert, so the update text does not
        ' carry the earlier statement.
        sql = New Text.StringBuilder()

        ' With no WHERE clause, the update writes both notes into every row of the table, so it
        ' relies on the table holding only the row inserted above.
        sql.AppendLine("update tblsetup set WONote1 = @val1, WONote2 = @val2")

        ' paramList is passed along with the text so that the placeholders receive the two note
        ' values.
        m_Target.Execute_Sql(sql.ToString, paramList)

    End Sub

End Class
