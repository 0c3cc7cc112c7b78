<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmTestBingStuff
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
        Me.btnTest = New System.Windows.Forms.Button()
        Me.browserMap = New System.Windows.Forms.WebBrowser()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txt1 = New System.Windows.Forms.TextBox()
        Me.btnDefault = New System.Windows.Forms.Button()
        Me.splitter = New System.Windows.Forms.SplitContainer()
        Me.browserDirections = New System.Windows.Forms.WebBrowser()
        Me.btnTest2 = New System.Windows.Forms.Button()
        CType(Me.splitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitter.Panel1.SuspendLayout()
        Me.splitter.Panel2.SuspendLayout()
        Me.splitter.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnTest
        '
        Me.btnTest.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTest.Location = New System.Drawing.Point(404, 723)
        Me.btnTest.Margin = New System.Windows.Forms.Padding(4)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(89, 32)
        Me.btnTest.TabIndex = 0
        Me.btnTest.Text = "Test Stuff"
        Me.btnTest.UseVisualStyleBackColor = False
        '
        'browserMap
        '
        Me.browserMap.AllowWebBrowserDrop = False
        Me.browserMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.browserMap.Location = New System.Drawing.Point(0, 0)
        Me.browserMap.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.browserMap.MinimumSize = New System.Drawing.Size(26, 28)
        Me.browserMap.Name = "browserMap"
        Me.browserMap.Size = New System.Drawing.Size(999, 462)
        Me.browserMap.TabIndex = 1
        Me.browserMap.WebBrowserShortcutsEnabled = False
        '
        'btnClose
        '
        Me.btnClose.AutoSize = True
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClose.Location = New System.Drawing.Point(303, 723)
        Me.btnClose.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(89, 32)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "&Close"
        '
        'Timer1
        '
        Me.Timer1.Interval = 250
        '
        'txt1
        '
        Me.txt1.AcceptsReturn = True
        Me.txt1.AcceptsTab = True
        Me.txt1.Location = New System.Drawing.Point(16, 765)
        Me.txt1.Multiline = True
        Me.txt1.Name = "txt1"
        Me.txt1.Size = New System.Drawing.Size(964, 195)
        Me.txt1.TabIndex = 3
        '
        'btnDefault
        '
        Me.btnDefault.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDefault.Location = New System.Drawing.Point(505, 723)
        Me.btnDefault.Margin = New System.Windows.Forms.Padding(4)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(89, 32)
        Me.btnDefault.TabIndex = 4
        Me.btnDefault.Text = "Default"
        Me.btnDefault.UseVisualStyleBackColor = False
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
        Me.splitter.Panel1.AutoScroll = True
        Me.splitter.Panel1.Controls.Add(Me.browserDirections)
        '
        'splitter.Panel2
        '
        Me.splitter.Panel2.AutoScroll = True
        Me.splitter.Panel2.Controls.Add(Me.browserMap)
        Me.splitter.Size = New System.Drawing.Size(999, 716)
        Me.splitter.SplitterDistance = 250
        Me.splitter.TabIndex = 5
        '
        'browserDirections
        '
        Me.browserDirections.AllowWebBrowserDrop = False
        Me.browserDirections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.browserDirections.Location = New System.Drawing.Point(0, 0)
        Me.browserDirections.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.browserDirections.MinimumSize = New System.Drawing.Size(26, 28)
        Me.browserDirections.Name = "browserDirections"
        Me.browserDirections.Size = New System.Drawing.Size(999, 250)
        Me.browserDirections.TabIndex = 2
        Me.browserDirections.WebBrowserShortcutsEnabled = False
        '
        'btnTest2
        '
        Me.btnTest2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTest2.Location = New System.Drawing.Point(606, 723)
        Me.btnTest2.Margin = New System.Windows.Forms.Padding(4)
        Me.btnTest2.Name = "btnTest2"
        Me.btnTest2.Size = New System.Drawing.Size(89, 32)
        Me.btnTest2.TabIndex = 6
        Me.btnTest2.Text = "Test Stuff 2"
        Me.btnTest2.UseVisualStyleBackColor = False
        '
        'frmTestBingStuff
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(999, 976)
        Me.Controls.Add(Me.btnTest2)
        Me.Controls.Add(Me.splitter)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.txt1)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTestBingStuff"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Smart Routes™"
        Me.splitter.Panel1.ResumeLayout(False)
        Me.splitter.Panel2.ResumeLayout(False)
        CType(Me.splitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitter.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents browserMap As System.Windows.Forms.WebBrowser
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents txt1 As System.Windows.Forms.TextBox
    Friend WithEvents btnDefault As System.Windows.Forms.Button
    Friend WithEvents splitter As System.Windows.Forms.SplitContainer
    Friend WithEvents browserDirections As System.Windows.Forms.WebBrowser
    Friend WithEvents btnTest2 As System.Windows.Forms.Button
End Class
