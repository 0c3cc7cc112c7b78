' Reschedules an ordered set of routed customer stops onto successive working days and writes each
' stop's new date, start minute and end minute back to the tmpAdvancedRouting table in a temporary
' Access database. The constructor stores the scheduling settings and opens both databases.
' Initialize then loads the included rows and decides whether original job lengths apply. After
' that, one of the FixedEndTimePerDay or FixedStopsPerDay overloads walks the stops in order and
' calls UpdateTmpDb once per stop. Day rollovers go through IncrementJobDate, which can skip
' weekends, and drive times at the start of a later day come from GetDriveTimeTwoPoints. All times
' are minutes after midnight, and stop ends are capped at 1439.
Option Explicit On

Imports System.Data.OleDb
Imports MiroRia.Extensions
Imports ObraVan.ObraVan.Utilities
''' <summary>
''' The FullTrust Demand requires every caller in the stack to hold full trust before members run,
''' and ComVisible exposes the class to COM clients.
''' </summary>
<Security.Permissions.PermissionSet(Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class AdvancedRouting
    Implements IDisposable

    ''' <summary>
    ''' The main application database is opened in the constructor and is released here only by
    ''' Dispose.
    ''' </summary>
    Private db As MiroRia.Data.Database = Nothing
    ''' <summary>
    ''' The temporary Access database holds tmpAdvancedRouting; Initialize reads from it and every
    ''' UpdateTmpDb call writes to it.
    ''' </summary>
    Private tmpdb As MiroRia.Data.Database = Nothing

    Private accessHWnd As Integer = 0
    ''' <summary>
    ''' Fixed visit length in minutes; per the comments below, -1 means each job keeps its original
    ''' length (see Initialize and VisitDurationMinutes).
    ''' </summary>
    Private jobTimeMinutes As Integer = 0
    Private startDate As Date = Nothing
    ''' <summary>
    ''' These bound the working day in minutes after midnight, e.g. 480 and 1020 for 8:00 to 17:00,
    ''' and every new day restarts at startTimeMinutes.
    ''' </summary>
    Private startTimeMinutes As Integer = 0
    Private endTimeMinutes As Integer = 0
    ''' <summary>
    ''' Maximum number of stops on one day, read only by the FixedStopsPerDay overloads.
    ''' </summary>
    Private stopsPerDay As Integer = 0
    ''' <summary>
    ''' When this is False and jobTimeMinutes is -1, Initialize switches VisitDurationMinutes to
    ''' original job durations.
    ''' </summary>
    Friend UseNumStopsPerDay As Boolean = False
    ''' <summary>
    ''' When False, IncrementJobDate never returns a Saturday or Sunday.
    ''' </summary>
    Private includeWeekends As Boolean = False
    ''' <summary>
    ''' Selects the branch in each scheduling method: True adds routed drive minutes before each
    ''' stop, and False places stops back to back.
    ''' </summary>
    Friend IncludeDriveTime As Boolean = False
    Friend RouteByZip As Boolean = False
    ''' <summary>
    ''' Reads only rows flagged Include = -1, which is how Access stores True, joined to each
    ''' customer's original SchedStart and SchedEnd.
    ''' </summary>
    Private Const tmpRsSql As String = "SELECT r.SchedUserId, c.CustomerId, c.SchedStart, c.SchedEnd, c.CName FROM tmpAdvancedRouting AS r INNER JOIN tblAdvRoutingCustomer AS c ON r.CustomerId = c.CustomerId WHERE r.Include = -1"
    ''' <summary>
    ''' Filled by Initialize; each row is one included customer with its SchedUserId and original
    ''' times, the input that VisitDurationMinutes reads.
    ''' </summary>
    Friend TmpRs As DataTable = Nothing
    ''' <summary>
    ''' Set only by Initialize; until then VisitDurationMinutes returns jobTimeMinutes.
    ''' </summary>
    Private useOriginalJobDuration As Boolean
    Private userId As Integer = 0
    ''' <summary>
    ''' Supplies OutputLegs, OutputLocations and InputLocations to the parameterless scheduling
    ''' overloads, so it must be assigned before they run.
    ''' </summary>
    Friend RealRoad As RSRealRoad = Nothing
    ''' <summary>
    ''' Sentinel location name for the route origin; together with EndName, it marks entries the
    ''' scheduling loops skip instead of writing to the table.
    ''' </summary>
    Friend Const StartName As String = "00000000-0000-0000-0000-000000000000"
    ''' <summary>
    ''' Guid forms of the two sentinels, compared against BingControlDataCode.CustId in the
    ''' list-based overloads.
    ''' </summary>
    Private StartNameGuid As Guid = New Guid(StartName)
    Friend Const EndName As String = "10000000-0000-0000-0000-000000000001"
    Private EndNameGuid As Guid = New Guid(EndName)
    ''' <summary>
    ''' Makes GetDriveTimeTwoPoints request the route in km instead of mi.
    ''' </summary>
    Friend ThisIsCanada As Boolean = False
    ''' <summary>
    ''' Provides the session key GetDriveTimeTwoPoints hands to BingRoute, so it must be set
    ''' whenever drive time is included.
    ''' </summary>
    Friend MyBingAjaxControl As BingAjaxControl = Nothing

    ''' <summary>
    ''' Places stops from a BingControlDataCodeList in list order, filling each day until a stop
    ''' would finish after endTimeMinutes. Each stop uses its own JobDurationMinutes, so the fixed
    ''' jobTimeMinutes field plays no part here.
    ''' </summary>
    Friend Sub FixedEndTimePerDay(currentStops As BingControlDataCodeList)

        ' Dos cases implemented here
        ' 1. UseNumStopsPerDay false and jobTimeMinutes gt 0 - a fixed job duration time intended for very short fixed length
        '    jobs
        ' 2. UseNumStopsPerDay false and jobTimeMinutes eq -1 - the job time is the original job time length.
        '    In this situations the job may have varying lengths.

        Dim currDate As Date = Me.startDate
        ' currStart is the minute the next stop may begin, before drive time; sdpd counts stops
        ' placed on the current day, and currDay counts days starting at 1.
        Dim currStart As Integer = Me.startTimeMinutes
        Dim currEnd As Integer
        Dim sdpd As Integer = 0
        Dim currDay As Integer = 1
        Dim i As Integer
        Dim driveTime As Integer
        Dim removeCurrentStop As Boolean
        ' The origin stop, taken from the head of the list; its coordinates seed the drive to the
        ' first stop of every later day.
        Dim prt As BingControlDataCode = Nothing

        If Me.IncludeDriveTime Then
            ' Section for real SR RoadStop Route Optimzation

            For i = 0 To currentStops.Count - 1

                Dim cStop As BingControlDataCode = currentStops(i)
                ' A start or end sentinel is recognized only at the first and last positions;
                ' anywhere else it is scheduled like a customer.
                If i = 0 Then
                    If cStop.CustId = StartNameGuid OrElse cStop.CustId = EndNameGuid Then
                        prt = cStop
                        Continue For
                    End If
                End If

                If i = (currentStops.Count - 1) AndAlso (cStop.CustId = StartNameGuid OrElse cStop.CustId = EndNameGuid) Then
                    Continue For
                End If

                sdpd += 1
                removeCurrentStop = False

                ' A day's first stop always starts from startTimeMinutes, including after a forced
                ' rollover that set sdpd back to 0.
                If sdpd = 1 Then currStart = startTimeMinutes

                ' On day one the list's own DrivingMinutes from the previous stop apply; on later
                ' days the first stop is reached from the origin, so Bing is queried afresh.
                If sdpd = 1 AndAlso currDay > 1 Then
                    driveTime = Convert.ToInt32(Me.GetDriveTimeTwoPoints(prt.GCord.Latitude, prt.GCord.Longitude, cStop.GCord.Latitude, cStop.GCord.Longitude))
                Else
                    driveTime = Convert.ToInt32(cStop.DrivingMinutes.RoundToNearest(5))
                End If

                Dim cStopJobDurationMinutes As Integer = cStop.JobDurationMinutes
                ' Example with a 480 to 1020 window: currStart 960, drive 20 and job 60 give 1040,
                ' which is past 1020, so a stop that is not first moves to the next working day at
                ' 480, with its drive recomputed from the origin.
                If (currStart + driveTime + cStopJobDurationMinutes) > Me.endTimeMinutes Then
                    ' A stop that overruns even as the day's first stop cannot fit on any day. It
                    ' is still written, at startTimeMinutes plus its drive, and the date then
                    ' advances so the next stop opens a fresh day.
                    If sdpd = 1 Then
                        removeCurrentStop = True
                    Else
                        currDay += 1
                        sdpd = 1
                        currStart = startTimeMinutes
                        driveTime = Convert.ToInt32(GetDriveTimeTwoPoints(prt.GCord.Latitude, prt.GCord.Longitude, cStop.GCord.Latitude, cStop.GCord.Longitude))
                        currDate = Me.IncrementJobDate(currDate)
                    End If
                End If
                ' The recorded start is the arrival time currStart + driveTime, and the end is
                ' capped at 1439, i.e. 23:59.
                currEnd = Math.Min(currStart + driveTime + cStopJobDurationMinutes, 1439)
                Me.UpdateTmpDb(currDate, currStart + driveTime, currEnd, cStop.CustId)

                If removeCurrentStop Then
                    currDate = Me.IncrementJobDate(currDate)
                    currDay += 1
                    ' Setting sdpd to 0 makes the next stop count as the first of the new day.
                    sdpd = 0
                Else
                    ' The next stop can begin only after this one's drive and job time have
                    ' elapsed.
                    currStart = currStart + driveTime + cStopJobDurationMinutes
                End If
            Next


        Else
            ' section for straight line distance

            For i = 0 To currentStops.Count - 1

                ' In this branch, sentinels are skipped at any position and no drive time is
                ' added.
                Dim cStop As BingControlDataCode = currentStops(i)
                If cStop.CustId = StartNameGuid OrElse cStop.CustId = EndNameGuid Then
                    Continue For
                End If

                ' This local shadows the jobTimeMinutes field, so each stop's own duration is
                ' used.
                Dim jobTimeMinutes As Integer = cStop.JobDurationMinutes
                ' Example: a 480 to 1020 window and a 600-minute job at day start give 1080 >
                ' 1020, so the stop is flagged as unable to fit on any day.
                removeCurrentStop = IIf(currStart = startTimeMinutes AndAlso (startTimeMinutes + jobTimeMinutes) > endTimeMinutes, True, False)

                ' Example: currStart 990 and a 60-minute job would end at 1050, so the stop moves
                ' to the next working day at startTimeMinutes.
                If (currStart + jobTimeMinutes) > Me.endTimeMinutes AndAlso removeCurrentStop = False Then

                    ' There is an interaction here with startTime of the day
                    currStart = startTimeMinutes
                    currDate = Me.IncrementJobDate(currDate)

                End If

                currEnd = Math.Min(currStart + jobTimeMinutes, 1439)
                ' The straight-line branch records currStart itself as the start, since no travel
                ' precedes the visit.
                Me.UpdateTmpDb(currDate, currStart, currEnd, cStop.CustId)

                If removeCurrentStop Then
                    ' by incrementing current date, the current stop pointer is incremented and we either move to next stop or
                    ' the loop termianates

                    currDate = Me.IncrementJobDate(currDate)
                Else
                    currStart = currStart + jobTimeMinutes

                End If

            Next

        End If

    End Sub
    ''' <summary>
    ''' Walks the list the same way as FixedEndTimePerDay, but a day closes when sdpd exceeds
    ''' stopsPerDay or a stop would end after 1439 rather than after endTimeMinutes. Every stop
    ''' takes the fixed jobTimeMinutes field as its length.
    ''' </summary>
    Friend Sub FixedStopsPerDay(currentStops As BingControlDataCodeList)

        Dim currDate As Date = Me.startDate
        Dim currStart As Integer = Me.startTimeMinutes
        Dim currEnd As Integer
        Dim sdpd As Integer = 0
        Dim currDay As Integer = 1
        Dim i As Integer
        Dim removeCurrentStop As Boolean
        Dim driveTime As Integer
        Dim prt As BingControlDataCode = Nothing

        If Me.IncludeDriveTime Then
            ' Section for real SR RoadStop Route Optimzation

            For i = 0 To currentStops.Count - 1

                Dim cStop As BingControlDataCode = currentStops(i)
                If i = 0 Then
                    If cStop.CustId = StartNameGuid OrElse cStop.CustId = EndNameGuid Then
                        prt = cStop
                        Continue For
                    End If
                End If

                If i = (currentStops.Count - 1) AndAlso (cStop.CustId = StartNameGuid OrElse cStop.CustId = EndNameGuid) Then
                    Continue For
                End If

                sdpd += 1
                removeCurrentStop = False

                If sdpd = 1 Then currStart = startTimeMinutes

                If sdpd = 1 AndAlso currDay > 1 Then
                    driveTime = Convert.ToInt32(GetDriveTimeTwoPoints(prt.GCord.Latitude, prt.GCord.Longitude, cStop.GCord.Latitude, cStop.GCord.Longitude))
                Else
                    driveTime = Convert.ToInt32(cStop.DrivingMinutes.RoundToNearest(5))
                End If

                ' Example with stopsPerDay 3: the fourth stop raises sdpd to 4, so it becomes stop
                ' 1 of the next working day, starting at startTimeMinutes plus a fresh drive from
                ' the origin.
                If sdpd > Me.stopsPerDay OrElse (currStart + driveTime + Me.jobTimeMinutes) > 1439 Then
                    ' With stopsPerDay at 0 or below, a day's first stop also lands here, so every
                    ' stop gets its own day.
                    If sdpd = 1 Then
                        removeCurrentStop = True
                    Else
                        currDay += 1
                        sdpd = 1
                        currStart = startTimeMinutes
                        driveTime = Convert.ToInt32(GetDriveTimeTwoPoints(prt.GCord.Latitude, prt.GCord.Longitude, cStop.GCord.Latitude, cStop.GCord.Longitude))
                        currDate = Me.IncrementJobDate(currDate)
                    End If
                End If

                ' Remember currEnd cannot exceed 23:59
                currEnd = Math.Min(currStart + driveTime + Me.jobTimeMinutes, 1439)
                UpdateTmpDb(currDate, currStart + driveTime, currEnd, cStop.CustId)

                If removeCurrentStop Then
                    currDate = Me.IncrementJobDate(currDate)
                    currDay += 1
                    sdpd = 0
                Else
                    currStart = currStart + driveTime + Me.jobTimeMinutes
                End If

            Next

        Else
            ' section for straight line distance
            Dim startAndEndAreSame As Boolean = IIf(startTimeMinutes + jobTimeMinutes > 1439, True, False)

            ' startAndEndAreSame is True when even one job started at startTimeMinutes would pass
            ' 1439. In that case the rollover test below is bypassed, and each stop is written at
            ' the day start and followed by its own date increment.
            For i = 0 To currentStops.Count - 1
                Dim cStop As BingControlDataCode = currentStops(i)
                If cStop.CustId = StartNameGuid OrElse cStop.CustId = EndNameGuid Then
                    Continue For
                End If
                sdpd += 1
                ' Example: start 480, job 30 and stopsPerDay 4 give stops at 480, 510, 540 and
                ' 570; the fifth raises sdpd to 5 and opens the next working day at 480.
                If sdpd > Me.stopsPerDay OrElse (currStart + Me.jobTimeMinutes) > 1439 Then
                    If Not startAndEndAreSame Then
                        sdpd = 1
                        currStart = startTimeMinutes
                        currDate = Me.IncrementJobDate(currDate)
                    End If
                End If
                currEnd = Math.Min(currStart + Me.jobTimeMinutes, 1439)
                UpdateTmpDb(currDate, currStart, currEnd, cStop.CustId)

                If startAndEndAreSame Then
                    sdpd = 0
                    currStart = startTimeMinutes
                    currDate = Me.IncrementJobDate(currDate)
                Else
                    currStart = currStart + Me.jobTimeMinutes
                End If

            Next

        End If
    End Sub

    ''' <summary>
    ''' Follows the same rules as the list-based FixedEndTimePerDay, but the stop order, drive times
    ''' and visit lengths come from RealRoad, and stops are identified by location name instead of
    ''' Guid.
    ''' </summary>
    Friend Sub FixedEndTimePerDay()
        ' Dos cases implemented here
        ' 1. UseNumStopsPerDay false and jobTimeMinutes gt 0 - a fixed job duration time intended for very short fixed length
        '    jobs
        ' 2. UseNumStopsPerDay false and jobTimeMinutes eq -1 - the job time is the original job time length.
        '    In this situations the job may have varying lengths.

        Dim currDate As Date = Me.startDate
        Dim currStart As Integer = Me.startTimeMinutes
        Dim currEnd As Integer
        Dim sdpd As Integer = 0
        Dim currDay As Integer = 1
        Dim i As Integer
        Dim removeCurrentStop As Boolean
        Dim driveTime As Integer
        ' The origin leg is the one leaving StartName; its From coordinates seed the drive to each
        ' later day's first stop.
        Dim rlOffice As RSRealRoadStopOpt.RouteLeg = Nothing

        If Me.IncludeDriveTime Then
            ' Section for real SR RoadStop Route Optimzation

            For i = 0 To Me.RealRoad.OutputLegs.Count - 1
                Dim rl As RSRealRoadStopOpt.RouteLeg = Me.RealRoad.OutputLegs(i)
                ' If the FromLocationName of the leg is the start locations then this leg is the start leg
                ' and nothing is required
                If rl.FromLocationName = AdvancedRouting.StartName Then
                    rlOffice = rl
                    Continue For
                Else

                    ' A non-start leg at index 0 means the route lacks its origin leg, and
                    ' OutputLegs(i - 1) below would have nothing to read.
                    If i = 0 Then Throw New Exception("Missing start leg from office/home.")
                    sdpd += 1

                    removeCurrentStop = False

                    If sdpd = 1 Then currStart = startTimeMinutes

                    If sdpd = 1 AndAlso currDay > 1 Then
                        driveTime = Convert.ToInt32(GetDriveTimeTwoPoints(rlOffice.FromLocationLatitude, rlOffice.FromLocationLongitude, rl.FromLocationLatitude, rl.FromLocationLongitude))
                    Else
                        ' A leg's FromLocationName is the stop being scheduled, so the drive into
                        ' it is the previous leg's DriveTime divided by 60 and passed through
                        ' RoundToNearest(5); for example, 1380 / 60 = 23 before rounding.
                        driveTime = Convert.ToInt32(CInt(Me.RealRoad.OutputLegs(i - 1).DriveTime / 60).RoundToNearest(5))
                    End If

                    ' The visit length is looked up per stop by matching LocationName in
                    ' InputLocations, so lengths may differ from stop to stop.
                    Dim jobTimeMinutes = Me.RealRoad.InputLocations.Find(Function(x) x.LocationName = rl.FromLocationName).VisitDurationInMinutes

                    If (currStart + driveTime + jobTimeMinutes) > Me.endTimeMinutes Then
                        If sdpd = 1 Then
                            removeCurrentStop = True
                        Else
                            currDate = Me.IncrementJobDate(currDate)
                            currDay += 1
                            sdpd = 1
                            currStart = Me.startTimeMinutes
                            driveTime = Convert.ToInt32(GetDriveTimeTwoPoints(rlOffice.FromLocationLatitude, rlOffice.FromLocationLongitude, rl.FromLocationLatitude, rl.FromLocationLongitude))
                        End If
                    End If

                    ' Remember currEnd cannot exceed 23:59
                    currEnd = Math.Min(currStart + driveTime + jobTimeMinutes, 1439)
                    ' The String overload of UpdateTmpDb turns the location name back into the
                    ' Guid customer key.
                    Me.UpdateTmpDb(currDate, currStart + driveTime, currEnd, rl.FromLocationName)

                    If removeCurrentStop Then
                        currDate = Me.IncrementJobDate(currDate)
                        currDay += 1
                        sdpd = 0
                    Else
                        currStart = currStart + driveTime + jobTimeMinutes
                    End If

                End If

            Next

        Else
            ' section for straight line distance

            For i = 0 To Me.RealRoad.OutputLocations.Count - 1

                ' The straight-line branch walks OutputLocations in their returned order, skips
                ' both sentinel names and ignores legs entirely.
                Dim rl As RSRealRoadStopOpt.Location = Me.RealRoad.OutputLocations(i)
                If rl.LocationName <> AdvancedRouting.StartName AndAlso rl.LocationName <> AdvancedRouting.EndName Then

                    Dim jobTimeMinutes = Me.RealRoad.InputLocations.Find(Function(x) x.LocationName = rl.LocationName).VisitDurationInMinutes

                    removeCurrentStop = IIf(currStart = startTimeMinutes AndAlso startTimeMinutes + jobTimeMinutes > endTimeMinutes, True, False)

                    If (currStart + jobTimeMinutes) > Me.endTimeMinutes AndAlso removeCurrentStop = False Then

                        currStart = startTimeMinutes
                        currDate = Me.IncrementJobDate(currDate)

                    End If

                    currEnd = Math.Min(currStart + jobTimeMinutes, 1439)
                    Me.UpdateTmpDb(currDate, currStart, currEnd, rl.LocationName)

                    If removeCurrentStop Then
                        ' by incrementing current date, the current stop pointer is incremented and we either move to next stop or
                        ' the loop termianates

                        currDate = Me.IncrementJobDate(currDate)
                    Else
                        currStart = currStart + jobTimeMinutes

                    End If

                End If

            Next

        End If
    End Sub

    ''' <summary>
    ''' The parameterless counterpart of FixedStopsPerDay(list): it takes order and drive times from
    ''' RealRoad legs, but uses the fixed jobTimeMinutes as every visit's length.
    ''' </summary>
    Friend Sub FixedStopsPerDay()
        Dim currDate As Date = Me.startDate
        Dim currStart As Integer = Me.startTimeMinutes
        Dim currEnd As Integer
        Dim sdpd As Integer = 0
        Dim currDay As Integer = 1
        Dim i As Integer
        Dim removeCurrentStop As Boolean
        Dim driveTime As Integer
        Dim rlOffice As RSRealRoadStopOpt.RouteLeg = Nothing

        If Me.IncludeDriveTime Then
            ' Section for real SR RoadStop Route Optimzation

            For i = 0 To Me.RealRoad.OutputLegs.Count - 1
                Dim rl As RSRealRoadStopOpt.RouteLeg = Me.RealRoad.OutputLegs(i)
                ' If the FromLocationName of the leg is the start locations then this leg is the start leg
                ' and nothing is required
                If rl.FromLocationName = AdvancedRouting.StartName Then
                    rlOffice = rl
                    Continue For
                Else

                    ' Besides a missing first leg, an origin leg with a blank FromLocationName
                    ' also aborts scheduling with this exception.
                    If i = 0 OrElse String.IsNullOrWhiteSpace(rlOffice.FromLocationName) Then Throw New Exception("Missing start leg from office/home.")
                    sdpd += 1

                    removeCurrentStop = False

                    If sdpd = 1 Then currStart = startTimeMinutes

                    If sdpd = 1 AndAlso currDay > 1 Then
                        driveTime = Convert.ToInt32(GetDriveTimeTwoPoints(rlOffice.FromLocationLatitude, rlOffice.FromLocationLongitude, rl.FromLocationLatitude, rl.FromLocationLongitude))
                    Else
                        driveTime = Convert.ToInt32(CInt(Me.RealRoad.OutputLegs(i - 1).DriveTime / 60).RoundToNearest(5))
                    End If

                    ' Example: stopsPerDay 2, currStart 600, drive 15 and job 45; the third stop
                    ' makes sdpd 3, so it rolls to the next working day even though 660 is far
                    ' below 1439.
                    If sdpd > Me.stopsPerDay OrElse (currStart + driveTime + Me.jobTimeMinutes) > 1439 Then
                        If sdpd = 1 Then
                            removeCurrentStop = True
                        Else
                            currDate = Me.IncrementJobDate(currDate)
                            currDay += 1
                            sdpd = 1
                            currStart = startTimeMinutes
                            driveTime = Convert.ToInt32(GetDriveTimeTwoPoints(rlOffice.FromLocationLatitude, rlOffice.FromLocationLongitude, rl.FromLocationLatitude, rl.FromLocationLongitude))
                        End If
                    End If

                    ' Remember currEnd cannot exceed 23:59
                    currEnd = Math.Min(currStart + driveTime + Me.jobTimeMinutes, 1439)
                    Me.UpdateTmpDb(currDate, currStart + driveTime, currEnd, rl.FromLocationName)

                    If removeCurrentStop Then
                        currDate = Me.IncrementJobDate(currDate)
                        currDay += 1
                        sdpd = 0
                    Else
                        currStart = currStart + driveTime + Me.jobTimeMinutes
                    End If

                End If

            Next

        Else
            ' section for straight line distance
            Dim startAndEndAreSame As Boolean = IIf(startTimeMinutes + jobTimeMinutes > 1439, True, False)

            For i = 0 To Me.RealRoad.OutputLocations.Count - 1

                Dim rl As RSRealRoadStopOpt.Location = Me.RealRoad.OutputLocations(i)
                If rl.LocationName <> AdvancedRouting.StartName AndAlso rl.LocationName <> AdvancedRouting.EndName Then

                    sdpd += 1
                    ' Rollover in this branch depends only on stopsPerDay and the 1439 limit;
                    ' endTimeMinutes is never consulted.
                    If sdpd > Me.stopsPerDay OrElse (currStart + Me.jobTimeMinutes) > 1439 Then
                        If Not startAndEndAreSame Then
                            sdpd = 1
                            currStart = startTimeMinutes
                            currDate = Me.IncrementJobDate(currDate)
                        End If
                    End If
                    currEnd = Math.Min(currStart + Me.jobTimeMinutes, 1439)
                    Me.UpdateTmpDb(currDate, currStart, currEnd, rl.LocationName)

                    If startAndEndAreSame Then
                        sdpd = 0
                        currStart = startTimeMinutes
                        currDate = Me.IncrementJobDate(currDate)
                    Else
                        currStart = currStart + Me.jobTimeMinutes
                    End If

                End If

            Next

        End If
    End Sub

    ''' <summary>
    ''' Queries Bing for a two-waypoint route without an itinerary and returns the first result's
    ''' DrivingMinutes through RoundToNearest(5). The scheduling methods call it only to reach a
    ''' later day's first stop from the origin.
    ''' </summary>
    Private Function GetDriveTimeTwoPoints(fromLat As Decimal, fromLon As Decimal, toLat As Decimal, toLon As Decimal) As Decimal
        Dim br As New BingRoute(CStr(IIf(ThisIsCanada, "km", "mi")), "excludeItinerary")
        br.AddWayPoint(fromLat, fromLon)
        br.AddWayPoint(toLat, toLon)
        ' The request uses the session key of MyBingAjaxControl.SRControl, so that control must be
        ' set before any drive-time scheduling.
        Dim brRes As List(Of DrivingResults) = br.Item(Me.MyBingAjaxControl.SRControl.SessionKey)
        ' A null or empty result list throws, which aborts the whole scheduling pass.
        If brRes Is Nothing OrElse brRes.Count < 1 Then Throw New Exception("Unexpected results from Bing Route.")
        Return CDec(brRes(0).DrivingMinutes).RoundToNearest(5)
    End Function

    ''' <summary>
    ''' Writes one stop's new date, start minute and end minute to every tmpAdvancedRouting row
    ''' whose CustomerId matches. A customer with no row leaves the table unchanged.
    ''' </summary>
    Private Sub UpdateTmpDb(currDate As Date, currStart As Integer, currEnd As Integer, custId As Guid)
        Dim curr As New List(Of KeyValuePair(Of String, Object))
        curr.Add(New KeyValuePair(Of String, Object)("@currDate", currDate))
        curr.Add(New KeyValuePair(Of String, Object)("@currStart", currStart))
        curr.Add(New KeyValuePair(Of String, Object)("@currEnd", currEnd))
        curr.Add(New KeyValuePair(Of String, Object)("@custId", custId.ToAccessGuid()))
        Me.tmpdb.Execute_NonQuery("update tmpAdvancedRouting set NewSchedDate=@currDate, NewSchedStart=@currStart, NewSchedEnd=@currEnd where CustomerId=@custId", curr)
    End Sub
    ''' <summary>
    ''' This overload takes location names from RealRoad, and New Guid throws a FormatException when
    ''' the name is not in Guid form.
    ''' </summary>
    Private Sub UpdateTmpDb(currDate As Date, currStart As Integer, currEnd As Integer, custId As String)
        Dim curr As New List(Of KeyValuePair(Of String, Object))
        curr.Add(New KeyValuePair(Of String, Object)("@currDate", currDate))
        curr.Add(New KeyValuePair(Of String, Object)("@currStart", currStart))
        curr.Add(New KeyValuePair(Of String, Object)("@currEnd", currEnd))
        curr.Add(New KeyValuePair(Of String, Object)("@custId", New Guid(custId).ToAccessGuid()))
        Me.tmpdb.Execute_NonQuery("update tmpAdvancedRouting set NewSchedDate=@currDate, NewSchedStart=@currStart, NewSchedEnd=@currEnd where CustomerId=@custId", curr)
    End Sub

    ''' <summary>
    ''' Must run after the constructor and before scheduling: it loads TmpRs and fixes
    ''' useOriginalJobDuration, which is True only when stop counts are off and jobTimeMinutes is
    ''' -1.
    ''' </summary>
    Friend Sub Initialize()
        Me.TmpRs = tmpdb.Execute_DataTable(tmpRsSql)
        Me.useOriginalJobDuration = (Not UseNumStopsPerDay AndAlso Me.jobTimeMinutes = -1)
    End Sub

    ''' <summary>
    ''' Stores the settings and opens both databases; no rows are read until Initialize.
    ''' </summary>
    Public Sub New(tmpConnectionString As String, pAccessHWnd As Integer, jobTimeMinutes As Integer, startDate As Date, startTimeMinutes As Integer, endTimeMinutes As Integer,
                   stopsPerDay As Integer, useNumStopsPerDay As Boolean, includeWeekends As Boolean, includeDriveTime As Boolean, routeByZip As Boolean)

        Me.db = My.MyExtensions.Get_Database()
        ' The temporary database is opened from the caller's connection string and is the target
        ' of every UpdateTmpDb call.
        Me.tmpdb = My.MyExtensions.GetAccessTempDatabase(tmpConnectionString)
        Me.accessHWnd = pAccessHWnd
        Me.jobTimeMinutes = jobTimeMinutes
        Me.startDate = startDate
        Me.startTimeMinutes = startTimeMinutes
        Me.endTimeMinutes = endTimeMinutes
        Me.stopsPerDay = stopsPerDay
        Me.UseNumStopsPerDay = useNumStopsPerDay
        Me.includeWeekends = includeWeekends
        Me.IncludeDriveTime = includeDriveTime
        Me.RouteByZip = routeByZip

    End Sub

    ''' <summary>
    ''' Conditional("DEBUG") drops every call to these methods from builds where DEBUG is not
    ''' defined.
    ''' </summary>
    <Diagnostics.Conditional("DEBUG")>
    Private Sub DumpIO()
    End Sub

    <Diagnostics.Conditional("DEBUG")>
    Private Sub DumpMembers()
    End Sub

    ''' <summary>
    ''' Adds one day, and when weekends are excluded pushes a Saturday on by two days and a Sunday
    ''' by one, so both Friday and Saturday give Monday; AddDays keeps the time of day.
    ''' </summary>
    Public Function IncrementJobDate(currDate As DateTime) As DateTime
        Dim newCurrentDate As Date = currDate.AddDays(1)
        If Me.includeWeekends = False Then
            If newCurrentDate.DayOfWeek = DayOfWeek.Saturday Then
                newCurrentDate = newCurrentDate.AddDays(2)
            ElseIf newCurrentDate.DayOfWeek = DayOfWeek.Sunday Then
                newCurrentDate = newCurrentDate.AddDays(1)
            End If
        End If
        Return newCurrentDate
    End Function
    ''' <summary>
    ''' Returns the job length for a TmpRs row: the span SchedEnd - SchedStart when original
    ''' durations are in use (e.g. 540 to 600 gives 60), otherwise the fixed jobTimeMinutes.
    ''' </summary>
    Friend Function VisitDurationMinutes(row As System.Data.DataRow) As Integer
        If useOriginalJobDuration Then
            Dim durationMinutes As Integer = MySmart.MySmart.RowInt(row, "SchedEnd") - MySmart.MySmart.RowInt(row, "SchedStart")
            ' A zero or negative span falls back to 20 minutes.
            If durationMinutes < 1 Then durationMinutes = 20
            Return durationMinutes
        Else
            Return jobTimeMinutes
        End If
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Guards against a repeated Dispose; disposedValue is set even when disposing is False.
        If Not Me.disposedValue Then
            If disposing Then
                ' Each database is disposed in its own Try, so a failure closing one still lets
                ' the other close; any such error is discarded.
                Try
                    If Me.db IsNot Nothing Then
                        Me.db.Dispose()
                    End If
                Catch
                End Try
                Try
                    If Me.tmpdb IsNot Nothing Then
                        Me.tmpdb.Dispose()
                    End If
                Catch
                End Try

            End If


        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
