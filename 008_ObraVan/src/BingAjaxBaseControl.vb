Imports SSSettings

Public Class BingAjaxBaseControl
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Suspends layout and shows the wait cursor; call EndCursorLayout afterwards so each
    ''' SuspendLayout is matched by a ResumeLayout, because WinForms keeps layout suspended until
    ''' the calls balance. Any exception is swallowed.
    ''' </summary>
    Protected Overridable Sub BeginCursorLayout()

        Try
            SuspendLayout()
            Cursor = Cursors.WaitCursor
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of BeginCursorLayout: resumes layout and restores the default cursor, swallowing
    ''' any exception so a failure here never escapes to the caller.
    ''' </summary>
    Protected Overridable Sub EndCursorLayout()

        Try
            ResumeLayout()
            Cursor = Cursors.Default
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Opens the main database only if none is set yet, and the temp database only when a
    ''' connection string has been supplied, so calling this again keeps existing instances. Factory
    ''' assigns TempDbConnectionString before calling this, which is why that assignment must come
    ''' first.
    ''' </summary>
    Friend Overridable Sub Initialize()
        If Db Is Nothing Then
            Db = My.MyExtensions.Get_Database()

        End If
        If TmpDb Is Nothing Then
            If Not String.IsNullOrEmpty(TempDbConnectionString) Then
                TmpDb = My.MyExtensions.GetAccessTempDatabase(TempDbConnectionString)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each database is disposed inside its own Try, so an exception while disposing Db still lets
    ''' TmpDb be disposed.
    ''' </summary>
    Private Sub BingAjaxBaseControl_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            If Db IsNot Nothing Then
                Db.Dispose()
            End If
        Catch
        End Try
        Try
            If TmpDb IsNot Nothing Then
                TmpDb.Dispose()
            End If
        Catch
        End Try

    End Sub

    Public Enum MultiTechMapLoadOption
        NoLoad
        Selected
        HighlightSelected
        All
    End Enum
    ''' <summary>
    ''' Declared WithEvents so derived controls can handle the parent's events with Handles clauses;
    ''' Factory assigns it.
    ''' </summary>
    Protected WithEvents ParentControl As SmartRoutesComControl = Nothing
    Friend TempDbConnectionString As String
    Public Enum CurrentStopsOption
        Ignore
        Keep
        Reload
    End Enum
    ''' <summary>
    ''' Overridable hook with an empty default body; a call with no argument passes
    ''' CurrentStopsOption.Ignore.
    ''' </summary>
    Public Overridable Sub ShowData(Optional StopsOption As CurrentStopsOption = CurrentStopsOption.Ignore)

    End Sub



    Public Overridable Sub CompleteData()

    End Sub

    Public Overridable Sub ReceiveMsg(msgType As Integer)

    End Sub


    Public Overridable Sub TestIfPageIsLoaded()

    End Sub

    Public Overridable Sub LoadTestResponse(isLoaded As String)

    End Sub

    ''' <summary>
    ''' Because of the Conditional attribute, calls to this method are dropped from builds that do
    ''' not define DEBUG.
    ''' </summary>
    <Conditional("DEBUG")>
    Public Sub ShowMsg(msg As String)
    End Sub

    ''' <summary>
    ''' An SSException shows only its Message, while any other exception shows ToString, which adds
    ''' the type name and stack trace. An error raised while showing the box is swallowed.
    ''' </summary>
    Public Sub ShowError(ex As Exception)
        Try
            Dim msg As String
            If TypeOf (ex) Is SSException Then
                msg = ex.Message
            Else
                msg = ex.ToString
            End If
            My.MyExtensions.MsgBox(msg, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Both databases are opened by Initialize and disposed in the Disposed handler, so the control
    ''' owns them for its lifetime.
    ''' </summary>
    Friend TmpDb As MiroRia.Data.Database = Nothing
    Friend Db As MiroRia.Data.Database = Nothing
    Friend UserId As Integer
    Friend AccessHWnd As Integer
    Friend ControlName As String = Nothing

    Friend CustomerId As Guid = Nothing
    Friend CustomerIds As List(Of Guid) = Nothing
    ''' <summary>
    ''' Builds a control from ctlName; a name matching no case returns Nothing and skips all setup
    ''' and Initialize. A negative uid is clamped to 0, so -5 becomes 0.
    ''' </summary>
    Public Shared Function Factory(ByVal tmpDbConnectStr As String, ByVal uid As Integer, ByVal hwnd As Integer, ByVal ctlName As String,
                            ByVal parentCtl As SmartRoutesComControl, customerId As String,
                            tempPrintWOTableName As String) As BingAjaxBaseControl
        If uid < 0 Then uid = 0
        Dim newCtl As BingAjaxBaseControl = Nothing
        Select Case ctlName
            Case "Office Work Orders"
                ' Throws only when both the table name and the connection string are blank; either
                ' one alone is enough to continue.
                If String.IsNullOrWhiteSpace(tempPrintWOTableName) AndAlso String.IsNullOrWhiteSpace(tmpDbConnectStr) Then
                    Throw New Exception("Missing temporary database connection string or temp table name.")
                End If
                newCtl = New BingAjaxControl


            Case "Advanced Routing"

                If String.IsNullOrWhiteSpace(tmpDbConnectStr) Then
                    Throw New Exception("Missing temporary database connection string.")
                End If
                newCtl = New BingAjaxControl

            Case "Customer Map"
                Dim gid = My.MyExtensions.StringToGuid(customerId)
                ' Nothing for a Guid is Guid.Empty, so this rejects any result equal to the empty
                ' Guid.
                If gid = Nothing Then
                    Throw New Exception("Invalid customer Id.")
                End If
                newCtl = New BingAjaxControl
                newCtl.CustomerId = gid
            Case "Route Map"
                If String.IsNullOrWhiteSpace(customerId) Then
                    Throw New Exception("Invalid customer Ids.")
                End If
                newCtl = New BingAjaxControl
                ' A list such as "id1,id2" splits into two parts and sets the list capacity to 2.
                ' Each part goes to New Guid, which throws FormatException on a malformed or empty
                ' part, for example one left by a trailing comma.
                Dim sIds() As String = Split(customerId, ",")
                newCtl.CustomerIds = New List(Of Guid)(sIds.GetLength(0))
                For Each sId As String In sIds
                    newCtl.CustomerIds.Add(New Guid(sId))
                Next

        End Select


        ' Settings are copied before Initialize runs, because Initialize reads
        ' TempDbConnectionString to decide whether to open the temp database.
        If newCtl IsNot Nothing Then
            newCtl.ParentControl = parentCtl
            newCtl.TempDbConnectionString = tmpDbConnectStr
            newCtl.UserId = uid
            newCtl.AccessHWnd = hwnd
            newCtl.ControlName = ctlName
            newCtl.TempPrintWOTableName = tempPrintWOTableName
            newCtl.Initialize()
        End If


        Return newCtl

    End Function
    Friend TempPrintWOTableName As String


End Class

''' <summary>
''' Holds one map point: its coordinates, display name, customer id, optional address, route role,
''' and driving and job durations.
''' </summary>
Public Class BingControlDataCode
    Public GCord As ObraVan.Utilities.GeoCoordinates
    Public CName As String
    Public IsOffice As Boolean
    Public CustId As Guid
    Public DrivingMiles As Decimal
    Public DrivingMinutes As Integer
    Public Overrides Function ToString() As String
        Dim sAddress As String = String.Empty
        If BCAddress IsNot Nothing Then
            sAddress = BCAddress.TerseAddressString
        End If
        ' Format indexes are positional, so {6} and {7} print IsRouteStart and IsRouteEnd ahead of
        ' the coordinates in {2}. An address is printed only when BCAddress is set.
        Return String.Format("Name: {0}, CustId: {1}, IsStart: {6}, IsEnd: {7} ({2}) mi: {3} min: {4} Addr: {5}", CName.ToStringOrEmpty, CustId.ToString, GCord.ToString, DrivingMiles.ToString, DrivingMinutes.ToString, sAddress, IsRouteStart, IsRouteEnd)
    End Function
    Public ReadOnly Property CNameWithCords As String
        Get
            Dim u As String = If(String.IsNullOrWhiteSpace(CName), "(n/a)", CName)
            ' A blank name prints "(n/a)", and missing or zero coordinates print "n/a"; a blank
            ' name with zero coordinates gives "Name: (n/a) (n/a)".
            Dim gc As String = If(GCord Is Nothing OrElse GCord.IsZero, "n/a", GCord.ToString)
            Return String.Format("Name: {0} ({1})", u, gc)
        End Get

    End Property

    ''' <summary>
    ''' Both arguments must be non-null. Every scalar field must match first; after that, two
    ''' Nothing addresses count as equal, exactly one Nothing counts as unequal, and two set
    ''' addresses are compared on AddressLine, City, State, BingCountry and PostalCode.
    ''' </summary>
    Public Shared Function DataIsEqual(ob1 As BingControlDataCode, ob2 As BingControlDataCode) As Boolean
        'This must perform a deep check in case it was changed in Directions navigation
        If ob1.GCord = ob2.GCord AndAlso ob1.CName = ob2.CName AndAlso ob1.CustId = ob2.CustId AndAlso ob1.IsOffice = ob2.IsOffice AndAlso
                ob1.IsRouteStart = ob2.IsRouteStart AndAlso ob1.IsRouteEnd = ob2.IsRouteEnd AndAlso
                ob1.DrivingMiles = ob2.DrivingMiles AndAlso
                ob1.DrivingMinutes = ob2.DrivingMinutes AndAlso
                ob1.JobDurationMinutes = ob2.JobDurationMinutes Then
            If ob1.BCAddress Is Nothing And ob2.BCAddress Is Nothing Then
                Return True
            ElseIf ob1.BCAddress Is Nothing And ob2.BCAddress IsNot Nothing Then
                Return False
            ElseIf ob1.BCAddress IsNot Nothing And ob2.BCAddress Is Nothing Then
                Return False
            Else
                If ob1.BCAddress.AddressLine = ob2.BCAddress.AddressLine AndAlso
                        ob1.BCAddress.City = ob2.BCAddress.City AndAlso
                        ob1.BCAddress.State = ob2.BCAddress.State AndAlso
                        ob1.BCAddress.BingCountry = ob2.BCAddress.BingCountry AndAlso
                        ob1.BCAddress.PostalCode = ob2.BCAddress.PostalCode Then
                    Return True

                End If
            End If
        End If
        Return False
    End Function

    Public BCAddress As BingCustomerAddress = Nothing
    ''' <summary>
    ''' None of the constructors sets DrivingMiles or DrivingMinutes, so those stay 0 until
    ''' assigned. This overload also leaves CustId as Guid.Empty.
    ''' </summary>
    Public Sub New(gc As ObraVan.Utilities.GeoCoordinates, cname As String, bca As BingCustomerAddress, isOffice As Boolean,
                   isRouteStart As Boolean, isRouteEnd As Boolean)
        GCord = gc
        Me.CName = cname
        Me.IsOffice = isOffice
        Me.IsRouteStart = isRouteStart
        Me.IsRouteEnd = isRouteEnd
        BCAddress = bca
    End Sub

    Public Sub New(gc As ObraVan.Utilities.GeoCoordinates, cname As String, bca As BingCustomerAddress, isOffice As Boolean,
                   isRouteStart As Boolean, isRouteEnd As Boolean,
                   id As Guid)
        GCord = gc
        Me.CName = cname
        Me.IsOffice = isOffice
        Me.IsRouteStart = isRouteStart
        Me.IsRouteEnd = isRouteEnd
        CustId = id
        BCAddress = bca
    End Sub

    ''' <summary>
    ''' This overload leaves BCAddress as Nothing, so ToString prints an empty address for it.
    ''' </summary>
    Public Sub New(gc As ObraVan.Utilities.GeoCoordinates, cname As String, isOffice As Boolean,
                   isRouteStart As Boolean, isRouteEnd As Boolean,
                   id As Guid)
        GCord = gc
        Me.CName = cname
        Me.IsOffice = isOffice
        Me.IsRouteStart = isRouteStart
        Me.IsRouteEnd = isRouteEnd
        CustId = id

    End Sub


    Public Sub New(gc As ObraVan.Utilities.GeoCoordinates, cname As String, bca As BingCustomerAddress, isOffice As Boolean,
                   isRouteStart As Boolean, isRouteEnd As Boolean,
                   id As Guid, jobMinutes As Integer)
        GCord = gc
        Me.CName = cname
        Me.IsOffice = isOffice
        Me.IsRouteStart = isRouteStart
        Me.IsRouteEnd = isRouteEnd
        CustId = id
        JobDurationMinutes = jobMinutes
        BCAddress = bca
    End Sub


    ''' <summary>
    ''' This field is set only by the overload that takes jobMinutes and is otherwise 0; DataIsEqual
    ''' includes it in the comparison.
    ''' </summary>
    Public JobDurationMinutes As Integer

    Public IsRouteStart As Boolean
    Public IsRouteEnd As Boolean
End Class
