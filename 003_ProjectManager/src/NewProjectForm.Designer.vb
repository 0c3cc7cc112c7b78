<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewProjectForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NewProjectForm))
        Me.FilterUpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PListBox = New System.Windows.Forms.ListBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.txtFilterStr = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkIncludeInactive = New System.Windows.Forms.CheckBox()
        Me.chkTemplates = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FilterUpdateTimer
        '
        Me.FilterUpdateTimer.Interval = 500
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PListBox)
        Me.GroupBox1.Controls.Add(Me.btnCancel)
        Me.GroupBox1.Controls.Add(Me.btnCopy)
        Me.GroupBox1.Controls.Add(Me.btnNew)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 89)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(370, 372)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        '
        'PListBox
        '
        Me.PListBox.DisplayMember = "Value"
        Me.PListBox.FormattingEnabled = True
        Me.PListBox.ItemHeight = 18
        Me.PListBox.Location = New System.Drawing.Point(9, 17)
        Me.PListBox.Margin = New System.Windows.Forms.Padding(4)
        Me.PListBox.MultiColumn = True
        Me.PListBox.Name = "PListBox"
        Me.PListBox.Size = New System.Drawing.Size(352, 310)
        Me.PListBox.Sorted = True
        Me.PListBox.TabIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(250, 335)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(114, 27)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "C&ancel"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        Me.btnCopy.Enabled = False
        Me.btnCopy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCopy.Location = New System.Drawing.Point(6, 335)
        Me.btnCopy.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(114, 27)
        Me.btnCopy.TabIndex = 1
        Me.btnCopy.Text = "Use &Template"
        Me.btnCopy.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNew.Location = New System.Drawing.Point(128, 335)
        Me.btnNew.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(114, 27)
        Me.btnNew.TabIndex = 2
        Me.btnNew.Text = "&Blank Project"
        Me.btnNew.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'txtFilterStr
        '
        Me.txtFilterStr.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFilterStr.Location = New System.Drawing.Point(58, 58)
        Me.txtFilterStr.Name = "txtFilterStr"
        Me.txtFilterStr.Size = New System.Drawing.Size(275, 25)
        Me.txtFilterStr.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(58, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 18)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Find Name Like:"
        '
        'chkIncludeInactive
        '
        Me.chkIncludeInactive.AutoSize = True
        Me.chkIncludeInactive.Location = New System.Drawing.Point(209, 12)
        Me.chkIncludeInactive.Name = "chkIncludeInactive"
        Me.chkIncludeInactive.Size = New System.Drawing.Size(124, 22)
        Me.chkIncludeInactive.TabIndex = 5
        Me.chkIncludeInactive.Text = "Include Inactive"
        Me.chkIncludeInactive.UseVisualStyleBackColor = True
        '
        'chkTemplates
        '
        Me.chkTemplates.AutoSize = True
        Me.chkTemplates.Location = New System.Drawing.Point(59, 12)
        Me.chkTemplates.Name = "chkTemplates"
        Me.chkTemplates.Size = New System.Drawing.Size(91, 22)
        Me.chkTemplates.TabIndex = 4
        Me.chkTemplates.Text = "Templates"
        Me.chkTemplates.UseVisualStyleBackColor = True
        '
        'NewProjectForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(391, 472)
        Me.Controls.Add(Me.chkTemplates)
        Me.Controls.Add(Me.txtFilterStr)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkIncludeInactive)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewProjectForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Project"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FilterUpdateTimer As Timer
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents PListBox As ListBox
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnCopy As Button
    Friend WithEvents btnNew As Button
    Friend WithEvents txtFilterStr As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents chkIncludeInactive As CheckBox
    Friend WithEvents chkTemplates As CheckBox
End Class
