''' <summary>
''' Parses comma-separated rows of user id, job date and customer id, then groups them into one
''' UserDate per user per date, numbered in date order. The constructor only validates and stores
''' the rows; Initialize must follow to look up each user's initials and build the groups.
''' GetUserNames fills Users first because GetOrderedUserJobs joins the rows against it.
''' StartEndLocations separately gets a user's start and end coordinates, either from stored
''' latitude and longitude or by geocoding the address.
''' </summary>
Public Class MultiTechData
    Private Db As MiroRia.Data.Database
    ''' <summary>
    ''' Keyed by the row's position in mapData, so the original input order can break ties when
    ''' sorting.
    ''' </summary>
    Private Raw As SortedList(Of Integer, Tuple(Of Integer, Date, Guid)) = New SortedList(Of Integer, Tuple(Of Integer, Date, Guid))
    Friend Users As SortedList(Of String, Integer) = New SortedList(Of String, Integer)
    Friend OrderedUserDates As SortedDictionary(Of Integer, UserDate) = New SortedDictionary(Of Integer, UserDate)
    ''' <summary>
    ''' Sums the stop counts of every group; the CurrentStops getter creates an empty list on
    ''' demand, so groups without stops add zero.
    ''' </summary>
    Friend Function TotalStopCount() As Integer
        Dim CurrentIdx As Integer
        For Each userDate As UserDate In OrderedUserDates.Values
            CurrentIdx += userDate.CurrentStops.Count
        Next
        TotalStopCount = CurrentIdx
    End Function
    Public Sub New(ByVal mapData() As String)
        Dim idx As Integer
        Dim delim As Char() = {","c}
        For Each row As String In mapData
            Dim cols() As String = row.Split(delim, StringSplitOptions.None)
            ' Rows must split into exactly three fields; "5,d,g,x" has four and throws before any
            ' field is parsed.
            If cols.Count <> 3 Then Throw New Exception("Invalid map data string.")
            Dim userId As Integer = cols(0).ToIntOrZero
            Dim jobDate As Date = cols(1).ToDateOrNothing
            Dim customerId As Guid = cols(2).ToGuidOrNothing
            ' A zero user id is rejected here, which GetOrderedUserJobs relies on when it starts
            ' with currentUser equal to zero.
            If userId = 0 Then Throw New Exception("Invalid UserId")
            If jobDate = Nothing Then Throw New Exception("Invalid Job Date")
            If customerId = Nothing Then Throw New Exception("Invalid CustomerId")
            Raw.Add(idx, New Tuple(Of Integer, Date, Guid)(userId, jobDate, customerId))
            idx += 1
        Next
    End Sub
    ''' <summary>
    ''' Db must be set before the two lookups run, and names must be loaded before jobs, because the
    ''' job query joins on Users.
    ''' </summary>
    Public Sub Initialize(ByVal pdb As MiroRia.Data.Database)
        Db = pdb
        GetUserNames()
        GetOrderedUserJobs()
    End Sub
    Private Sub GetUserNames()
        Dim distinctUsers = (From r In Raw.Values Group r By key = r.Item1 Into Group Select key)
        ' With no rows, Users stays empty and the later join yields no groups.
        If distinctUsers.Count = 0 Then Exit Sub
        Dim parmArray(distinctUsers.Count - 1) As String
        Dim cnt As Integer = -1
        Using cmd As New SqlClient.SqlCommand
            For Each uid As Integer In distinctUsers
                cnt += 1
                ' Builds one placeholder per distinct user, @u0, @u1 and so on, joined into the IN
                ' list below.
                parmArray(cnt) = String.Format("@u{0}", cnt)
                cmd.Parameters.AddWithValue(parmArray(cnt), uid)
            Next
            cmd.CommandText = String.Format("select UInitial, UserId from dbo.tblUser where UserId in ({0}) order by UInitial", String.Join(",", parmArray))
            Using reader As IDataReader = Db.Execute_DataReader(cmd, CommandBehavior.Default)
                While reader.Read
                    ' Keyed by initials, so two users returned with the same UInitial would make
                    ' Add throw.
                    Users.Add(reader.GetString(0), reader.GetInt32(1))
                End While
            End Using
        End Using
    End Sub
    Private Sub GetOrderedUserJobs()
        ' Rows whose user id was not returned by the lookup drop out of the join. Sorting by date,
        ' then initials, then input position keeps each user's jobs for a date together.
        Dim qryRaw = (From r In Raw
                      Join u In Users
                      On r.Value.Item1 _
                      Equals u.Value
                      Order By r.Value.Item2, u.Key, r.Key
                      Select job = r.Value,
                             usr = u.Key
                      )
        Dim currentUser As Integer = Nothing
        Dim currentJobDate As Date = Nothing
        Dim currentIdx As Integer = -1
        Dim currentParmIdx As Integer = -1
        Dim ud As UserDate = New UserDate
        For Each job In qryRaw
            ' For rows (5,d1,A), (7,d1,B) and (5,d1,C), with user 5 sorting before user 7 by
            ' initials, the order is A, C, B; group 0 holds user 5 with [A, C] and group 1 holds
            ' user 7 with [B].
            If currentUser <> job.job.Item1 OrElse currentJobDate <> job.job.Item2 Then
                currentUser = job.job.Item1
                currentJobDate = job.job.Item2
                ud = New UserDate(currentUser, currentJobDate, job.usr)
                currentParmIdx += 1
                currentIdx = 0
                OrderedUserDates.Add(currentParmIdx, ud)
            End If
            ' currentIdx restarts at zero for each new group, so customer ids fill positions 0, 1,
            ' 2 and so on.
            ud.AddCustId(currentIdx, job.job.Item3)
            currentIdx += 1
        Next
    End Sub
    ''' <summary>
    ''' Private, so instances can only come from the mapData constructor.
    ''' </summary>
    Private Sub New()
    End Sub
End Class

Public Class UserDate
    Friend Property RoutePath As List(Of ObraVan.Utilities.GeoCoordinates)
        Get
            ' Created on first read, so callers never get Nothing.
            If mRoutePath Is Nothing Then mRoutePath = New List(Of ObraVan.Utilities.GeoCoordinates)
            Return mRoutePath
        End Get
        Set(value As List(Of ObraVan.Utilities.GeoCoordinates))
            mRoutePath = value
        End Set
    End Property
    Friend Property CurrentStops As BingControlDataCodeList
        Get
            If mCurrentStops Is Nothing Then mCurrentStops = New BingControlDataCodeList
            Return mCurrentStops
        End Get
        Set(value As BingControlDataCodeList)
            mCurrentStops = value
        End Set
    End Property
    Private mCurrentStops As BingControlDataCodeList = Nothing
    Private mRoutePath As List(Of ObraVan.Utilities.GeoCoordinates) = Nothing
    Public UserId As Integer
    Public UInitial As String
    Public SchedDate As Date
    Public CustomerIds(-1) As Guid
    Public Sub New(ByVal uid As Integer, ByVal sDate As Date, ByVal uinit As String)
        UserId = uid
        SchedDate = sDate
        UInitial = uinit
    End Sub
    Public Sub New()
    End Sub
    Public Sub AddCustId(ByVal idx As Integer, ByVal custId As Guid)
        ' Grows the array to idx + 1 elements while keeping the earlier entries; callers pass
        ' consecutive indexes starting at zero.
        ReDim Preserve CustomerIds(idx)
        CustomerIds(idx) = custId
    End Sub
End Class

Public Class StartEndLocations
    Public bcaStart As BingCustomerAddress
    Public bcaEnd As BingCustomerAddress
    Public geoStart As ObraVan.Utilities.GeoCoordinates
    Public geoEnd As ObraVan.Utilities.GeoCoordinates
    Public startCompany As String
    Public endCompany As String
    Public Shared Function Factory(ByVal db As MiroRia.Data.Database, ByVal userId As Integer, Optional ByVal sessionKey As String = Nothing) As StartEndLocations
        ' Only the first row of the view's result is read below.
        Dim sql As String = String.Format("select * from dbo.vwUserMapAddressEx where SchedUserId = {0};", userId.ToString)
        Dim dt As DataTable = db.Execute_DataTable(sql)
        If dt Is Nothing OrElse dt.Rows Is Nothing OrElse dt.Rows.Count = 0 Then Throw New Exception(String.Format("Unable to read home/office address.  (UserId: {0})", userId.ToString))
        Dim sel As New StartEndLocations()
        Dim blStart As BingLocation = Nothing
        Dim blEnd As BingLocation = Nothing
        Dim address As String = Nothing
        ' A zero flag means no stored coordinates, so the start address is geocoded with
        ' sessionKey; only in that case is bcaStart filled.
        If MySmart.RowInt(dt.Rows(0), "startHasLatLon") = 0 Then
            address = MySmart.RowStr(dt.Rows(0), "startAddress1").AddressLineExA(MySmart.RowStr(dt.Rows(0), "startAddress2"), MySmart.RowStr(dt.Rows(0), "startAddress3"))
            sel.bcaStart = New BingCustomerAddress(address, MySmart.RowStr(dt.Rows(0), "startCity"), MySmart.RowStr(dt.Rows(0), "startState"), MySmart.RowStr(dt.Rows(0), "startZip"))
            blStart = New BingLocation(sel.bcaStart, False)
            sel.geoStart = blStart(sessionKey)
        Else
            sel.geoStart = New ObraVan.Utilities.GeoCoordinates With {.Latitude = MySmart.RowDec(dt.Rows(0), "startLatitude"), .Longitude = MySmart.RowDec(dt.Rows(0), "startLongitude")}
        End If
        ' The end point follows the same rule, independently of the start.
        If MySmart.RowInt(dt.Rows(0), "endHasLatLon") = 0 Then
            address = MySmart.RowStr(dt.Rows(0), "endAddress1").AddressLineExA(MySmart.RowStr(dt.Rows(0), "endAddress2"), MySmart.RowStr(dt.Rows(0), "endAddress3"))
            sel.bcaEnd = New BingCustomerAddress(address, MySmart.RowStr(dt.Rows(0), "endCity"), MySmart.RowStr(dt.Rows(0), "endState"), MySmart.RowStr(dt.Rows(0), "endZip"))
            blEnd = New BingLocation(sel.bcaEnd, False)
            sel.geoEnd = blEnd(sessionKey)
        Else
            sel.geoEnd = New ObraVan.Utilities.GeoCoordinates With {.Latitude = MySmart.RowDec(dt.Rows(0), "endLatitude"), .Longitude = MySmart.RowDec(dt.Rows(0), "endLongitude")}
        End If
        ' Coordinates of exactly 0,0 count as a failed lookup, as does Nothing.
        If sel.geoStart Is Nothing OrElse (sel.geoStart.Latitude = 0 AndAlso sel.geoStart.Longitude = 0) Then Throw New Exception(String.Format("Unable to retrieve starting home/office address geocode.  (UserId: {0})", userId.ToString))
        If sel.geoEnd Is Nothing OrElse (sel.geoEnd.Latitude = 0 AndAlso sel.geoEnd.Longitude = 0) Then Throw New Exception(String.Format("Unable to retrieve ending home/office address geocode.  (UserId: {0})", userId.ToString))
        sel.startCompany = MySmart.RowStr(dt.Rows(0), "startCompany")
        sel.endCompany = MySmart.RowStr(dt.Rows(0), "endCompany")
        Return sel
    End Function
    ''' <summary>
    ''' Private, so instances come only from Factory.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
