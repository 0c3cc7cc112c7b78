<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditEmailDialog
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
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtCC = New System.Windows.Forms.TextBox()
        Me.txtBCC = New System.Windows.Forms.TextBox()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cmbEmailTemplates = New System.Windows.Forms.ComboBox()
        Me.chkIncludeCustomerTo = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.chkIncludeCustomerCC = New System.Windows.Forms.CheckBox()
        Me.chkIncludeCustomerBCC = New System.Windows.Forms.CheckBox()
        Me.btnEditTemplates = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnSend = New System.Windows.Forms.Button()
        Me.chkSent = New System.Windows.Forms.CheckBox()
        Me.EmailItemGroupBox = New System.Windows.Forms.GroupBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.webTemplatePreview = New System.Windows.Forms.WebBrowser()
        Me.panelForWebBrowserBorder = New System.Windows.Forms.Panel()
        Me.EmailItemGroupBox.SuspendLayout()
        Me.panelForWebBrowserBorder.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtTo
        '
        Me.txtTo.BackColor = System.Drawing.SystemColors.Window
        Me.txtTo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtTo.Location = New System.Drawing.Point(103, 107)
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Size = New System.Drawing.Size(699, 25)
        Me.txtTo.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.txtTo, "Separate multiple addresses with a semicolon ';'.")
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(58, 109)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(1)
        Me.Label2.Size = New System.Drawing.Size(39, 20)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "To:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(419, 574)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(82, 27)
        Me.btnCancel.TabIndex = 15
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Enabled = False
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.Location = New System.Drawing.Point(313, 574)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(82, 27)
        Me.btnSave.TabIndex = 14
        Me.btnSave.Text = "&Save"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(58, 140)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(1)
        Me.Label1.Size = New System.Drawing.Size(39, 20)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "CC:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(58, 171)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(1)
        Me.Label3.Size = New System.Drawing.Size(39, 20)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "BCC:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCC
        '
        Me.txtCC.BackColor = System.Drawing.SystemColors.Window
        Me.txtCC.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCC.Location = New System.Drawing.Point(103, 138)
        Me.txtCC.Name = "txtCC"
        Me.txtCC.Size = New System.Drawing.Size(699, 25)
        Me.txtCC.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.txtCC, "Separate multiple addresses with a semicolon ';'.")
        '
        'txtBCC
        '
        Me.txtBCC.BackColor = System.Drawing.SystemColors.Window
        Me.txtBCC.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBCC.Location = New System.Drawing.Point(103, 169)
        Me.txtBCC.Name = "txtBCC"
        Me.txtBCC.Size = New System.Drawing.Size(699, 25)
        Me.txtBCC.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.txtBCC, "Separate multiple addresses with a semicolon ';'.")
        '
        'txtSubject
        '
        Me.txtSubject.BackColor = System.Drawing.SystemColors.Window
        Me.txtSubject.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSubject.Location = New System.Drawing.Point(103, 200)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.ReadOnly = True
        Me.txtSubject.Size = New System.Drawing.Size(699, 25)
        Me.txtSubject.TabIndex = 11
        Me.txtSubject.TabStop = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(30, 202)
        Me.Label4.Name = "Label4"
        Me.Label4.Padding = New System.Windows.Forms.Padding(1)
        Me.Label4.Size = New System.Drawing.Size(67, 20)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "*Subject:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(103, 70)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3)
        Me.Label5.Name = "Label5"
        Me.Label5.Padding = New System.Windows.Forms.Padding(1)
        Me.Label5.Size = New System.Drawing.Size(142, 20)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "*Use Email Template:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbEmailTemplates
        '
        Me.cmbEmailTemplates.FormattingEnabled = True
        Me.cmbEmailTemplates.Location = New System.Drawing.Point(251, 70)
        Me.cmbEmailTemplates.Name = "cmbEmailTemplates"
        Me.cmbEmailTemplates.Size = New System.Drawing.Size(373, 26)
        Me.cmbEmailTemplates.TabIndex = 4
        '
        'chkIncludeCustomerTo
        '
        Me.chkIncludeCustomerTo.AutoSize = True
        Me.chkIncludeCustomerTo.Location = New System.Drawing.Point(32, 113)
        Me.chkIncludeCustomerTo.Name = "chkIncludeCustomerTo"
        Me.chkIncludeCustomerTo.Size = New System.Drawing.Size(15, 14)
        Me.chkIncludeCustomerTo.TabIndex = 5
        Me.chkIncludeCustomerTo.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(5, 60)
        Me.Label6.Margin = New System.Windows.Forms.Padding(1)
        Me.Label6.Name = "Label6"
        Me.Label6.Padding = New System.Windows.Forms.Padding(1)
        Me.Label6.Size = New System.Drawing.Size(75, 41)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "Include Customer"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkIncludeCustomerCC
        '
        Me.chkIncludeCustomerCC.AutoSize = True
        Me.chkIncludeCustomerCC.Location = New System.Drawing.Point(32, 144)
        Me.chkIncludeCustomerCC.Name = "chkIncludeCustomerCC"
        Me.chkIncludeCustomerCC.Size = New System.Drawing.Size(15, 14)
        Me.chkIncludeCustomerCC.TabIndex = 7
        Me.chkIncludeCustomerCC.UseVisualStyleBackColor = True
        '
        'chkIncludeCustomerBCC
        '
        Me.chkIncludeCustomerBCC.AutoSize = True
        Me.chkIncludeCustomerBCC.Location = New System.Drawing.Point(32, 175)
        Me.chkIncludeCustomerBCC.Name = "chkIncludeCustomerBCC"
        Me.chkIncludeCustomerBCC.Size = New System.Drawing.Size(15, 14)
        Me.chkIncludeCustomerBCC.TabIndex = 9
        Me.chkIncludeCustomerBCC.UseVisualStyleBackColor = True
        '
        'btnEditTemplates
        '
        Me.btnEditTemplates.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditTemplates.Location = New System.Drawing.Point(174, 15)
        Me.btnEditTemplates.Margin = New System.Windows.Forms.Padding(4)
        Me.btnEditTemplates.Name = "btnEditTemplates"
        Me.btnEditTemplates.Size = New System.Drawing.Size(111, 27)
        Me.btnEditTemplates.TabIndex = 3
        Me.btnEditTemplates.Text = "&Edit Templates"
        Me.btnEditTemplates.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnEditTemplates.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 269)
        Me.Label7.Name = "Label7"
        Me.Label7.Padding = New System.Windows.Forms.Padding(1)
        Me.Label7.Size = New System.Drawing.Size(455, 20)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "*Template Preview:  (*values are read from the template.)"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFrom
        '
        Me.txtFrom.BackColor = System.Drawing.SystemColors.Window
        Me.txtFrom.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFrom.Location = New System.Drawing.Point(103, 231)
        Me.txtFrom.Name = "txtFrom"
        Me.txtFrom.ReadOnly = True
        Me.txtFrom.Size = New System.Drawing.Size(699, 25)
        Me.txtFrom.TabIndex = 12
        Me.txtFrom.TabStop = False
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(30, 233)
        Me.Label8.Name = "Label8"
        Me.Label8.Padding = New System.Windows.Forms.Padding(1)
        Me.Label8.Size = New System.Drawing.Size(67, 20)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "*From:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnSend
        '
        Me.btnSend.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSend.Location = New System.Drawing.Point(84, 15)
        Me.btnSend.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(82, 27)
        Me.btnSend.TabIndex = 2
        Me.btnSend.Text = "Send &Now"
        Me.btnSend.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSend.UseVisualStyleBackColor = True
        Me.btnSend.Visible = False
        '
        'chkSent
        '
        Me.chkSent.Enabled = False
        Me.chkSent.Location = New System.Drawing.Point(13, 19)
        Me.chkSent.Name = "chkSent"
        Me.chkSent.Size = New System.Drawing.Size(64, 22)
        Me.chkSent.TabIndex = 1
        Me.chkSent.TabStop = False
        Me.chkSent.Text = "Sent"
        Me.chkSent.UseVisualStyleBackColor = True
        '
        'EmailItemGroupBox
        '
        Me.EmailItemGroupBox.Controls.Add(Me.btnEditTemplates)
        Me.EmailItemGroupBox.Controls.Add(Me.chkSent)
        Me.EmailItemGroupBox.Controls.Add(Me.btnSend)
        Me.EmailItemGroupBox.Location = New System.Drawing.Point(258, 9)
        Me.EmailItemGroupBox.Margin = New System.Windows.Forms.Padding(0)
        Me.EmailItemGroupBox.Name = "EmailItemGroupBox"
        Me.EmailItemGroupBox.Size = New System.Drawing.Size(299, 51)
        Me.EmailItemGroupBox.TabIndex = 0
        Me.EmailItemGroupBox.TabStop = False
        Me.EmailItemGroupBox.Text = "Email Item"
        '
        'webTemplatePreview
        '
        Me.webTemplatePreview.AllowNavigation = False
        Me.webTemplatePreview.AllowWebBrowserDrop = False
        Me.webTemplatePreview.IsWebBrowserContextMenuEnabled = False
        Me.webTemplatePreview.Location = New System.Drawing.Point(1, 0)
        Me.webTemplatePreview.Margin = New System.Windows.Forms.Padding(0)
        Me.webTemplatePreview.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webTemplatePreview.Name = "webTemplatePreview"
        Me.webTemplatePreview.Size = New System.Drawing.Size(791, 272)
        Me.webTemplatePreview.TabIndex = 28
        Me.webTemplatePreview.TabStop = False
        Me.webTemplatePreview.WebBrowserShortcutsEnabled = False
        '
        'panelForWebBrowserBorder
        '
        Me.panelForWebBrowserBorder.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panelForWebBrowserBorder.Controls.Add(Me.webTemplatePreview)
        Me.panelForWebBrowserBorder.Location = New System.Drawing.Point(8, 292)
        Me.panelForWebBrowserBorder.Margin = New System.Windows.Forms.Padding(0)
        Me.panelForWebBrowserBorder.Name = "panelForWebBrowserBorder"
        Me.panelForWebBrowserBorder.Size = New System.Drawing.Size(794, 275)
        Me.panelForWebBrowserBorder.TabIndex = 29
        '
        'EditEmailDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(814, 607)
        Me.Controls.Add(Me.panelForWebBrowserBorder)
        Me.Controls.Add(Me.EmailItemGroupBox)
        Me.Controls.Add(Me.txtFrom)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.chkIncludeCustomerBCC)
        Me.Controls.Add(Me.chkIncludeCustomerCC)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.chkIncludeCustomerTo)
        Me.Controls.Add(Me.cmbEmailTemplates)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtBCC)
        Me.Controls.Add(Me.txtCC)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtTo)
        Me.Controls.Add(Me.Label2)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EditEmailDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Email Setup"
        Me.EmailItemGroupBox.ResumeLayout(False)
        Me.panelForWebBrowserBorder.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtCC As System.Windows.Forms.TextBox
    Friend WithEvents txtBCC As System.Windows.Forms.TextBox
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbEmailTemplates As System.Windows.Forms.ComboBox
    Friend WithEvents chkIncludeCustomerTo As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkIncludeCustomerCC As System.Windows.Forms.CheckBox
    Friend WithEvents chkIncludeCustomerBCC As System.Windows.Forms.CheckBox
    Friend WithEvents btnEditTemplates As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents chkSent As System.Windows.Forms.CheckBox
    Friend WithEvents EmailItemGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents webTemplatePreview As System.Windows.Forms.WebBrowser
    Friend WithEvents panelForWebBrowserBorder As System.Windows.Forms.Panel
End Class
