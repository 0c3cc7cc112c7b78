''' <summary>
''' Hosts baCtl as a route-map window, filled either from an array of map data strings or from a
''' user id with a comma-separated list of customer GUIDs. Each constructor configures baCtl and
''' calls Initialize, and reports any failure through baCtl.ShowError instead of throwing, so the
''' form can still open. Loading waits until the window is visible: Shown enables Timer1, and its
''' tick calls ShowData.
''' </summary>
Public Class frmRouteMap

    'Note: To pass map data, use:
    '  new frmRouteMap(mapDataArray)
    'To pass customer Ids
    '  new frmRouteMap(userId, customerIdGuidStrings)

    '----------------------------------------------------------------------------------------------------
    '  For a single map data item pass an array with just one element.
    '----------------------------------------------------------------------------------------------------
    Public Sub New(ByVal mapData As String())
        InitializeComponent()
        Try
            ' A missing or empty array is reported through ShowError like any other setup error,
            ' and Initialize is skipped.
            If mapData Is Nothing OrElse mapData.Count < 1 Then
                Throw New Exception("Invalid map data.")
            End If
            baCtl.ControlName = "Route MapEx"
            baCtl.MultiTech = New MultiTechData(mapData)

            baCtl.Initialize()
        Catch ex As Exception
            baCtl.ShowError(ex)
        End Try
    End Sub

    '----------------------------------------------------------------------------------------------------
    '   One or more comma-separated customer Ids showing a route map
    '----------------------------------------------------------------------------------------------------
    Public Sub New(ByVal userId As Integer, ByVal pCustomerIds As String)
        ' This call is required by the designer.
        InitializeComponent()
        Try
            If String.IsNullOrWhiteSpace(pCustomerIds) Then
                Throw New Exception("Invalid customer Ids.")
            End If
            ' Each comma-separated piece must parse as a GUID. The first piece that does not
            ' raises an exception, which skips UserId, ControlName and Initialize and is shown
            ' through ShowError.
            Dim cIds As String() = Split(pCustomerIds, ",")
            baCtl.CustomerIds = New System.Collections.Generic.List(Of Guid)(cIds.GetLength(0))
            For Each val As String In cIds
                Me.baCtl.CustomerIds.Add(New Guid(val))
            Next
            baCtl.UserId = userId
            baCtl.ControlName = "Route Map"
            baCtl.Initialize()
        Catch ex As Exception
            baCtl.ShowError(ex)
        End Try
    End Sub

    Private Sub frmRouteMap_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Try
            ' The timer is disabled first so the tick runs only once. DoEvents lets the new window
            ' paint before the map loads.
            Timer1.Enabled = False
            Application.DoEvents()
            System.Threading.Thread.Sleep(0)
            ' Multi-tech maps load all technicians and keep the current stops; otherwise the
            ' current stops are ignored.
            Select Case baCtl.IsMultiTech
                Case True
                    baCtl.MultiTechMapLoad = BingAjaxBaseControl.MultiTechMapLoadOption.All
                    baCtl.ShowData(BingAjaxBaseControl.CurrentStopsOption.Keep)
                Case Else
                    baCtl.ShowData(BingAjaxBaseControl.CurrentStopsOption.Ignore)
            End Select

            baCtl.ReceiveMsg(0)
            ' In multi-tech mode only, the technician date list gets focus after a short pause.
            If baCtl.IsMultiTech Then
                Application.DoEvents()
                Threading.Thread.Sleep(100)
                baCtl.TechDateList.Focus()
            End If
        Catch ex As Exception
            baCtl.ShowError(ex)
        End Try
    End Sub

    Private Sub frmRouteMap_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.MyExtensions.ApplicationIcon
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable 'Prevent screen size changes when called during auto zoom.
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Cancel tells a ShowDialog caller that the map was closed without a result.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnClose.MouseEnter
        Dim btn As Button = CType(sender, Button)
        ' The highlight is set on enter and cleared on leave. Both handlers cast sender to Button,
        ' so they work only on buttons.
        btn.BackgroundImage = My.Resources.Highlight
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnClose.MouseLeave
        Dim btn As Button = CType(sender, Button)
        btn.BackgroundImage = Nothing
    End Sub
End Class
