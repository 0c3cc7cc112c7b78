Imports ObraVan.ObraVan.QuickBooks.QB_Export.QBStructures
Imports Intuit.Ipp.Data
Imports ObraVan.ObraVan.QuickBooks.QB_Export.SupportingFunctions
Imports System.IO
Imports Interop

Namespace ObraVan.QuickBooks
    ''' <summary>
    ''' Version targeting allows the QuickBooks objects to work with older versions
    ''' of QuickBooks when necessary.  For example, a single user can use this QBSession
    ''' object to target an in-house QuickBooks file running QuickBook's latest NetWare version
    ''' yet also target a Web Connected QuickBooks file running QB 2003.  Version targeting
    ''' works independently per instance of this QBSession object, so QB calls are automatically
    ''' typecast to be compatible with the targeted version.
    ''' </summary>
    Public Class QBSession
        Implements IDisposable
        Private _disposedValue As Boolean = False
        Private _qbSessMgr As QBFC16.QBSessionManager    'This object represents a single QuickBooks session.  QB sessions lock QuickBooks so that one user
        'querying or modifying QuickBooks will not conflict with another user's QuickBooks request.  Within a
        'session, a user opens multiple connections. 
        Private _qbPrefs As QBFC16.IPreferencesRet       'This object represents preferences within QuickBooks that apply to the individual user 
        'We use this object to see things like currency formatting defined within the user's QB.
        Private _sessionIsOpen As Boolean = False        'To keep track of the state of the QB session, that is, open or closed.
        Private _connectionIsOpen As Boolean = False     'To keep track of the state of the QB connection, that is, open or closed.

        'Version Targeting Properties
        Private _majorVersion As Integer = 0             'An integer representing the major version of the targeted quickbook set.
        Private _minorVersion As Integer = 0             'An integer representing the minor version of the targeted quickbook set.
        Private _qbFileName As String = String.Empty     'The name of your QB company file.  If no name is provided, then QB will target the open company.

        ''' <summary>
        ''' If set, overrides the default QB version that we will use.
        ''' </summary>
        Private OverrideQBFCVersion As Decimal? = Nothing

        Private Const c_QBAppName = "Smart Service™"
        ''' <summary>
        ''' This is the maximum possible QBFC version we expect that this software
        ''' should be compatible with.
        ''' </summary>
        Private Const DefaultMaxPossibleQBFCVersion As Decimal = 11D
        Private Const DistributedQBFCVersion As Decimal = 12D
        ''' <summary>
        '''  We expect that this software should be compatible with quickbooks - as of 7/2021 Pro 2021/Premier 2021/Enterprise 21.0
        ''' </summary>
        Public ReadOnly Property MaxPossibleQBFCVersion As Decimal
            Get
                If OverrideQBFCVersion Is Nothing Then
                    Return DefaultMaxPossibleQBFCVersion
                Else
                    Return OverrideQBFCVersion.Value
                End If
            End Get
        End Property
        Public Shared MaxListLength As Integer = 100000

        ''' <summary>
        ''' This constructor opens no session. The first Get_QB_Request_Object, Do_Requests or
        ''' Get_Current_Company_File call opens it. The override raises the version cap to 12 for
        ''' both the QBFC and the XML paths.
        ''' </summary>
        Public Sub New(useDistributedVersion As Boolean)
            If (useDistributedVersion) Then OverrideQBFCVersion = DistributedQBFCVersion
        End Sub
        ''' <summary>
        ''' Opens the session immediately, so COM errors from OpenConnection surface from the
        ''' constructor.
        ''' </summary>
        Public Sub New()
            open_session()
        End Sub

        ''' <summary>
        ''' The optional parameter to "Open_Session" allows you to select a specific company file to access.
        ''' However, at this time, you can explicitly choose the company file only if QuickBooks is the 
        ''' opened application.  In other words, you cannot specify a Company on a computer wherein 
        ''' QuickBooks has not yet been opened.  This applies only to single-user situations, and not
        ''' to multi-user mode situations, where you need to open a company file on a remote host computer.
        ''' However, this is a small inconvenience because there is a quick work-around.
        ''' </summary>
        ''' <param name="pQbFileName">The path and filename to open.</param>
        Public Sub New(pQbFileName As String)
            _qbFileName = pQbFileName

            ' The file name must be set before open_session, because BeginSession reads it.
            open_session()
        End Sub

        ''' <summary>
        ''' Open a connection and session with QuickBooks.  
        ''' Notice - this is designed to prompt the user when it's locked (i.e., not to mess with the timeout/race condition stuff).  
        ''' We also don't set a default company file (or ask the user to choose).  We'll use the one that's already open or
        ''' user has choosen in his/her preferences.
        ''' </summary>
        Private Sub open_session()
            'Create the session manager object
            If _qbSessMgr Is Nothing Then _qbSessMgr = New QBFC16.QBSessionManager()

            'Connect to QuickBooks and begin a session
            If Not _connectionIsOpen Then
                ' The flag is set only after OpenConnection returns, so a failed attempt is
                ' retried on the next call.
                _qbSessMgr.OpenConnection(String.Empty, c_QBAppName)
                _connectionIsOpen = True
            End If

            If Not _sessionIsOpen Then
                Try
                    ' An empty file name targets the company already open in QuickBooks, or the
                    ' one chosen in the user's preferences.
                    _qbSessMgr.BeginSession(_qbFileName, QBFC16.ENOpenMode.omDontCare)
                    _sessionIsOpen = True
                Catch ex As System.Runtime.InteropServices.COMException
                    'We were unable to open a company file.  QB will throw an error in 
                    'this case saying that the company file wasn't set up.  (IE - if the
                    'company file wasn't already opened and the user clicked "NO" to the 
                    'dialog that asked if they wanted to create one)
                    If ex.Message.Contains("Could not start QuickBooks") Then
                        _sessionIsOpen = False
                    Else
                        Throw
                    End If
                End Try
            End If

            With Me
                'Test for schema version
                If ._majorVersion = 0 Then get_Latest_QB_Version()
            End With
        End Sub
        Private _xmlConnectionIsOpen As Boolean = False     'To keep track of the state of the QB connection, that is, open or closed.
        Private _xmlSessionIsOpen As Boolean = False        'To keep track of the state of the QB session, that is, open or closed.
        Private _qbRequestProcessor As QBXMLRP2.RequestProcessor2    'This object represents a single QuickBooks connection.
        Private _xmlTicket As String
        Private _xmlVersion As String = "3.0"
        Private Sub open_xml_session()
            'Create the Request Processor object
            If _qbRequestProcessor Is Nothing Then _qbRequestProcessor = New QBXMLRP2.RequestProcessor2()

            'Connect to QuickBooks and begin a session
            If Not _xmlConnectionIsOpen Then
                _qbRequestProcessor.OpenConnection(c_QBAppName, c_QBAppName)
                _xmlConnectionIsOpen = True
            End If
            If Not _xmlSessionIsOpen Then
                ' The ticket must be passed to every ProcessRequest call and to EndSession, so it
                ' lives as long as the XML session.
                _xmlTicket = _qbRequestProcessor.BeginSession(String.Empty, QBXMLRP2.QBFileMode.qbFileOpenDoNotCare)
                _xmlSessionIsOpen = True

                Dim desiredData As String() = _qbRequestProcessor.Item(_xmlTicket)
                ' The last entry of the returned list is taken as the qbXML version string. It is
                ' capped below, so with a cap of 11 a value of "13.0" becomes "11.0".
                _xmlVersion = desiredData(desiredData.GetUpperBound(0))
                If CDec(_xmlVersion) > MaxPossibleQBFCVersion Then _xmlVersion = MaxPossibleQBFCVersion.ToString("F1")
            End If
        End Sub

        Private Sub get_Latest_QB_Version()
            Dim supportedVersions As QBFC16.IBSTRList
            Dim qbResponse As QBFC16.IMsgSetResponse
            Dim qbRequest As QBFC16.IMsgSetRequest
            Dim currentVersion As Decimal
            Dim highestVersion As Decimal
            ' If BeginSession gave up with "Could not start QuickBooks", _majorVersion stays 0.
            ' Every later open_session call then tries the session and this query again.
            If Not _sessionIsOpen Then Exit Sub
            With Me
                ' The request is built at version 1.0 because the target version is not known yet.
                ' It carries a single HostQuery, so only the first response is read.
                qbRequest = ._qbSessMgr.CreateMsgSetRequest("US", 1, 0)
                qbRequest.AppendHostQueryRq()
                qbResponse = ._qbSessMgr.DoRequests(qbRequest)
                supportedVersions = DirectCast(qbResponse.ResponseList.GetAt(0).Detail, QBFC16.IHostRet).SupportedQBXMLVersionList
                highestVersion = 0D

                For i = 0 To supportedVersions.Count - 1
                    currentVersion = Decimal.Parse(supportedVersions.GetAt(i))
                    If currentVersion > highestVersion Then highestVersion = currentVersion
                Next i
                ' Only the whole part is compared with the cap. With a cap of 11, a host listing
                ' 13.0 is lowered to 11, but 11.5 passes unchanged because Fix(11.5) is 11.
                If Fix(highestVersion) > MaxPossibleQBFCVersion Then highestVersion = MaxPossibleQBFCVersion

                ._majorVersion = Fix(highestVersion)
                ' Only the first decimal digit becomes the minor version. For example, 12.5 gives
                ' 12 and 5, 11 gives 11 and 0, and 2.15 gives 2 and 1.
                ._minorVersion = Fix((highestVersion - ._majorVersion) * 10)
            End With
        End Sub

        Public Function Get_QB_Request_Object() As QBFC16.IMsgSetRequest
            Dim output As QBFC16.IMsgSetRequest

            open_session()
            With Me
                output = ._qbSessMgr.CreateMsgSetRequest("US", ._majorVersion, ._minorVersion)
            End With

            ' With roeContinue, a failing request does not stop the ones after it in the same set.
            ' Get_Response only checks the first response, so callers sending several requests
            ' must check each one.
            output.Attributes.OnError = QBFC16.ENRqOnError.roeContinue

            Return output
        End Function

        Public Function Get_QB_XML_Request_Object() As Xml.XmlDocument
            open_xml_session()
            Dim strRequest As New System.Text.StringBuilder
            strRequest.AppendLine("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " ?>")
            ' open_xml_session runs first, so _xmlVersion already holds the host's capped version
            ' rather than the "3.0" default.
            strRequest.AppendLine("<?qbxml version=" & Chr(34) & _xmlVersion & Chr(34) & "?>")
            strRequest.AppendLine("<QBXML>")
            ' continueOnError matches roeContinue on the QBFC path. The message set is empty, and
            ' callers add their requests inside QBXMLMsgsRq.
            strRequest.AppendLine("  <QBXMLMsgsRq onError=" & Chr(34) & "continueOnError" & Chr(34) & ">")

            strRequest.AppendLine("  </QBXMLMsgsRq>")
            strRequest.AppendLine("</QBXML>")
            Dim xmldoc As New System.Xml.XmlDocument
            xmldoc.LoadXml(strRequest.ToString)
            Return xmldoc
        End Function

        Public Function Do_Requests(ByRef pRequestSet As QBFC16.IMsgSetRequest) As QBFC16.IMsgSetResponse
            open_session()
            Return _qbSessMgr.DoRequests(pRequestSet)
        End Function

        Public Function Get_Response(ByRef pRequestSet As QBFC16.IMsgSetResponse) As QBFC16.IResponse
            Get_Response = pRequestSet.ResponseList.GetAt(0)
            ' A nonzero status with severity "Info" is not treated as an error. Only the first
            ' response in the set is checked.
            If Get_Response.StatusCode <> 0 AndAlso Get_Response.StatusSeverity <> "Info" Then
                Throw New QBSessionException("Severity:  " & Get_Response.StatusSeverity & vbNewLine & Get_Response.StatusMessage)
            End If
        End Function

        ''' <summary>
        ''' This overload sends the request set itself, then applies the same status check as the
        ''' overload above.
        ''' </summary>
        Public Function Get_Response(ByRef pRequest As QBFC16.IMsgSetRequest) As QBFC16.IResponse
            With Do_Requests(pRequest)
                Get_Response = .ResponseList.GetAt(0)
            End With
            If Get_Response.StatusCode <> 0 And Get_Response.StatusSeverity <> "Info" Then
                Throw New QBSessionException("Severity:  " & Get_Response.StatusSeverity & vbNewLine & Get_Response.StatusMessage)
            End If
        End Function

        Public Function Get_Response_Detail(ByRef pRequest As QBFC16.IMsgSetRequest) As QBFC16.IQBBase
            Return Get_Response(pRequest).Detail
        End Function

        Public Function Do_XML_Requests(ByRef pXmlRequestDoc As Xml.XmlDocument) As Xml.XmlDocument
            open_xml_session()

            ' LoadXml throws if the reply is not well-formed XML.
            Dim qbXmlReceive As String = _qbRequestProcessor.ProcessRequest(_xmlTicket, pXmlRequestDoc.OuterXml)

            Dim xmldoc As New System.Xml.XmlDocument
            xmldoc.LoadXml(qbXmlReceive)

            Return xmldoc
        End Function

        Public Function Get_XML_Response(ByRef pXmlRequestDoc As Xml.XmlDocument) As Xml.XmlNode
            Dim output As Xml.XmlNode

            ' Walks QBXML, then QBXMLMsgsRs, then the first response element. If the set held no
            ' requests, output is Nothing and reading its Attributes throws.
            output = Do_XML_Requests(pXmlRequestDoc).DocumentElement.FirstChild.FirstChild
            Dim statusCode As Integer = 0
            Dim statusSeverity As String = String.Empty
            Dim statusMessage As String = String.Empty
            For Each nodeAttrib As Xml.XmlAttribute In output.Attributes
                ' Attribute names are matched without regard to case. If statusCode is missing it
                ' stays 0 and the node counts as success. A non-numeric code makes Integer.Parse
                ' throw.
                Select Case nodeAttrib.Name.ToLower
                    Case "statuscode"
                        statusCode = Integer.Parse(nodeAttrib.Value)
                    Case "statusseverity"
                        statusSeverity = nodeAttrib.Value
                    Case "statusmessage"
                        statusMessage = nodeAttrib.Value
                End Select
            Next
            If statusCode <> 0 And statusSeverity <> "Info" Then
                Throw New QBSessionException("QBXml Status Code " & statusCode & ", Severity:  " & statusSeverity & vbNewLine & statusMessage)
            End If

            Return output
        End Function

        Public Function Get_XML_Response_Detail(ByRef pXmlRequestDoc As Xml.XmlDocument) As Xml.XmlNodeList
            Return Get_XML_Response(pXmlRequestDoc).ChildNodes
        End Function

        Public Function Get_Current_Company_File() As String
            open_session()
            If _sessionIsOpen Then
                Return _qbSessMgr.GetCurrentCompanyFileName
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' On each path the session is ended before its connection is closed. Flags are cleared so
        ''' repeated calls do nothing and a later open_session reopens.
        ''' </summary>
        Public Sub Close_Connection()
            If _sessionIsOpen Then
                _qbSessMgr.EndSession()
                _sessionIsOpen = False
            End If
            If _connectionIsOpen Then
                _qbSessMgr.CloseConnection()
                _connectionIsOpen = False
            End If
            If _xmlSessionIsOpen Then
                _qbRequestProcessor.EndSession(_xmlTicket)
                ' Clearing the ticket keeps a stale ticket from being reused after EndSession.
                _xmlTicket = Nothing
                _xmlSessionIsOpen = False
            End If
            If _xmlConnectionIsOpen Then
                _qbRequestProcessor.CloseConnection()
                _xmlConnectionIsOpen = False
            End If
        End Sub

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me._disposedValue Then
                If disposing Then
                    ' Dispose other state (managed objects).
                End If

                ' Free your own state (unmanaged objects).
                ' Set large fields to null.
                If _qbSessMgr Is Nothing Then
                    _sessionIsOpen = False
                    _connectionIsOpen = False
                    ' Ends the XML session and connection, if any, before the processor is released.
                    Me.Close_Connection()
                    _qbRequestProcessor = Nothing
                Else
                    ' Ends both the QBFC and the XML sessions before the objects are released.
                    Me.Close_Connection()
                    _qbSessMgr = Nothing
                    _qbRequestProcessor = Nothing
                End If

            End If
            Me._disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Checks if the given QuickBook string is filled in or empty.  If output isfilled
        ''' in this function returns the filled in object, otherwise it will return
        ''' either the defaulted value (for string type) or nothing.
        ''' </summary>
        ''' <param name="pStringField">The string object you wish to test.</param>
        ''' <param name="pDefault">The object that you want returned if the string object
        '''     (pStringField) was not filled in.</param>
        Public Shared Function Get_QB_String(pStringField As QBFC16.IQBStringType, Optional pDefault As String = "") As String
            ' A null field, an empty field or a Nothing value all return pDefault.
            Get_QB_String = Nothing
            If Not pStringField Is Nothing Then
                If Not pStringField.IsEmpty() Then Get_QB_String = pStringField.GetValue
            End If
            If Get_QB_String Is Nothing Then Get_QB_String = pDefault
        End Function

        ''' <summary>
        ''' Checks if the given QuickBook boolean is filled in or empty.  If it is filled
        ''' in this function returns its value, otherwise it will return False.
        ''' </summary>
        ''' <param name="pBooleanField">The boolean object you wish to test.</param>
        Public Shared Function Get_QB_Boolean(pBooleanField As QBFC16.IQBBoolType) As Boolean
            ' A null or empty field returns False.
            Get_QB_Boolean = False
            If pBooleanField IsNot Nothing Then
                If Not pBooleanField.IsEmpty() Then Get_QB_Boolean = pBooleanField.GetValue()
            End If
            If Get_QB_Boolean = False Then Return False
        End Function

        ''' <summary>
        ''' Checks if the given QuickBook id is filled in or empty.  If it is filled
        ''' in this function returns its value, otherwise it will return an empty string.
        ''' </summary>
        ''' <param name="pIdField">The id object you wish to test.</param>
        Public Shared Function Get_QB_Id(pIdField As QBFC16.IQBIDType) As String
            ' A null or empty field returns an empty string, never Nothing.
            Get_QB_Id = Nothing
            If Not pIdField Is Nothing AndAlso Not pIdField.IsEmpty() Then Get_QB_Id = pIdField.GetValue
            If Get_QB_Id Is Nothing Then Get_QB_Id = String.Empty
        End Function

        ''' <summary>
        ''' Uses its own short-lived connection, separate from any instance. Any exception during
        ''' open or begin returns False.
        ''' </summary>
        Public Shared Function QuickBooks_Is_Open() As Boolean
            Dim output As Boolean = False
            Dim ticket As String = String.Empty
            Dim connectionIsOpen As Boolean = False
            Dim connection As QBXMLRP2.RequestProcessor2 = Nothing
            Try
                connection = New QBXMLRP2.RequestProcessor2()

                'Connect to QuickBooks and begin a session
                connection.OpenConnection(c_QBAppName, c_QBAppName)
                connectionIsOpen = True
                ticket = connection.BeginSession(String.Empty, QBXMLRP2.QBFileMode.qbFileOpenDoNotCare)
                output = True
            Catch
            Finally
                ' ticket starts as String.Empty, so the session is ended only when BeginSession
                ' actually returned a ticket.
                If ticket.Length > 0 Then connection.EndSession(ticket)
                ' The connection is closed only if OpenConnection succeeded.
                If connectionIsOpen Then connection.CloseConnection()
            End Try
            Return output
        End Function

        Public ReadOnly Property IsOpen() As Boolean
            Get
                ' Reflects the QBFC session only, not the XML session.
                Return _sessionIsOpen
            End Get
        End Property

    End Class

End Namespace
