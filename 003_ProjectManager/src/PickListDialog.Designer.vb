<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PickListDialog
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
        Me.PickListBox = New System.Windows.Forms.ListBox()
        Me.txtFilterStr = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkIncludeInactive = New System.Windows.Forms.CheckBox()
        Me.FilterUpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSelect = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PickListBox
        '
        Me.PickListBox.DisplayMember = "Value"
        Me.PickListBox.FormattingEnabled = True
        Me.PickListBox.ItemHeight = 18
        Me.PickListBox.Location = New System.Drawing.Point(13, 62)
        Me.PickListBox.Margin = New System.Windows.Forms.Padding(4)
        Me.PickListBox.Name = "PickListBox"
        Me.PickListBox.Size = New System.Drawing.Size(275, 274)
        Me.PickListBox.Sorted = True
        Me.PickListBox.TabIndex = 1
        '
        'txtFilterStr
        '
        Me.txtFilterStr.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFilterStr.Location = New System.Drawing.Point(13, 30)
        Me.txtFilterStr.Name = "txtFilterStr"
        Me.txtFilterStr.Size = New System.Drawing.Size(275, 25)
        Me.txtFilterStr.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 18)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Find Name Like:"
        '
        'chkIncludeInactive
        '
        Me.chkIncludeInactive.AutoSize = True
        Me.chkIncludeInactive.Location = New System.Drawing.Point(164, 8)
        Me.chkIncludeInactive.Name = "chkIncludeInactive"
        Me.chkIncludeInactive.Size = New System.Drawing.Size(124, 22)
        Me.chkIncludeInactive.TabIndex = 11
        Me.chkIncludeInactive.Text = "Include Inactive"
        Me.chkIncludeInactive.UseVisualStyleBackColor = True
        '
        'FilterUpdateTimer
        '
        Me.FilterUpdateTimer.Interval = 500
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(109, 344)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(82, 27)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSelect
        '
        Me.btnSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSelect.Location = New System.Drawing.Point(19, 344)
        Me.btnSelect.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(82, 27)
        Me.btnSelect.TabIndex = 9
        Me.btnSelect.Text = "&Select"
        Me.btnSelect.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNew.Location = New System.Drawing.Point(199, 344)
        Me.btnNew.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(82, 27)
        Me.btnNew.TabIndex = 11
        Me.btnNew.Text = "&New"
        Me.btnNew.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'PickListDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(300, 380)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtFilterStr)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.PickListBox)
        Me.Controls.Add(Me.chkIncludeInactive)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PickListDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PickListBox As System.Windows.Forms.ListBox
    Friend WithEvents txtFilterStr As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkIncludeInactive As System.Windows.Forms.CheckBox
    Friend WithEvents FilterUpdateTimer As System.Windows.Forms.Timer
    Friend WithEvents btnCancel As Windows.Forms.Button
    Friend WithEvents btnSelect As Windows.Forms.Button
    Friend WithEvents btnNew As Windows.Forms.Button
End Class
