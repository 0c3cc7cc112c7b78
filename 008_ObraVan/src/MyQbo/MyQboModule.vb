' Keeps the shared QuickBooks Online state and helpers: whether the database is set up for the
' online edition, the company preferences and feature checks copied into setup tables,
' user-setting switches for production, logging and the web service address, and the conversion of
' SDK errors into short messages. Every QboDataService or QboQueryService call builds a fresh
' ServiceContext through QboServiceContext, so the logging switch and log folder in force at that
' moment apply to it. GetPreferences and the Check routines take an open Database and a
' DataService from the caller, then record their results in module fields and in dbo.tblSetup2.
' One lock guards the logging switch and its 30-minute shut-off timer.
Imports MiroRia.Data
Imports Intuit.Ipp.DataService
Imports Intuit.Ipp.OAuth2PlatformClient
Imports Intuit.Ipp.Security

Namespace MyQbo

    Public Module MyQboModule

        ''' <summary>
        ''' USysInfo.qb_mode 1 is QuickBooks Online, anything else the desktop edition. Read once for
        ''' each connection string the front end hands in; without one it is the desktop edition.
        ''' </summary>
        Public ReadOnly Property IsQBOnline As Boolean
            Get
                Dim cs As String = ConnectionString
                If String.IsNullOrWhiteSpace(cs) Then Return False
                ' The connection string is the cache key. Moving to another database causes one
                ' fresh read of qb_mode, and repeated calls against the same one run no query.
                If cs <> mQbModeConnectionString Then
                    Using db As Database = Get_Database()
                        mIsQBOnline = db.Execute_Scalar_Integer_Fast("select top 1 qb_mode from dbo.USysInfo;") = 1
                    End Using
                    ' The key is recorded only after the query returns, so a failed read keeps the
                    ' old key and is tried again on the next call.
                    mQbModeConnectionString = cs
                End If
                Return mIsQBOnline
            End Get
        End Property
        Private mIsQBOnline As Boolean = False
        Private mQbModeConnectionString As String = Nothing

        Public QboEmailId As String = Nothing
        Public RealmId As String = Nothing
        Public AccessToken As String = Nothing
        Public AccessTokenSecret As String = Nothing

        Public Const SandboxConsumerKey As String = "YOUR_SANDBOX_CONSUMER_KEY"
        Public Const SandboxConsumerSecret As String = "YOUR_SANDBOX_CONSUMER_SECRET"
        Public Const SandboxAppToken As String = "YOUR_SANDBOX_APP_TOKEN"

        Public Const ProductionConsumerKey As String = "YOUR_PRODUCTION_CONSUMER_KEY"
        Public Const ProductionConsumerSecret As String = "YOUR_PRODUCTION_CONSUMER_SECRET"
        Public Const ProductionAppToken As String = "YOUR_PRODUCTION_APP_TOKEN"

        Public Const QboSecurityKey As String = "YOUR_QBO_SECURITY_KEY"
        Public Const CylerexQboWebCallerId As String = "YOUR_QBO_WEB_CALLER_ID"

        ''' <summary>
        ''' Cache behind IsQboProduction: Nothing until the user setting is first read, then fixed
        ''' for the life of the process.
        ''' </summary>
        Private mIsQboProduction As Boolean? = Nothing
        ''' <summary>
        ''' Splits a list of addresses into a To string and a Cc string, each joined with commas and
        ''' kept to 100 characters where possible. Either item is Nothing when it gets no address,
        ''' and both are Nothing for blank input.
        ''' </summary>
        Public Function ParsedEmailAddresses(originalEmail As String) As (String, String)
            Dim parsedEmail As (String, String) = (Nothing, Nothing)
            If String.IsNullOrWhiteSpace(originalEmail) Then Return parsedEmail
            Dim emailTo As New Text.StringBuilder(255)
            Dim emailCc As New Text.StringBuilder(255)
            ' Semicolons and commas both separate addresses; entries that are only spaces are
            ' skipped and the rest are trimmed.
            For Each e In originalEmail.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If String.IsNullOrWhiteSpace(e) Then Continue For
                e = e.Trim()
                ' The first address always goes into To, even one longer than 100 characters,
                ' because the limit is checked only when a comma is added.
                If emailTo.Length = 0 Then
                    emailTo.Append(e)
                ElseIf emailTo.Length + e.Length + 1 <= 100 Then
                    emailTo.Append(","c)
                    emailTo.Append(e)
                Else
                    If emailCc.Length = 0 Then
                        emailCc.Append(e)
                    Else
                        ' Once Cc cannot take an address the loop stops, so that address and every
                        ' later one are dropped, short ones included.
                        If emailCc.Length + e.Length + 1 > 100 Then Exit For
                        emailCc.Append(","c)
                        emailCc.Append(e)
                    End If
                End If
            Next
            If emailTo.Length > 0 Then parsedEmail.Item1 = emailTo.ToString
            If emailCc.Length > 0 Then parsedEmail.Item2 = emailCc.ToString
            Return parsedEmail
        End Function

        ''' <summary>
        ''' Runs the query on every read with no caching; any nonzero TSheetEnabled in the first
        ''' tblSetup row counts as activated.
        ''' </summary>
        Public ReadOnly Property TimeTrackingActivated() As Boolean
            Get
                Using db As Database = Get_Database()
                    Using cmd As New SqlClient.SqlCommand("select top 1 TSheetEnabled from dbo.tblSetup;")
                        Return db.Execute_Scalar_Integer_Fast(cmd) <> 0
                    End Using
                End Using
            End Get
        End Property

        ''' <summary>
        ''' These stay Nothing until GetPreferences finds the matching TaxPrefs flag marked as
        ''' specified, and then hold its ToAccessBoolean form.
        ''' </summary>
        Public PartnerTaxEnabled As Short?
        Public UsingSalesTax As Short?
        ''' <summary>
        ''' Set only when OtherPrefs holds a TimeTrackingFeatureEnabled entry; otherwise it keeps
        ''' whatever value it had before.
        ''' </summary>
        Public RealTimeTrackingActivatedSetting As Boolean

        ''' <summary>
        ''' Reads the single Preferences record from QuickBooks Online and stores the tax, class
        ''' tracking and time tracking flags in module fields. It then writes class tracking to
        ''' dbo.tblSetup2, and also the books closing date when accounting preferences came back.
        ''' </summary>
        Public Sub GetPreferences(db As Database, ds As DataService)
            Dim pl = ds.FindAll(New Intuit.Ipp.Data.Preferences, 1, 500)
            ' Preferences is one company-wide object, so any count other than exactly one,
            ' including none, is an error raised before any field is touched.
            If pl Is Nothing OrElse pl.Count <> 1 Then
                Throw New Exception("Unexpected Preferences count returned.")
            End If
            If pl(0) Is Nothing Then
                Throw New Exception("Missing Preferences object.")
            End If
            With pl(0)
                If .TaxPrefs IsNot Nothing Then
                    If .TaxPrefs.PartnerTaxEnabledSpecified Then PartnerTaxEnabled = .TaxPrefs.PartnerTaxEnabled.ToAccessBoolean
                    If .TaxPrefs.UsingSalesTaxSpecified Then UsingSalesTax = .TaxPrefs.UsingSalesTax.ToAccessBoolean
                End If
                Dim bookCloseDate As Date? = Nothing
                Dim haveBookCloseDate As Boolean
                If .AccountingInfoPrefs IsNot Nothing Then
                    ' Set whenever AccountingInfoPrefs exists, even when no close date is
                    ' specified, so in that case ClosingDate is written as NULL rather than left
                    ' alone.
                    haveBookCloseDate = True
                    If .AccountingInfoPrefs.BookCloseDateSpecified Then bookCloseDate = .AccountingInfoPrefs.BookCloseDate
                    If .AccountingInfoPrefs.ClassTrackingPerTxnSpecified Then ClassTrackingPerTxn = .AccountingInfoPrefs.ClassTrackingPerTxn
                    If .AccountingInfoPrefs.ClassTrackingPerTxnLineSpecified Then ClassTrackingPerTxnLine = .AccountingInfoPrefs.ClassTrackingPerTxnLine
                End If
                ' Per-transaction tracking takes precedence: with both flags on, the per-line flag
                ' is forced False, and the update below stores this adjusted value.
                If ClassTrackingPerTxn Then ClassTrackingPerTxnLine = False
                If .OtherPrefs IsNot Nothing AndAlso .OtherPrefs.Length > 0 Then
                    ' Takes the first entry whose name matches exactly, case included; its text
                    ' goes through ToBoolOrFalse.
                    Dim filtered = .OtherPrefs.FirstOrDefault(Function(n) n.Name = "TimeTrackingFeatureEnabled")
                    If filtered IsNot Nothing Then
                        RealTimeTrackingActivatedSetting = filtered.Value.ToBoolOrFalse
                    End If
                End If
                Dim sql As String
                If haveBookCloseDate Then
                    ' The WHERE clause makes the update write only on a change, and it applies to
                    ' every row of tblSetup2. The IsNull sentinel lets NULL take part in the
                    ' comparison: a stored NULL with @dt NULL gives the same sentinel on both
                    ' sides and no write, while a stored NULL with a real @dt differs and writes.
                    sql = "update dbo.tblSetup2 set QboClassTrackingPerTxn = @t, QboClassTrackingPerTxnLine = @tl, ClosingDate = @dt " &
                                   "where QboClassTrackingPerTxn <> @t or QboClassTrackingPerTxnLine <> @tl or IsNull(ClosingDate, '1900-01-01') <> IsNull(@dt, '1900-01-01');"
                Else
                    sql = "update dbo.tblSetup2 set QboClassTrackingPerTxn = @t, QboClassTrackingPerTxnLine = @tl where QboClassTrackingPerTxn <> @t or QboClassTrackingPerTxnLine <> @tl;"
                End If
                Using cmd As New SqlClient.SqlCommand(sql)
                    cmd.Parameters.AddWithValue("@t", ClassTrackingPerTxn.ToAccessBoolean)
                    cmd.Parameters.AddWithValue("@tl", ClassTrackingPerTxnLine.ToAccessBoolean)
                    ' @dt is added only in the branch whose SQL refers to it.
                    If haveBookCloseDate Then
                        If bookCloseDate.HasValue Then
                            cmd.Parameters.AddWithValue("@dt", bookCloseDate.Value)
                        Else
                            cmd.Parameters.AddWithValue("@dt", DBNull.Value)
                        End If
                    End If
                    db.Execute_NonQuery_Fast(cmd, False)
                End Using
            End With
        End Sub

        ''' <summary>
        ''' Filled by GetPreferences; a flag that QuickBooks Online leaves unspecified keeps its
        ''' earlier value here.
        ''' </summary>
        Public ClassTrackingPerTxn As Boolean
        Public ClassTrackingPerTxnLine As Boolean

        ''' <summary>
        ''' Only CheckUsingInvPmt changes this, and only ever to True, so once set it stays True for
        ''' the process.
        ''' </summary>
        Public SetInvPmt As Boolean = False
        ''' <summary>
        ''' Decides SetInvPmt from the first dbo.USysInfo row. A NULL or zero EcrmCid leaves it
        ''' alone, one particular id turns it on outright, and any other id turns it on only when
        ''' EcrmEid decrypts to that same number.
        ''' </summary>
        Public Sub CheckUsingInvPmt(db As Database)
            Try
                'Check for GP and correct version#, else always False
                Dim ecrmid As Integer = 0
                Using cmd As New SqlClient.SqlCommand("select top 1 EcrmCid, EcrmEid from dbo.USysInfo;")
                    Using rdr = db.Execute_DataReader(cmd, CommandBehavior.Default)
                        If rdr IsNot Nothing AndAlso rdr.Read Then
                            If rdr.IsDBNull(0) Then Return
                            ecrmid = rdr.GetInt32(0)
                            If ecrmid = 0 Then Return
                            If ecrmid = 5872 Then
                                SetInvPmt = True
                                Return
                            End If
                            If rdr.IsDBNull(1) Then Return
                            Dim encEid As String = rdr.GetString(1)
                            If String.IsNullOrWhiteSpace(encEid) Then Return
                            ' Example: EcrmCid 42 with an EcrmEid that decrypts to "42" sets
                            ' SetInvPmt, while a decrypted "43", blank or non-numeric text leaves
                            ' it unchanged.
                            Dim eid As String = New SSEncrypt.Encryption().Decrypt(encEid)
                            If String.IsNullOrWhiteSpace(eid) Then Return
                            Dim r As Integer = 0
                            If Integer.TryParse(eid, r) Then
                                If r = ecrmid Then SetInvPmt = True
                            End If
                        End If
                    End Using
                End Using
            Catch ex As Exception
                ' Any failure, such as an unexpected column type or a decrypt error, is logged and
                ' swallowed, and SetInvPmt stays as it was.
                LogLicensingError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Can only switch EnableQBOCustomerType off, never on. It does nothing when the setting is
        ''' already 0, turns it off when the country is CA, and otherwise turns it off for editions
        ''' without customer types.
        ''' </summary>
        Public Sub CheckUsingQboCustType(db As Database, country As String, ds As DataService)
            Dim psu = db.Execute_Scalar_Integer_Fast("select top 1 EnableQBOCustomerType from dbo.tblSetup2;")
            If psu = 0 Then Return
            ' The country test ignores case, so "ca" and "Ca" match too.
            If Not String.IsNullOrWhiteSpace(country) AndAlso country.ToUpper = "CA" Then
                db.Execute_NonQuery_Fast("update dbo.tblSetup2 set EnableQBOCustomerType = 0;")
                Return
            End If
            ' The edition name comes from the CompanyInfo NameValue list. A blank value is an
            ' error because the choice below cannot be made without it.
            Dim sku = GetCompanyInfoInfo("OfferingSKU", ds)
            If String.IsNullOrWhiteSpace(sku) Then Throw New Exception("OfferingSKU is missing.")
            Dim usesCustomerType As Boolean = False
            ' Advanced and Plus keep the setting, and Essentials and Simple Start clear it. Any
            ' other text throws, so an edition name not listed here stops the call instead of
            ' taking either side.
            Select Case sku
                Case "QuickBooks Online Advanced"
                    usesCustomerType = True
                Case "QuickBooks Online Plus"
                    usesCustomerType = True
                Case "QuickBooks Online Essentials"
                    usesCustomerType = False
                Case "QuickBooks Online Simple Start"
                    usesCustomerType = False
                Case Else
                    Throw New Exception($"Unexpected OfferingSKU value: '{sku}'")
            End Select
            If Not usesCustomerType Then
                db.Execute_NonQuery_Fast("update dbo.tblSetup2 set EnableQBOCustomerType = 0;")
            End If
        End Sub

        ''' <summary>
        ''' Fetches the single CompanyInfo record and returns one named value from it. "OfferingSKU"
        ''' is the only name accepted, and any other throws.
        ''' </summary>
        Public Function GetCompanyInfoInfo(infoName As String, ds As DataService) As String
            Dim cil = ds.FindAll(New Intuit.Ipp.Data.CompanyInfo, 1, 500)
            If cil Is Nothing OrElse cil.Count <> 1 Then
                Throw New Exception("Unexpected CompanyInfo count returned.")
            End If
            Dim r As String = Nothing
            Select Case infoName
                Case "OfferingSKU"
                    r = GetCompanyInfoKeyValue(cil(0), infoName)
                Case Else
                    Throw New Exception("Unknown CompanyInfo property request.")
            End Select
            Return r
        End Function

        ''' <summary>
        ''' Returns the value of the first NameValue whose name equals the key ignoring case, and
        ''' throws when none matches rather than returning Nothing.
        ''' </summary>
        Private Function GetCompanyInfoKeyValue(ci As Intuit.Ipp.Data.CompanyInfo, key As String) As String
            For Each nv In ci.NameValue
                If String.Compare(nv.Name, key, True) = 0 Then Return nv.Value
            Next
            Throw New Exception("Unable to find CompanyInfo NameValue key.")
        End Function

        ''' <summary>
        ''' Maps the SDK item type to the local QB_ITEM_TYPE. Every value not listed, including
        ''' Service, becomes Service_Item.
        ''' </summary>
        Public Function QboItemTypeToItemType(qboType As Intuit.Ipp.Data.ItemTypeEnum) As QB_ITEM_TYPE
            Select Case qboType
                Case Intuit.Ipp.Data.ItemTypeEnum.Inventory
                    Return QB_ITEM_TYPE.Inventory_Part
                Case Intuit.Ipp.Data.ItemTypeEnum.NonInventory
                    Return QB_ITEM_TYPE.NonInventory_Part
                Case Intuit.Ipp.Data.ItemTypeEnum.Assembly
                    Return QB_ITEM_TYPE.Inventory_Assembly
                Case Intuit.Ipp.Data.ItemTypeEnum.Discount
                    Return QB_ITEM_TYPE.Discount_Type
                Case Intuit.Ipp.Data.ItemTypeEnum.OtherCharge
                    Return QB_ITEM_TYPE.OtherCharge_Type
                Case Intuit.Ipp.Data.ItemTypeEnum.Payment
                    Return QB_ITEM_TYPE.Payment_Type
                Case Intuit.Ipp.Data.ItemTypeEnum.Group
                    Return QB_ITEM_TYPE.Group_Type
                Case Else
                    Return QB_ITEM_TYPE.Service_Item
            End Select
        End Function

        Public Sub AddParamValues(fields As Text.StringBuilder, values As Text.StringBuilder, params As List(Of KeyValuePair(Of String, Object)), field As String, value As Object)
            If params.Count > 0 Then fields.Append(",  ")
            fields.Append(String.Format("[{0}]", field))
            Dim paramName As String = String.Format("@{0}", field)
            If params.Count > 0 Then values.Append(", ")
            values.Append(paramName)
            params.Add(New KeyValuePair(Of String, Object)(paramName, value))
        End Sub

        ''' <summary>
        ''' Temporary request/response logging. Turning it on starts or restarts a 30-minute
        ''' one-shot timer that turns it off again, and turning it off disposes the timer at once.
        ''' </summary>
        Public Property IsQboLogging() As Boolean
            Get
                Return mIsQboLogging
            End Get
            Set(value As Boolean)
                SyncLock LogTimerLock
                    mIsQboLogging = value
                    If value Then
                        ' 30 * 60 * 1000 = 1,800,000 ms. AutoReset False makes the timer fire once
                        ' and then leaves Enabled False, which the Elapsed guard relies on.
                        If LogTimer Is Nothing Then LogTimer = New Timers.Timer(30 * 60 * 1000) With {.AutoReset = False}
                        ' Toggling Enabled off and on restarts the countdown, so switching logging
                        ' on while it is already on gives a full 30 minutes again.
                        LogTimer.Enabled = False
                        LogTimer.Enabled = True
                    Else
                        If LogTimer IsNot Nothing Then
                            LogTimer.Enabled = False
                            LogTimer.Close()
                            LogTimer.Dispose()
                            LogTimer = Nothing
                        End If
                    End If
                End SyncLock
            End Set
        End Property
        Private ReadOnly LogTimerLock As New Object
        Private mIsQboLogging As Boolean
        Private WithEvents LogTimer As Timers.Timer = Nothing
        ''' <summary>
        ''' Ends temporary logging when the timer fires. It takes the same lock as the setter, so it
        ''' cannot interleave with a switch on or off.
        ''' </summary>
        Private Sub LogTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles LogTimer.Elapsed
            '30 min
            SyncLock LogTimerLock
                ' A stale event from a replaced or restarted timer is ignored.
                If LogTimer Is Nothing OrElse sender IsNot LogTimer OrElse LogTimer.Enabled Then Return
                mIsQboLogging = False
                LogTimer.Enabled = False
                LogTimer.Close()
                LogTimer.Dispose()
                LogTimer = Nothing
            End SyncLock
        End Sub

        ''' <summary>
        ''' Whether the user setting IsQboLogging asks for permanent logging. It is read once and
        ''' cached, and a missing, unparseable or unreadable setting counts as False.
        ''' </summary>
        Public ReadOnly Property IsQboLoggingConfigured As Boolean
            Get
                Try
                    If Not mIsQboLoggingConfigured.HasValue Then
                        Using uset As New SSSettings.UserSettings
                            Dim setting As String = uset.AppSetting("IsQboLogging")
                            Dim parsed As Boolean = False
                            If Not String.IsNullOrWhiteSpace(setting) AndAlso Boolean.TryParse(setting, parsed) Then
                                mIsQboLoggingConfigured = parsed
                            Else
                                mIsQboLoggingConfigured = False
                            End If
                        End Using
                    End If
                Catch ex As Exception
                    mIsQboLoggingConfigured = False
                End Try
                Return mIsQboLoggingConfigured.Value
            End Get
        End Property
        Private mIsQboLoggingConfigured As Boolean? = Nothing

        ''' <summary>
        ''' Read from the user setting on every access, with no caching; a missing, unparseable or
        ''' unreadable value gives False.
        ''' </summary>
        Public ReadOnly Property KeepTmpCustomerSync() As Boolean
            Get
                Try
                    Using uset As New SSSettings.UserSettings
                        Dim setting As String = uset.AppSetting("KeepTmpCustomerSync")
                        Dim parsed As Boolean = True
                        If Not String.IsNullOrWhiteSpace(setting) AndAlso Boolean.TryParse(setting, parsed) Then
                            Return parsed
                        Else
                            Return False
                        End If
                    End Using
                Catch ex As Exception
                    Return False
                End Try
            End Get
        End Property

        Public ReadOnly Property IsQboPretest() As Boolean
            Get
                Return False 'NEVER True now
            End Get
        End Property

        ''' <summary>
        ''' Read once and cached in mIsQboProduction. Unlike the other switches it defaults to True,
        ''' so production is used unless the setting parses as False.
        ''' </summary>
        Public ReadOnly Property IsQboProduction() As Boolean
            Get
                If Not mIsQboProduction.HasValue Then
                    Try
                        Using uset As New SSSettings.UserSettings
                            Dim setting As String = uset.AppSetting("IsQboProduction")
                            Dim parsed As Boolean = True
                            If Not String.IsNullOrWhiteSpace(setting) AndAlso Boolean.TryParse(setting, parsed) Then
                                mIsQboProduction = parsed
                            Else
                                mIsQboProduction = True
                            End If
                        End Using
                    Catch ex As Exception
                        mIsQboProduction = True
                    End Try
                End If
                Return mIsQboProduction.Value
            End Get
        End Property

        Public ReadOnly Property SSAPP_BASE_URL As String
            Get
                ' The user setting QboWebBaseUrl, when given, points at another QBO web service, such as a
                ' local one.
                Try
                    Using uset As New SSSettings.UserSettings
                        Dim local As String = uset.AppSetting("QboWebBaseUrl")
                        ' TrimEnd removes every trailing slash, so "base//" becomes "base". A
                        ' failure reading settings falls through to the built-in address.
                        If Not String.IsNullOrWhiteSpace(local) Then Return local.TrimEnd("/"c)
                    End Using
                Catch ex As Exception
                End Try
                ' Uses the cached IsQboProduction, so a change to that setting takes effect only
                ' in a new process.
                If IsQboProduction Then
                    Return "https://qboweb.example"
                Else
                    Return "https://qboweb-staging.example"
                End If
            End Get
        End Property

        Private UseLocalHost As Boolean? = Nothing

        ''' <summary>
        ''' Runs the query and returns the single match; zero or several matches both give Nothing,
        ''' the default of T.
        ''' </summary>
        Public Function GetSingleQBOObjectByQueryStr(Of T)(qstr As String) As T
            Dim list = QboQueryService(Of T).ExecuteIdsQuery(qstr)
            If list.Count = 1 Then Return list(0)
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a new service and context on every access, so each one reflects the logging state
        ''' at that moment.
        ''' </summary>
        Public ReadOnly Property QboDataService(Optional minorVer As String = "75") As DataService
            Get
                Return New DataService(QboServiceContext(minorVer))
            End Get
        End Property

        Public Function QboQueryService(Of T)(Optional minorVer As String = "75") As Intuit.Ipp.QueryFilter.QueryService(Of T)
            Return New Intuit.Ipp.QueryFilter.QueryService(Of T)(QboServiceContext(minorVer))
        End Function

        ''' <summary>
        ''' The QboLogs folder under the images folder, created if absent. It is Nothing when there
        ''' is no images folder or the folder cannot be created.
        ''' </summary>
        Public ReadOnly Property QboLogsDir() As IO.DirectoryInfo
            Get
                Try
                    Dim imagesDir As IO.DirectoryInfo = Global.ObraVan.MyQbo.ImagesDir
                    If imagesDir IsNot Nothing AndAlso imagesDir.Exists Then
                        Return imagesDir.CreateSubdirectory("QboLogs")
                    End If
                Catch ex As Exception
                End Try
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The path comes from the first tblSetup row and is created if it does not exist; a blank
        ''' path or any failure gives Nothing.
        ''' </summary>
        Public ReadOnly Property ImagesDir() As IO.DirectoryInfo
            Get
                Try
                    Using db As Database = Get_Database()
                        Dim p As String = db.Execute_Scalar_String("select top 1 ImagesDir from dbo.tblSetup").Trim
                        If Not String.IsNullOrWhiteSpace(p) Then
                            Dim d As New IO.DirectoryInfo(p)
                            If Not d.Exists Then d.Create()
                            If d.Exists Then Return d
                        End If
                    End Using
                Catch ex As Exception
                End Try
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property QboServiceContext(minorVer As String) As Intuit.Ipp.Core.ServiceContext
            Get
                ' Minor version has a floor of 75, so "70" becomes "75" and "80" is kept. A caller's name
                ' in place of a number (the sales receipt operations pass one) also gets 75.
                If String.IsNullOrWhiteSpace(minorVer) OrElse Not IsNumeric(minorVer) OrElse CInt(minorVer) < 75 Then
                    minorVer = "75"
                End If

                ' SecurityProtocol is process-wide, so each context built here sets TLSVersion for
                ' every outgoing connection, not only QuickBooks ones.
                System.Net.ServicePointManager.SecurityProtocol = TLSVersion

                ' The token and realm are read from QboEx, not from the AccessToken and RealmId
                ' fields of this module.
                Dim oauth2RequestValidator As New OAuth2RequestValidator(QboEx.AccessToken)
                Dim serviceContext As New Intuit.Ipp.Core.ServiceContext(QboEx.RealmId, Intuit.Ipp.Core.IntuitServicesType.QBO, oauth2RequestValidator)

                'For Sandbox
                If IsQboProduction = False Then
                    ' Only the base address changes for the sandbox; realm, token and the other
                    ' settings stay the same.
                    serviceContext.IppConfiguration.BaseUrl.Qbo = "https://sandbox-quickbooks.api.intuit.com/"
                End If
                'Set Models to a version with 'no source on Property'
                serviceContext.IppConfiguration.MinorVersion = New Intuit.Ipp.Core.Configuration.MinorVersion With {.Qbo = minorVer}

                'Set Data format
                serviceContext.IppConfiguration.Message.Request.SerializationFormat = Intuit.Ipp.Core.Configuration.SerializationFormat.Xml
                serviceContext.IppConfiguration.Message.Response.SerializationFormat = Intuit.Ipp.Core.Configuration.SerializationFormat.Xml

                'Enable REQUEST/RESPONSE LOGGING (Production too)
                If IsQboLoggingConfigured OrElse IsQboLogging Then
                    ' Logging is on when either the permanent setting or the temporary switch is
                    ' set, but only if the log folder can be found or created. Otherwise requests
                    ' go unlogged without any error.
                    Dim logDir As IO.DirectoryInfo = QboLogsDir
                    If logDir IsNot Nothing AndAlso logDir.Exists Then
                        serviceContext.IppConfiguration.Logger.RequestLog.EnableRequestResponseLogging = True
                        serviceContext.IppConfiguration.Logger.RequestLog.ServiceRequestLoggingLocation = logDir.FullName
                    End If
                End If

                Return serviceContext
            End Get
        End Property

        ''' <summary>
        ''' Turns an exception from the QuickBooks SDK into a plain Exception whose message is the
        ''' first error's code followed by its detail. It looks first at the inner exception and
        ''' then at the exception itself, and anything it does not recognise, or any failure while
        ''' reading the error, falls back to the full ToString text.
        ''' </summary>
        Public Function QboError(ex As Exception) As Exception
            Try
                Dim message As String = Nothing
                If ex IsNot Nothing AndAlso ex.InnerException IsNot Nothing Then
                    Dim innerException As Type = ex.InnerException.GetType
                    ' The types are compared exactly, so a subclass of either SDK exception does
                    ' not match these checks.
                    If innerException Is GetType(Intuit.Ipp.Exception.ValidationException) Then
                        Dim intuitError = CType(ex.InnerException, Intuit.Ipp.Exception.IdsException).InnerExceptions.Item(0)
                        ' For a validation error, a non-blank Detail replaces the message, giving
                        ' "code - detail"; a blank Detail gives "code - message".
                        message = $"{intuitError.ErrorCode} - {IIf(String.IsNullOrWhiteSpace(intuitError.Detail), intuitError.Message, intuitError.Detail)}"
                        Return New Exception(message)
                    ElseIf innerException Is GetType(Intuit.Ipp.Exception.IdsException) Then
                        Dim intuitError = CType(ex.InnerException, Intuit.Ipp.Exception.IdsException).InnerExceptions.Item(0)
                        ' For a plain IdsException, a non-blank Detail is appended after the
                        ' message instead of replacing it.
                        message = $"{intuitError.ErrorCode} - {IIf(String.IsNullOrWhiteSpace(intuitError.Detail), intuitError.Message, $"{intuitError.Message}: {intuitError.Detail}")}"
                        Return New Exception(message)
                    End If
                ElseIf ex IsNot Nothing Then
                    Dim tipe As Type = ex.GetType
                    If tipe Is GetType(Intuit.Ipp.Exception.ValidationException) Then
                        Dim inex As Intuit.Ipp.Exception.ValidationException = CType(ex, Intuit.Ipp.Exception.ValidationException)
                        If inex.InnerExceptions IsNot Nothing AndAlso inex.InnerExceptions.Count > 0 Then
                            ' When the exception itself is the SDK type, a blank Detail falls back
                            ' to the outer exception's Message, not the inner error's.
                            message = $"{inex.InnerExceptions(0).ErrorCode} - {IIf(String.IsNullOrWhiteSpace(inex.InnerExceptions(0).Detail), inex.Message, inex.InnerExceptions(0).Detail)}"
                            Return New Exception(message)
                        End If
                    ElseIf tipe Is GetType(Intuit.Ipp.Exception.IdsException) Then
                        Dim inex As Intuit.Ipp.Exception.IdsException = CType(ex, Intuit.Ipp.Exception.IdsException)
                        If inex.InnerExceptions IsNot Nothing AndAlso inex.InnerExceptions.Count > 0 Then
                            message = $"{inex.InnerExceptions(0).ErrorCode} - {IIf(String.IsNullOrWhiteSpace(inex.InnerExceptions(0).Detail), inex.Message, inex.InnerExceptions(0).Detail)}"
                            Return New Exception(message)
                        End If
                    ElseIf tipe Is GetType(SSException) Then
                        ' An SSException keeps just its message and drops the stack trace.
                        Return New Exception(ex.Message)
                    End If
                End If
            Catch
            End Try
            ' Reached for types not recognised above, for SDK exceptions with no inner errors, and
            ' after any failure in the block above.
            Return New Exception(ex.ToString)
        End Function

    End Module

End Namespace
