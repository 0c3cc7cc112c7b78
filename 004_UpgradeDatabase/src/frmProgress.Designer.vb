<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmProgress
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.btnOk = New System.Windows.Forms.Button()
    Me.btnStop = New System.Windows.Forms.Button()
    Me.txtElapsedTime = New System.Windows.Forms.TextBox()
    Me.lblElapsed = New System.Windows.Forms.Label()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.SuspendLayout()
    '
    'btnOk
    '
    Me.btnOk.AutoSize = True
    Me.btnOk.Enabled = False
    Me.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnOk.Location = New System.Drawing.Point(92, -3)
    Me.btnOk.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.btnOk.Name = "btnOk"
    Me.btnOk.Size = New System.Drawing.Size(38, 30)
    Me.btnOk.TabIndex = 0
    Me.btnOk.Text = "&OK"
    Me.btnOk.Visible = False
    '
    'btnStop
    '
    Me.btnStop.AutoSize = True
    Me.btnStop.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.btnStop.Location = New System.Drawing.Point(259, 55)
    Me.btnStop.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.btnStop.Name = "btnStop"
    Me.btnStop.Size = New System.Drawing.Size(61, 30)
    Me.btnStop.TabIndex = 1
    Me.btnStop.Text = "&Abort"
    '
    'txtElapsedTime
    '
    Me.txtElapsedTime.BackColor = System.Drawing.SystemColors.Window
    Me.txtElapsedTime.Location = New System.Drawing.Point(296, 18)
    Me.txtElapsedTime.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.txtElapsedTime.Name = "txtElapsedTime"
    Me.txtElapsedTime.ReadOnly = True
    Me.txtElapsedTime.Size = New System.Drawing.Size(196, 25)
    Me.txtElapsedTime.TabIndex = 3
    '
    'lblElapsed
    '
    Me.lblElapsed.Location = New System.Drawing.Point(1, 21)
    Me.lblElapsed.Name = "lblElapsed"
    Me.lblElapsed.Size = New System.Drawing.Size(292, 18)
    Me.lblElapsed.TabIndex = 4
    Me.lblElapsed.Text = "Database backup time elapsed: "
    Me.lblElapsed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'Timer1
    '
    Me.Timer1.Interval = 1000
    '
    'frmProgress
    '
    Me.AcceptButton = Me.btnOk
    Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
    Me.CancelButton = Me.btnStop
    Me.CausesValidation = False
    Me.ClientSize = New System.Drawing.Size(578, 98)
    Me.ControlBox = False
    Me.Controls.Add(Me.lblElapsed)
    Me.Controls.Add(Me.txtElapsedTime)
    Me.Controls.Add(Me.btnStop)
    Me.Controls.Add(Me.btnOk)
    Me.Font = New System.Drawing.Font("Calibri", 11.0!)
    Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmProgress"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Smart Service Database Backup"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents txtElapsedTime As System.Windows.Forms.TextBox
  Friend WithEvents lblElapsed As System.Windows.Forms.Label
  Friend WithEvents btnOk As System.Windows.Forms.Button
  Friend WithEvents btnStop As System.Windows.Forms.Button
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
End Class
