Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace ObraVan

    ''' <summary>
    ''' The front end's door to the web services: the installation exchange and licence, SMS
    ''' (ClientMessageRef), the database mover (SSMoverClient), the survey, QuickBooks Online
    ''' authorisation and the database backups. Initialize hands in the connection; every failure
    ''' is reported through ObraVanInfoError and the member's empty or False result.
    ''' </summary>
    <ProgId("ObraVan.ObraVanInfo")>
    <Guid("5E0C7C61-2F0B-4C34-9A4D-0D0B8D5E9F31")>
    <ClassInterface(ClassInterfaceType.None)>
    <ComSourceInterfaces(GetType(IObraVanInfoEvents))>
    Public Class ObraVanInfo
        Implements IObraVanInfo

        Public Event ObraVanInfoError As ObraVanInfoErrorDelegate

        ''' <summary>
        ''' Identifies this program to the mover service for the life of the process.
        ''' </summary>
        Private Shared ReadOnly CallerId As Guid = Guid.NewGuid

        Private mAccessHWnd As Integer

        ''' <summary>
        ''' Forms and helpers that run for this object report their errors through it.
        ''' </summary>
        Public Sub RaiseObraVanInfoError(ByVal errorMsg As String)
            RaiseEvent ObraVanInfoError(errorMsg)
        End Sub

        Public Function AssemblyDirectory() As String Implements IObraVanInfo.AssemblyDirectory
            Return Path.GetDirectoryName(AssemblyFileName())
        End Function

        Public Function AssemblyFileName() As String Implements IObraVanInfo.AssemblyFileName
            Return GetType(ObraVanInfo).Assembly.Location
        End Function

        ''' <summary>
        ''' The front end's connection (ODBC or SqlClient form) becomes the part's connection; the
        ''' survey address comes from the host's appSettings key "SurveyURL".
        ''' </summary>
        Public Sub Initialize(ByVal pOdbcConnectionString As String, ByVal pAccessHWnd As Integer) Implements IObraVanInfo.Initialize
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            mAccessHWnd = pAccessHWnd
            Dim surveyUrl As String = Configuration.ConfigurationManager.AppSettings("SurveyURL")
            If Not String.IsNullOrWhiteSpace(surveyUrl) Then My.MyExtensions.SurveyURL = surveyUrl
        End Sub

        Public Sub BasicWebServicesExchange(ByVal cylerexVersion As String) Implements IObraVanInfo.BasicWebServicesExchange
            Try
                RunWebServicesExchange(cylerexVersion)
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The installation exchange and the licence update (ObraVanInfo.Exchange.vb, which comes in
        ''' with CYLEREXWebServicesExchange).
        ''' </summary>
        Partial Private Sub RunWebServicesExchange(ByVal cylerexVersion As String)
        End Sub

        Public Function MachineName() As String Implements IObraVanInfo.MachineName
            Return Environment.MachineName
        End Function

        Public Sub AuthorizeQbo(ByVal pAccessHWnd As Integer) Implements IObraVanInfo.AuthorizeQbo
            Try
                ShowQboAuthorization(pAccessHWnd)
            Catch ex As Exception
                RaiseObraVanInfoError(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Shows frmQBOAuthEx (ObraVanInfo.Qbo.vb, which comes in with the QuickBooks Online forms).
        ''' </summary>
        Partial Private Sub ShowQboAuthorization(ByVal pAccessHWnd As Integer)
        End Sub

        Public Function EscapeDataString(ByVal str As String) As String Implements IObraVanInfo.EscapeDataString
            Return Uri.EscapeDataString(str)
        End Function

        Public Function EscapeUriString(ByVal str As String) As String Implements IObraVanInfo.EscapeUriString
            Return Uri.EscapeUriString(str)
        End Function

#Region "Backups"

        ''' <summary>
        ''' The server's backup folder (dbo.uspBackupFolder) is kept in tblSetup2.BackupFolder; True
        ''' when the server named one.
        ''' </summary>
        Public Function TestBackupFolder() As Boolean Implements IObraVanInfo.TestBackupFolder
            Try
                Using db = My.MyExtensions.Get_Database()
                    Dim folder As String = Nothing
                    Using rdr = db.Execute_DataReader("exec dbo.uspBackupFolder;", CommandBehavior.Default)
                        If rdr.Read() AndAlso Not rdr.IsDBNull(1) Then folder = rdr.GetString(1)
                    End Using
                    If String.IsNullOrWhiteSpace(folder) Then Return False
                    Using cmd As New SqlCommand("update dbo.tblSetup2 set BackupFolder = @folder;")
                        cmd.Parameters.Add(New SqlParameter("@folder", SqlDbType.NVarChar, 255)).Value = folder
                        db.Execute_NonQuery(cmd)
                    End Using
                    Return True
                End Using
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Marks the start in tblSetup2, runs dbo.uspBackupNow and marks the completion.
        ''' </summary>
        Public Function BackupDatabase() As Boolean Implements IObraVanInfo.BackupDatabase
            Try
                Using db = My.MyExtensions.Get_Database()
                    db.Execute_NonQuery("update dbo.tblSetup2 set BackupStart = getdate();")
                    db.Execute_NonQuery("exec dbo.uspBackupNow;")
                    db.Execute_NonQuery("update dbo.tblSetup2 set BackupComplete = getdate();")
                End Using
                Return True
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Due when no backup completed yet, or the last one is BackupIntervalMinutes old.
        ''' </summary>
        Public Function BackupIsDue() As Boolean Implements IObraVanInfo.BackupIsDue
            Try
                Using db = My.MyExtensions.Get_Database()
                    Using rdr = db.Execute_DataReader("select top 1 BackupComplete, BackupIntervalMinutes from dbo.tblSetup2;", CommandBehavior.Default)
                        If Not rdr.Read() OrElse rdr.IsDBNull(0) Then Return True
                        Return rdr.GetDateTime(0).AddMinutes(Convert.ToInt32(rdr.GetValue(1))) <= Date.Now
                    End Using
                End Using
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' When a backup started and has not completed since: its start; otherwise Nothing.
        ''' </summary>
        Public Function BackupInProgressDate() As DateTime Implements IObraVanInfo.BackupInProgressDate
            Try
                Using db = My.MyExtensions.Get_Database()
                    Using rdr = db.Execute_DataReader("select top 1 BackupStart, BackupComplete from dbo.tblSetup2;", CommandBehavior.Default)
                        If rdr.Read() AndAlso Not rdr.IsDBNull(0) AndAlso (rdr.IsDBNull(1) OrElse rdr.GetDateTime(1) < rdr.GetDateTime(0)) Then
                            Return rdr.GetDateTime(0)
                        End If
                    End Using
                End Using
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
            End Try
            Return Nothing
        End Function

#End Region

#Region "SMS"

        ''' <summary>
        ''' Sends the tblMessage row with this id (number and text) to the SMS service; gives back the
        ''' service's reply.
        ''' </summary>
        Public Function SendSMS(ByVal MsgIdGuid As String) As String Implements IObraVanInfo.SendSMS
            Try
                Dim msgId As Guid = New Guid(MsgIdGuid)
                Dim msg As New JObject
                Using db = My.MyExtensions.Get_Database()
                    Using cmd As New SqlCommand("select SMSNumber, Body, CustomerId from dbo.tblMessage where Id = @id;")
                        cmd.Parameters.Add(New SqlParameter("@id", SqlDbType.UniqueIdentifier)).Value = msgId
                        Using rdr = db.Execute_DataReader(cmd, CommandBehavior.Default)
                            If Not rdr.Read() Then Throw New Exception("Message " & MsgIdGuid & " was not found.")
                            msg("SMSNumber") = rdr.GetString(0).Trim()
                            msg("Body") = If(rdr.IsDBNull(1), String.Empty, rdr.GetString(1))
                            If Not rdr.IsDBNull(2) Then msg("CustomerId") = rdr.GetGuid(2).ToString()
                        End Using
                    End Using
                End Using
                Using client As New ClientMessageRef.ClientMessage
                    Return client.SendMsg(DbId(), msgId, msg.ToString(Formatting.None))
                End Using
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' The service's answer, also kept in USysInfo.IsSMSAuthorized (-1 / 0) when it is a Boolean.
        ''' </summary>
        Public Function IsSMSAuthorized() As String Implements IObraVanInfo.IsSMSAuthorized
            Return SmsCheck(Function(c, id) c.IsAuthorizedEx(id), "IsSMSAuthorized")
        End Function

        Public Function IsSMSEnabled() As String Implements IObraVanInfo.IsSMSEnabled
            Return SmsCheck(Function(c, id) c.IsEnabled(id), Nothing)
        End Function

        Public Function IsSMSPaid() As String Implements IObraVanInfo.IsSMSPaid
            Return SmsCheck(Function(c, id) c.IsPaid(id), Nothing)
        End Function

        Public Function IsCampaignValid() As String Implements IObraVanInfo.IsCampaignValid
            Return SmsCheck(Function(c, id) c.IsCampaignValid(id), "IsCampaignValid")
        End Function

        Private Function SmsCheck(ByVal check As Func(Of ClientMessageRef.ClientMessage, Guid, String), ByVal usysInfoColumn As String) As String
            Try
                Dim result As String
                Using client As New ClientMessageRef.ClientMessage
                    result = check(client, DbId())
                End Using
                Dim flag As Boolean
                If usysInfoColumn IsNot Nothing AndAlso Boolean.TryParse(result, flag) Then
                    Using db = My.MyExtensions.Get_Database()
                        Using cmd As New SqlCommand(String.Format("update dbo.USysInfo set {0} = @flag;", usysInfoColumn))
                            cmd.Parameters.Add(New SqlParameter("@flag", SqlDbType.SmallInt)).Value = If(flag, -1, 0)
                            db.Execute_NonQuery(cmd)
                        End Using
                    End Using
                End If
                Return result
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Registers the business profile (tblSetup2 BP* columns, with the EIN as its registration
        ''' identifier) with the SMS service.
        ''' </summary>
        Public Function SendBusinessProfile(ByVal ein As String) As String Implements IObraVanInfo.SendBusinessProfile
            Try
                Dim profile As New JObject
                Using db = My.MyExtensions.Get_Database()
                    Using rdr = db.Execute_DataReader("select top 1 BPBusinessName, BPBusinessType, BPCompanyType, BPIndustry, BPRegionOfOperations, BPEmail, BPPhone, BPStreet, BPCity, BPStateProvince, BPPostal, BPCountry, BPStockExchange, BPStockTicker, BPWebsite, BPPrivacyPolicyUrl, BPTermsAndConditionsUrl from dbo.tblSetup2;", CommandBehavior.Default)
                        If rdr.Read() Then
                            For i As Integer = 0 To rdr.FieldCount - 1
                                profile(rdr.GetName(i).Substring(2)) = If(rdr.IsDBNull(i), Nothing, rdr.GetString(i))
                            Next
                        End If
                    End Using
                End Using
                profile("RegistrationIdentifier") = ein
                Using client As New ClientMessageRef.ClientMessage
                    Return client.RegistrationProfile(DbId(), profile.ToString(Formatting.None))
                End Using
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return String.Empty
            End Try
        End Function

#End Region

        Public Function UTCtoLocal(ByVal utcDate As Date) As Date Implements IObraVanInfo.UTCtoLocal
            Return TimeZoneInfo.ConvertTimeFromUtc(Date.SpecifyKind(utcDate, DateTimeKind.Unspecified), TimeZoneInfo.Local)
        End Function

        Public Function LocalToUTC(ByVal localDate As Date) As Date Implements IObraVanInfo.LocalToUTC
            Return TimeZoneInfo.ConvertTimeToUtc(Date.SpecifyKind(localDate, DateTimeKind.Unspecified), TimeZoneInfo.Local)
        End Function

        ''' <summary>
        ''' Asks the licensing service for the value of infoKey. A reply other than "OK" is reported
        ''' with the service's message and gives an empty result.
        ''' </summary>
        Public Function GetInfoFromServer(ByVal infoKey As String) As String Implements IObraVanInfo.GetInfoFromServer
            Try
                Dim reply As String
                Using client As New Client
                    reply = client.GetInfo(DbId(), infoKey)
                End Using
                Dim jo As JObject = JObject.Parse(reply)
                If String.Compare(CStr(jo("ResultType")), "OK", True) <> 0 Then
                    Throw New Exception(If(CStr(jo("ErrorMessage")), "Unexpected result."))
                End If
                Dim result As JToken = jo("ResultJson")
                If result Is Nothing OrElse result.Type = JTokenType.Null Then Return String.Empty
                Return If(result.Type = JTokenType.String, CStr(result), result.ToString(Formatting.None))
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return String.Empty
            End Try
        End Function

        Public Function IsSurveyOn() As String Implements IObraVanInfo.IsSurveyOn
            Try
                Return New Survey().IsSurveyOn()
            Catch ex As Exception
                RaiseObraVanInfoError(ex.GetBaseException().Message)
                Return String.Empty
            End Try
        End Function

        Public Function SendSurveyResults(ByVal ssdVersion As String, ByVal appUserName As String, ByVal surveyRating As Integer) As String Implements IObraVanInfo.SendSurveyResults
            Try
                Return New Survey().SendSurveyResults(ssdVersion, appUserName, surveyRating)
            Catch ex As Exception
                RaiseObraVanInfoError(ex.GetBaseException().Message)
                Return String.Empty
            End Try
        End Function

#Region "Mover"

        ''' <summary>
        ''' Asks the mover service to approve targetDbName for the hosted copy of this database.
        ''' approvedName is the name the service gives. When it differs from the one asked for, the
        ''' result is a warning unless overrideWarning; an accepted name is kept in
        ''' tblSetup2.MovTargetDbName and the result is "OK". Errors give their message.
        ''' </summary>
        Public Function CheckDbName(ByVal targetDbName As String, ByRef approvedName As String, ByVal overrideWarning As Boolean) As String Implements IObraVanInfo.CheckDbName
            Try
                Using client As New SSMoverClient.Client
                    approvedName = client.CheckDbName(DbId(), CallerId, targetDbName)
                End Using
                If Not overrideWarning AndAlso String.Compare(approvedName, targetDbName, True) <> 0 Then
                    Return String.Format("The name {0} is not available; {1} can be used instead.", targetDbName, approvedName)
                End If
                Using db = My.MyExtensions.Get_Database()
                    Using cmd As New SqlCommand("update dbo.tblSetup2 set MovTargetDbName = @name;")
                        cmd.Parameters.Add(New SqlParameter("@name", SqlDbType.NVarChar, 255)).Value = approvedName
                        db.Execute_NonQuery(cmd)
                    End Using
                End Using
                Return "OK"
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Uploads one table of this database to the hosted database named in
        ''' tblSetup2.MovTargetDbName (resetTable replaces what the service holds); gives back the
        ''' service's report.
        ''' </summary>
        Public Function UploadTable(ByVal tableName As String, ByVal resetTable As Boolean) As String Implements IObraVanInfo.UploadTable
            Try
                Dim target As String = Nothing
                Dim dbVersion As String = Nothing
                Dim dt As New DataTable(tableName)
                Using db = My.MyExtensions.Get_Database()
                    Using rdr = db.Execute_DataReader("select top 1 t.MovTargetDbName, u.db_version from dbo.tblSetup2 t, dbo.USysInfo u;", CommandBehavior.Default)
                        If rdr.Read() Then
                            If Not rdr.IsDBNull(0) Then target = rdr.GetString(0)
                            If Not rdr.IsDBNull(1) Then dbVersion = rdr.GetString(1)
                        End If
                    End Using
                    If String.IsNullOrWhiteSpace(target) Then Throw New Exception("No target database name has been approved.")
                    Using rdr = db.Execute_DataReader("select * from dbo.[" & tableName.Replace("]", "]]") & "];", CommandBehavior.Default)
                        dt.Load(rdr)
                    End Using
                End Using
                dt.TableName = tableName
                Dim ntVersion As String = GetType(ObraVanInfo).Assembly.GetName().Version.ToString()
                Using client As New SSMoverClient.Client
                    If Not Boolean.Parse(client.IsUploadReady(DbId(), CallerId, target, ntVersion, dbVersion)) Then
                        Throw New Exception("The hosted database " & target & " is not ready for uploads.")
                    End If
                    Return client.UploadDataTable(DbId(), CallerId, target, resetTable, ntVersion, dbVersion, dt)
                End Using
            Catch ex As Exception
                RaiseObraVanInfoError(ex.Message)
                Return String.Empty
            End Try
        End Function

#End Region

        ''' <summary>
        ''' The database's id (USysInfo.db_guid) that every web service call carries.
        ''' </summary>
        Private Function DbId() As Guid
            Using db = My.MyExtensions.Get_Database()
                Using rdr = db.Execute_DataReader("select top 1 db_guid from dbo.USysInfo;", CommandBehavior.Default)
                    If rdr.Read() AndAlso Not rdr.IsDBNull(0) Then Return rdr.GetGuid(0)
                End Using
            End Using
            Throw New Exception("Invalid Database Id")
        End Function

    End Class

End Namespace
