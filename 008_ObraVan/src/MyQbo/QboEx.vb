Imports MiroRia.Data
Imports Newtonsoft.Json.Linq

Namespace MyQbo

    ''' <summary>
    ''' The company's QuickBooks Online connection: its realm and OAuth tokens, kept in
    ''' dbo.tblQboKeysEx. An access token that is about to expire is renewed through the QBO web
    ''' service by the one workstation the token semaphore designates; the others read the new one.
    ''' </summary>
    Public Module QboEx

        Private mLoaded As Boolean = False
        Private mRealmId As String
        Private mAccessToken As String
        Private mRefreshToken As String
        Private mAccessTokenUtc As Date
        Private ReadOnly mTokenClient As New QboTokenClient
        Private ReadOnly mLock As New Object

        Private Sub LoadKeys()
            SyncLock mLock
                If mLoaded Then Return
                Using db As Database = Get_Database()
                    Using rdr = db.Execute_DataReader("select top 1 RealmId, AccessToken, RefreshToken, ATutcDate from dbo.tblQboKeysEx", CommandBehavior.Default)
                        If rdr.Read Then
                            mRealmId = If(rdr.IsDBNull(0), Nothing, rdr.GetString(0))
                            mAccessToken = If(rdr.IsDBNull(1), Nothing, rdr.GetString(1))
                            mRefreshToken = If(rdr.IsDBNull(2), Nothing, rdr.GetString(2))
                            mAccessTokenUtc = If(rdr.IsDBNull(3), Date.MinValue, rdr.GetDateTime(3))
                        Else
                            mRealmId = Nothing
                            mAccessToken = Nothing
                            mRefreshToken = Nothing
                            mAccessTokenUtc = Date.MinValue
                        End If
                    End Using
                End Using
                mLoaded = True
            End SyncLock
        End Sub

        ''' <summary>
        ''' Forgets the keys read so far; the next use reads them again.
        ''' </summary>
        Public Sub ResetTokens()
            SyncLock mLock
                mLoaded = False
            End SyncLock
        End Sub

        Public ReadOnly Property RealmId As String
            Get
                LoadKeys()
                If String.IsNullOrWhiteSpace(mRealmId) Then Throw New Exception("This database is not authorized for QBO.")
                Return mRealmId
            End Get
        End Property

        Public ReadOnly Property RefreshToken As String
            Get
                LoadKeys()
                Return mRefreshToken
            End Get
        End Property

        ''' <summary>
        ''' A token good for at least five more minutes.
        ''' </summary>
        Public ReadOnly Property AccessToken As String
            Get
                Dim realm As String = RealmId
                If mAccessTokenUtc <= Date.UtcNow.AddMinutes(5) Then
                    If mTokenClient.IsDesignatedClient Then
                        CylerexQboWebCommunicationsEx.RefreshKeysFromServer(realm, mRefreshToken)
                    End If
                    ResetTokens()
                    LoadKeys()
                End If
                Return mAccessToken
            End Get
        End Property

        ''' <summary>
        ''' The QBO web service's page that connects this database to a QuickBooks Online company.
        ''' </summary>
        Public ReadOnly Property RedirectUrl As String
            Get
                Return $"{SSAPP_BASE_URL}/QboConnect.aspx"
            End Get
        End Property

        ''' <summary>
        ''' True when the company answers with the current keys.
        ''' </summary>
        Public Function TestQboConnection() As Boolean
            Try
                Return Not String.IsNullOrWhiteSpace(GetCompanyInfoInfo("OfferingSKU", QboDataService("75")))
            Catch ex As Exception
                If ex.Message = "This database is not authorized for QBO." Then Throw
                Return False
            End Try
        End Function

    End Module

    ''' <summary>
    ''' Exchanges with the QBO web service, which holds the app's QuickBooks Online keys and does the
    ''' sign-in with Intuit: the tokens of a connected realm, and their renewal.
    ''' </summary>
    Public Module CylerexQboWebCommunicationsEx

        ''' <summary>
        ''' Fetches the tokens the service got for realmId at sign-in and stores them.
        ''' </summary>
        Public Sub GetKeysFromServer(realmId As String)
            SaveKeys(Post("QboKeys.ashx", "realmId", realmId))
        End Sub

        ''' <summary>
        ''' Renews the access token with the refresh token and stores the new pair.
        ''' </summary>
        Public Sub RefreshKeysFromServer(realmId As String, refreshToken As String)
            Try
                SaveKeys(Post("QboRefresh.ashx", "realmId", realmId, "refreshToken", refreshToken))
                EventLog.LogQboTokenEvent($"Qbo tokens refreshed for realm {realmId}")
            Catch ex As Exception
                EventLog.LogQboTokenError(ex)
                Throw
            End Try
        End Sub

        Private Function Post(page As String, ParamArray keyValues() As String) As JObject
            System.Net.ServicePointManager.SecurityProtocol = TLSVersion
            Using wc As New System.Net.WebClient
                Dim form As New Specialized.NameValueCollection From {
                    {"callerId", CylerexQboWebCallerId},
                    {"securityKey", QboSecurityKey}}
                For i As Integer = 0 To keyValues.Length - 2 Step 2
                    form.Add(keyValues(i), keyValues(i + 1))
                Next
                Dim reply As Byte() = wc.UploadValues($"{SSAPP_BASE_URL}/{page}", "POST", form)
                Dim jo As JObject = JObject.Parse(Text.Encoding.UTF8.GetString(reply))
                If jo("error") IsNot Nothing Then Throw New Exception(jo("error").ToString)
                Return jo
            End Using
        End Function

        Private Sub SaveKeys(jo As JObject)
            Using db As Database = Get_Database()
                Using cmd As New SqlClient.SqlCommand(
                    "update dbo.tblQboKeysEx set AccessToken = @at, RefreshToken = @rt, ATutcDate = @atd, RTutcDate = @rtd where RealmId = @rid; " &
                    "if @@ROWCOUNT = 0 insert dbo.tblQboKeysEx (RealmId, AccessToken, RefreshToken, ATutcDate, RTutcDate) values (@rid, @at, @rt, @atd, @rtd);")
                    cmd.Parameters.AddWithValue("@rid", jo.Value(Of String)("realmId"))
                    cmd.Parameters.AddWithValue("@at", jo.Value(Of String)("accessToken"))
                    cmd.Parameters.AddWithValue("@rt", jo.Value(Of String)("refreshToken"))
                    cmd.Parameters.AddWithValue("@atd", jo.Value(Of Date)("accessTokenExpiresUtc"))
                    cmd.Parameters.AddWithValue("@rtd", jo.Value(Of Date)("refreshTokenExpiresUtc"))
                    db.Execute_NonQuery(cmd)
                End Using
            End Using
            QboEx.ResetTokens()
        End Sub

        ''' <summary>
        ''' "k1=v1&amp;k2=v2" from key, value pairs, each part URL-encoded.
        ''' </summary>
        Public Function QueryStringBuilder(ParamArray keyValues() As String) As String
            Dim parts As New List(Of String)
            For i As Integer = 0 To keyValues.Length - 2 Step 2
                parts.Add($"{Uri.EscapeDataString(keyValues(i))}={Uri.EscapeDataString(If(keyValues(i + 1), String.Empty))}")
            Next
            Return String.Join("&", parts)
        End Function

    End Module

    ''' <summary>
    ''' Maps between the front end's preferred send method and QuickBooks Online's preferred
    ''' delivery method ("Print", "Email" or "None").
    ''' </summary>
    Public Module qboUtility

        Public Function CYLEREXPreferredSendToQboPreferredDelivery(sendMethod As String) As String
            Select Case If(sendMethod, String.Empty).Trim.ToLowerInvariant
                Case "e-mail", "email"
                    Return "Email"
                Case "mail", "print"
                    Return "Print"
                Case Else
                    Return "None"
            End Select
        End Function

        Public Function QboPreferredDeliveryToCYLEREXPreferredSend(deliveryMethod As String) As String
            Select Case If(deliveryMethod, String.Empty).Trim.ToLowerInvariant
                Case "email"
                    Return "E-mail"
                Case "print"
                    Return "Mail"
                Case "none"
                    Return "None"
                Case Else
                    Return Nothing
            End Select
        End Function

    End Module

    ''' <summary>
    ''' The status QuickBooks Online gives an estimate (Estimate.TxnStatus).
    ''' </summary>
    Public Enum QboEstimateStatusEnum
        Pending
        Accepted
        Closed
        Rejected
    End Enum

End Namespace

''' <summary>
''' tblCustomer.CJobStatus of a customer or job taken from QuickBooks Online.
''' </summary>
Public Enum JobStatusType As Integer
    InProgress = 4
End Enum

''' <summary>
''' QuickBooks Online's TaxExemptionReasonId values that the code sets.
''' </summary>
Public Enum ExemptReason As Short
    Federal_Government = 1
End Enum
