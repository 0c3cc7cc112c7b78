Imports System.Runtime.InteropServices

''' <summary>
''' The map control the front end hosts on its forms. The front end sets the scheduling properties that Advanced
''' Routing reads, then ShowMap creates the map control of the named kind (BingAjaxBaseControl.Factory, with this
''' control as its parent), fills it and shows it; CompleteData finishes the control's work (Advanced Routing writes
''' each stop's new date and times back to the temporary database).
''' </summary>
<ComVisible(True)>
<ProgId("ObraVan.SmartRoutesComControl")>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class SmartRoutesComControl
    Inherits UserControl

    Private mMapControl As BingAjaxBaseControl = Nothing

    Public Property StartDate As Date = Date.Today
    ''' <summary>Minutes after midnight.</summary>
    Public Property StartTimeMinutes As Integer = 8 * 60
    Public Property EndTimeMinutes As Integer = 17 * 60
    ''' <summary>A fixed visit length, or -1 for each job's own length.</summary>
    Public Property JobTimeMinutes As Integer = -1
    Public Property StopsPerDay As Integer = 0
    Public Property UseNumStopsPerDay As Boolean = False
    Public Property IncludeWeekends As Boolean = False
    Public Property IncludeDriveTime As Boolean = True
    Public Property RouteByZip As Boolean = False

    ''' <summary>
    ''' Shows the map control named by pControlName ("Office Work Orders", "Advanced Routing", "Customer Map",
    ''' "Route Map") on the database of pOdbcConnectionString. Returns False, after showing the error, when the
    ''' control can't be made.
    ''' </summary>
    Public Function ShowMap(pOdbcConnectionString As String, pTmpDbConnectionString As String, pUserId As Integer, pAccessHWnd As Integer,
                            pControlName As String, pCustomerId As String, pTempPrintWOTableName As String) As Boolean
        Try
            My.MyExtensions.ConnectionString = pOdbcConnectionString
            If mMapControl IsNot Nothing Then
                Controls.Remove(mMapControl)
                mMapControl.Dispose()
                mMapControl = Nothing
            End If
            mMapControl = BingAjaxBaseControl.Factory(pTmpDbConnectionString, pUserId, pAccessHWnd, pControlName, Me, pCustomerId, pTempPrintWOTableName)
            If mMapControl Is Nothing Then
                Throw New Exception(String.Format("Unknown map control '{0}'.", pControlName))
            End If
            mMapControl.Dock = DockStyle.Fill
            Controls.Add(mMapControl)
            mMapControl.ShowData()
            mMapControl.ReceiveMsg(0)
            Return True
        Catch ex As Exception
            My.MyExtensions.MsgBox(ex.ToString, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finishes the shown map control's work; errors go back to the caller.
    ''' </summary>
    Public Sub CompleteData()
        If mMapControl Is Nothing Then
            Throw New InvalidOperationException("No map is shown.")
        End If
        mMapControl.CompleteData()
    End Sub

End Class
