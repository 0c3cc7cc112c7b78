''' <summary>
''' A progress dialog that runs one background job, chosen by DesiredOperation, while showing the
''' elapsed time. The job either executes SqlToExecute against mTarget or retrieves tax items. The
''' caller sets the public fields before showing the form; Shown starts a worker thread and pumps
''' messages until the thread ends or Stop is pressed, then closes. DialogResult stays OK unless the
''' job is stopped or the tax retrieval fails for a reason other than authentication, which leaves
''' Cancel and the error text in ResultMessage.
''' </summary>
Public Class frmProgress
  Public Enum Operations
    None
    ExecuteSql
    GetTaxes
  End Enum
  Public StopPlease As Boolean = False
  Public DesiredOperation As Operations = Operations.None
  Public mTarget As Database = Nothing
  Public SqlToExecute As String = Nothing
  Public ResultMessage As String = Nothing
  Public AccessHWnd As Integer = 0
  Private Sub frmProgress_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Me.Cursor = Cursors.WaitCursor
    Me.txtElapsedTime.Cursor = Cursors.WaitCursor
    btnStop.Cursor = DefaultCursor
  End Sub
  Private Sub frmProgress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    ' OK is set first so it stands unless a stop or a worker error replaces it; None closes the
    ' form at once.
    Me.DialogResult = DialogResult.OK
    Dim xThread As Threading.Thread = Nothing
    Select Case DesiredOperation
      Case Operations.ExecuteSql
        xThread = New Threading.Thread(AddressOf DoExecuteSql)
      Case Operations.GetTaxes
        xThread = New Threading.Thread(AddressOf GetTaxes)
      Case Else
        Me.Close()
        Exit Sub
    End Select
    Dim xStopWatch As New Stopwatch
    xThread.Start()
    xStopWatch.Start()
    ' Each pass sleeps ten times 100 ms with DoEvents between, so Stop clicks are handled and the
    ' time refreshes about once a second.
    Do While xThread.IsAlive
      For X As Integer = 1 To 10
        Application.DoEvents()
        If StopPlease Then
          xThread.Abort()
          Me.DialogResult = DialogResult.Cancel
          Exit Do
        Else
          Threading.Thread.Sleep(100)
        End If
      Next
      txtElapsedTime.Text = String.Format("  {0}:{1}:{2}", xStopWatch.Elapsed.Hours.ToString("00"),
                                          xStopWatch.Elapsed.Minutes.ToString("00"), xStopWatch.Elapsed.Seconds.ToString("00"))
    Loop
    Me.Close()
  End Sub
  Private Sub GetTaxes()
    Try
      Try
        Dim xConnectionStringInfo As New ObraVan.ObraVan.ObraVanInfo
        ' The database from SSDb only supplies its connection string and is disposed when the
        ' Using block ends.
        Using xTargetDb As MiroRia.Data.Database = mTarget.SSDb
          xConnectionStringInfo.Initialize(xTargetDb.CurrentConnectionString, AccessHWnd)
        End Using
        Dim xHelper As New ObraVan.ObraVan.QBFunctions
        xHelper.GetTaxItems()
      Catch xEx As Threading.ThreadAbortException
        If StopPlease Then
          'Do nothing
        Else
          Throw
        End If
      End Try
    Catch xException As Exception
      Dim xMyException As Exception = ObraVan.MyQbo.MyQboModule.QboError(xException)
      Dim ErrMessage As String = xException.Message
      ' Messages mentioning authentication or authorization, in any case, show a message box and
      ' leave DialogResult OK; any other failure stores its message and sets Cancel.
      If (xMyException.Message.IndexOf("authentic", StringComparison.CurrentCultureIgnoreCase) > -1) OrElse
                (xMyException.Message.IndexOf("authoriz", StringComparison.CurrentCultureIgnoreCase) > -1) Then
        ' The converted message replaces the original one only when it does not mention
        ' frmProgress.
        If Not xMyException.Message.Contains("frmProgress") Then
          ErrMessage = xMyException.Message
        End If
        MsgBox(
          String.Format("Authentication failed.  Please authorize using Settings | Authorize QuickBooks Online button, then run Get Lists from the Smart Service menu ASAP.  Thank you for your patience.{0}{0}Full Error: {1}", vbCrLf, ErrMessage),
          vbCritical + vbOKOnly, "Tax Update Error")
      Else
        ResultMessage = xMyException.Message
        DialogResult = Windows.Forms.DialogResult.Cancel
      End If
    End Try
  End Sub
  Private Sub DoExecuteSql()
    Try
      mTarget.Execute_Sql(SqlToExecute)
    Catch xEx As Threading.ThreadAbortException
      If StopPlease Then
        'Do nothing
      Else
        Throw
      End If
    End Try
  End Sub

  Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
    StopPlease = True
  End Sub

  ''' <summary>
  ''' Both buttons show a highlight image while the pointer is over them.
  ''' </summary>
  Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnOk.MouseEnter, btnStop.MouseEnter
    CType(sender, Button).BackgroundImage = My.Resources.Highlight
  End Sub
  Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnOk.MouseLeave, btnStop.MouseLeave
    CType(sender, Button).BackgroundImage = Nothing
  End Sub
End Class
