''' <summary>
''' Starts the copy of an Access database into SQL Server. Start creates the target database when
''' it does not exist yet and runs Conversion.Do_It with this form's status list and progress bar;
''' Cancel sets CancelOp, which the copy checks between rows and tables.
''' </summary>
Public Class frmMain
    Inherits Form

    ''' <summary>
    ''' These signatures match Show_Status, Setup_Progress and Step_Progress, which btnStart_Click
    ''' hands to Do_It through AddressOf.
    ''' </summary>
    Public Delegate Sub Status_Delegate(ByVal pStatus As String)
    Public Delegate Sub Initialize_Progress(ByVal pMaximum As Integer)
    Public Delegate Sub Increment_Progress()

    Private ReadOnly txtSource As New TextBox With {.Width = 400}
    Private ReadOnly txtServer As New TextBox With {.Width = 400}
    Private ReadOnly txtDatabase As New TextBox With {.Width = 400}
    Private ReadOnly txtUser As New TextBox With {.Width = 400}
    Private ReadOnly txtPassword As New TextBox With {.Width = 400, .UseSystemPasswordChar = True}
    Private WithEvents btnStart As New Button With {.Text = "Start"}
    Private WithEvents btnCancel As New Button With {.Text = "Cancel"}
    Private ReadOnly prgTable As New ProgressBar With {.Width = 400}
    Private ReadOnly lstStatus As New ListBox With {.Width = 400, .Height = 200}

    Public Sub New()
        Text = "Access to SQL Server"
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .AutoScroll = True}
        ' A string in this list becomes an auto-sized label and anything else is added as a
        ' control, so in the top-down flow each caption sits directly above its field.
        For Each item In New Object() {"Access file", txtSource, "SQL Server", txtServer, "Database", txtDatabase,
                                       "User (blank for Windows login)", txtUser, "Password", txtPassword, btnStart, btnCancel, prgTable, lstStatus}
            If TypeOf item Is String Then
                pnl.Controls.Add(New Label With {.Text = CStr(item), .AutoSize = True})
            Else
                pnl.Controls.Add(CType(item, Control))
            End If
        Next
        Controls.Add(pnl)
        ClientSize = New Size(430, 560)
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        btnStart.Enabled = False
        ' Reset here so that a Cancel pressed during an earlier run does not stop this one at
        ' once.
        CancelOp = False
        Try
            ' The database is created from master, then the target is pointed at it.
            Dim target As New Database(txtServer.Text, String.Empty, txtUser.Text, txtPassword.Text)
            If Not target.Database_Exists(txtDatabase.Text) Then target.New_Sql_Server_Database(txtDatabase.Text)
            target.DatabaseName = txtDatabase.Text
            Dim conv As New Conversion
            conv.SourceDb = New Database(txtSource.Text)
            conv.TargetDb = target
            ' Do_It's Boolean picks the final message: True shows "Finished." and False shows
            ' "Stopped."
            Show_Status(If(conv.Do_It(AddressOf Show_Status, AddressOf Setup_Progress, AddressOf Step_Progress), "Finished.", "Stopped."))
        Catch ex As Exception
            ' An error ends up in the status list instead of escaping, so the button is still
            ' re-enabled below.
            Show_Status(ex.Message)
        End Try
        btnStart.Enabled = True
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' The click is only seen during a copy because Show_Status calls DoEvents, which lets the
        ' message loop run while the copy runs on the UI thread.
        CancelOp = True
    End Sub

    Private Sub Show_Status(ByVal pStatus As String)
        lstStatus.Items.Add(pStatus)
        lstStatus.TopIndex = lstStatus.Items.Count - 1
        Application.DoEvents()
    End Sub

    Private Sub Setup_Progress(ByVal pMaximum As Integer)
        prgTable.Value = 0
        ' Math.Max keeps the maximum at least 1, so a count of 0 gives a range of 0 to 1.
        prgTable.Maximum = Math.Max(pMaximum, 1)
    End Sub

    Private Sub Step_Progress()
        ' Steps beyond Maximum are ignored rather than setting Value past its range.
        If prgTable.Value < prgTable.Maximum Then prgTable.Value += 1
    End Sub

End Class
