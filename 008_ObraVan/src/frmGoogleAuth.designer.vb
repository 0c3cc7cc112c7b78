<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGoogleAuth
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnAuthorize = New System.Windows.Forms.Button()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.listCalendars = New System.Windows.Forms.CheckedListBox()
        Me.lblSelectCalendar = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.AutoSize = True
        Me.btnOk.Enabled = False
        Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOk.Location = New System.Drawing.Point(99, 644)
        Me.btnOk.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(122, 39)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "&OK"
        '
        'btnCancel
        '
        Me.btnCancel.AutoSize = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(258, 644)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(122, 39)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 9)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(455, 60)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "lblStatus"
        '
        'btnAuthorize
        '
        Me.btnAuthorize.AutoSize = True
        Me.btnAuthorize.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAuthorize.Location = New System.Drawing.Point(172, 76)
        Me.btnAuthorize.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnAuthorize.Name = "btnAuthorize"
        Me.btnAuthorize.Size = New System.Drawing.Size(134, 39)
        Me.btnAuthorize.TabIndex = 6
        Me.btnAuthorize.Text = "&Authorize"
        '
        'lblAccount
        '
        Me.lblAccount.Location = New System.Drawing.Point(12, 123)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(455, 29)
        Me.lblAccount.TabIndex = 8
        Me.lblAccount.Text = "lblAccount"
        '
        'listCalendars
        '
        Me.listCalendars.CheckOnClick = True
        Me.listCalendars.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.listCalendars.Location = New System.Drawing.Point(12, 197)
        Me.listCalendars.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.listCalendars.Name = "listCalendars"
        Me.listCalendars.ScrollAlwaysVisible = True
        Me.listCalendars.Size = New System.Drawing.Size(455, 439)
        Me.listCalendars.TabIndex = 5
        Me.listCalendars.ThreeDCheckBoxes = True
        '
        'lblSelectCalendar
        '
        Me.lblSelectCalendar.Location = New System.Drawing.Point(12, 160)
        Me.lblSelectCalendar.Name = "lblSelectCalendar"
        Me.lblSelectCalendar.Size = New System.Drawing.Size(455, 29)
        Me.lblSelectCalendar.TabIndex = 11
        Me.lblSelectCalendar.Text = "lblSelectCalendar"
        '
        'Timer1
        '
        '
        'frmGoogleAuth
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 27.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(479, 691)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.lblSelectCalendar)
        Me.Controls.Add(Me.listCalendars)
        Me.Controls.Add(Me.lblAccount)
        Me.Controls.Add(Me.btnAuthorize)
        Me.Controls.Add(Me.lblStatus)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGoogleAuth"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Smart Service Google Calendar Integration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnAuthorize As System.Windows.Forms.Button
    Friend WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents listCalendars As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblSelectCalendar As System.Windows.Forms.Label
    Friend WithEvents Timer1 As Timer
End Class
