<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmJobStaticBing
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
        Me.browserMap = New System.Windows.Forms.WebBrowser()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.splitter = New System.Windows.Forms.SplitContainer()
        Me.browserDirections = New System.Windows.Forms.WebBrowser()
        CType(Me.splitter,System.ComponentModel.ISupportInitialize).BeginInit
        Me.splitter.Panel1.SuspendLayout
        Me.splitter.Panel2.SuspendLayout
        Me.splitter.SuspendLayout
        Me.SuspendLayout
        '
        'browserMap
        '
        Me.browserMap.AllowWebBrowserDrop = false
        Me.browserMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.browserMap.IsWebBrowserContextMenuEnabled = false
        Me.browserMap.Location = New System.Drawing.Point(0, 0)
        Me.browserMap.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.browserMap.MinimumSize = New System.Drawing.Size(26, 28)
        Me.browserMap.Name = "browserMap"
        Me.browserMap.Size = New System.Drawing.Size(999, 456)
        Me.browserMap.TabIndex = 1
        Me.browserMap.WebBrowserShortcutsEnabled = false
        '
        'btnClose
        '
        Me.btnClose.AutoSize = true
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Location = New System.Drawing.Point(452, 682)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(89, 32)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "&Close"
        '
        'Timer1
        '
        Me.Timer1.Interval = 250
        '
        'splitter
        '
        Me.splitter.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitter.Location = New System.Drawing.Point(0, 0)
        Me.splitter.Name = "splitter"
        Me.splitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitter.Panel1
        '
        Me.splitter.Panel1.AutoScroll = true
        Me.splitter.Panel1.Controls.Add(Me.browserDirections)
        '
        'splitter.Panel2
        '
        Me.splitter.Panel2.AutoScroll = true
        Me.splitter.Panel2.Controls.Add(Me.browserMap)
        Me.splitter.Size = New System.Drawing.Size(999, 671)
        Me.splitter.SplitterDistance = 211
        Me.splitter.TabIndex = 5
        '
        'browserDirections
        '
        Me.browserDirections.AllowWebBrowserDrop = false
        Me.browserDirections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.browserDirections.Location = New System.Drawing.Point(0, 0)
        Me.browserDirections.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.browserDirections.MinimumSize = New System.Drawing.Size(26, 28)
        Me.browserDirections.Name = "browserDirections"
        Me.browserDirections.Size = New System.Drawing.Size(999, 211)
        Me.browserDirections.TabIndex = 2
        Me.browserDirections.WebBrowserShortcutsEnabled = false
        '
        'frmJobBingMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8!, 18!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214,Byte),Integer), CType(CType(223,Byte),Integer), CType(CType(236,Byte),Integer))
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(999, 723)
        Me.Controls.Add(Me.splitter)
        Me.Controls.Add(Me.btnClose)
        Me.Font = New System.Drawing.Font("Calibri", 11!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(73,Byte),Integer), CType(CType(165,Byte),Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmJobBingMap"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Smart Routes™"
        Me.splitter.Panel1.ResumeLayout(false)
        Me.splitter.Panel2.ResumeLayout(false)
        CType(Me.splitter,System.ComponentModel.ISupportInitialize).EndInit
        Me.splitter.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents browserMap As System.Windows.Forms.WebBrowser
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents splitter As System.Windows.Forms.SplitContainer
    Friend WithEvents browserDirections As System.Windows.Forms.WebBrowser
End Class
