<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditItemForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditItemForm))
        Me.ItemTypes = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ItemLabel = New System.Windows.Forms.TextBox()
        Me.FormatTypes = New System.Windows.Forms.ListBox()
        Me.ChoicesGroupBox = New System.Windows.Forms.GroupBox()
        Me.btnChoiceDelete = New System.Windows.Forms.Button()
        Me.btnChoiceAdd = New System.Windows.Forms.Button()
        Me.Choices = New System.Windows.Forms.ListBox()
        Me.ChoiceAddValue = New System.Windows.Forms.TextBox()
        Me.LinkGroupBox = New System.Windows.Forms.GroupBox()
        Me.btnLinkBrowse = New System.Windows.Forms.Button()
        Me.LinkPath = New System.Windows.Forms.TextBox()
        Me.PanelChoice = New System.Windows.Forms.Panel()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.PanelText = New System.Windows.Forms.Panel()
        Me.FormatGroupBox = New System.Windows.Forms.GroupBox()
        Me.PanelLink = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PanelNoSetup = New System.Windows.Forms.Panel()
        Me.NoSetupGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PanelJobItem = New System.Windows.Forms.Panel()
        Me.JobItemGroupBox = New System.Windows.Forms.GroupBox()
        Me.chkJobWasTriggered = New System.Windows.Forms.CheckBox()
        Me.RadioButtonJobItemTrigger = New System.Windows.Forms.RadioButton()
        Me.RadioButtonJobItemEnable = New System.Windows.Forms.RadioButton()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PanelEmailItem = New System.Windows.Forms.Panel()
        Me.EmailItemGroupBox = New System.Windows.Forms.GroupBox()
        Me.chkEmailWasTriggered = New System.Windows.Forms.CheckBox()
        Me.RadioButtonEmailItemTrigger = New System.Windows.Forms.RadioButton()
        Me.RadioButtonEmailItemEnable = New System.Windows.Forms.RadioButton()
        Me.chkEmailConfirmation = New System.Windows.Forms.CheckBox()
        Me.ChoicesGroupBox.SuspendLayout()
        Me.LinkGroupBox.SuspendLayout()
        Me.PanelChoice.SuspendLayout()
        Me.PanelText.SuspendLayout()
        Me.FormatGroupBox.SuspendLayout()
        Me.PanelLink.SuspendLayout()
        Me.PanelNoSetup.SuspendLayout()
        Me.NoSetupGroupBox.SuspendLayout()
        Me.PanelJobItem.SuspendLayout()
        Me.JobItemGroupBox.SuspendLayout()
        Me.PanelEmailItem.SuspendLayout()
        Me.EmailItemGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'ItemTypes
        '
        Me.ItemTypes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ItemTypes.FormattingEnabled = True
        Me.ItemTypes.ItemHeight = 18
        Me.ItemTypes.Location = New System.Drawing.Point(15, 76)
        Me.ItemTypes.Margin = New System.Windows.Forms.Padding(4)
        Me.ItemTypes.Name = "ItemTypes"
        Me.ItemTypes.Size = New System.Drawing.Size(246, 202)
        Me.ItemTypes.Sorted = True
        Me.ItemTypes.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 18)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Item Type"
        '
        'btnSave
        '
        Me.btnSave.Enabled = False
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.Location = New System.Drawing.Point(15, 285)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(101, 27)
        Me.btnSave.TabIndex = 7
        Me.btnSave.Text = "&Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Location = New System.Drawing.Point(160, 285)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(101, 27)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 18)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Item Label"
        '
        'ItemLabel
        '
        Me.ItemLabel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ItemLabel.Location = New System.Drawing.Point(15, 24)
        Me.ItemLabel.Name = "ItemLabel"
        Me.ItemLabel.Size = New System.Drawing.Size(246, 25)
        Me.ItemLabel.TabIndex = 0
        '
        'FormatTypes
        '
        Me.FormatTypes.Enabled = False
        Me.FormatTypes.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormatTypes.FormattingEnabled = True
        Me.FormatTypes.ItemHeight = 18
        Me.FormatTypes.Location = New System.Drawing.Point(11, 35)
        Me.FormatTypes.Margin = New System.Windows.Forms.Padding(4)
        Me.FormatTypes.Name = "FormatTypes"
        Me.FormatTypes.Size = New System.Drawing.Size(117, 94)
        Me.FormatTypes.Sorted = True
        Me.FormatTypes.TabIndex = 2
        '
        'ChoicesGroupBox
        '
        Me.ChoicesGroupBox.Controls.Add(Me.btnChoiceDelete)
        Me.ChoicesGroupBox.Controls.Add(Me.btnChoiceAdd)
        Me.ChoicesGroupBox.Controls.Add(Me.Choices)
        Me.ChoicesGroupBox.Controls.Add(Me.ChoiceAddValue)
        Me.ChoicesGroupBox.Location = New System.Drawing.Point(4, 6)
        Me.ChoicesGroupBox.Name = "ChoicesGroupBox"
        Me.ChoicesGroupBox.Size = New System.Drawing.Size(408, 164)
        Me.ChoicesGroupBox.TabIndex = 10
        Me.ChoicesGroupBox.TabStop = False
        Me.ChoicesGroupBox.Text = "Choice Item"
        '
        'btnChoiceDelete
        '
        Me.btnChoiceDelete.Enabled = False
        Me.btnChoiceDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChoiceDelete.Location = New System.Drawing.Point(287, 125)
        Me.btnChoiceDelete.Name = "btnChoiceDelete"
        Me.btnChoiceDelete.Size = New System.Drawing.Size(110, 27)
        Me.btnChoiceDelete.TabIndex = 6
        Me.btnChoiceDelete.Text = "&Delete"
        Me.btnChoiceDelete.UseVisualStyleBackColor = True
        '
        'btnChoiceAdd
        '
        Me.btnChoiceAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChoiceAdd.Location = New System.Drawing.Point(286, 26)
        Me.btnChoiceAdd.Name = "btnChoiceAdd"
        Me.btnChoiceAdd.Size = New System.Drawing.Size(110, 27)
        Me.btnChoiceAdd.TabIndex = 5
        Me.btnChoiceAdd.Text = "&Add"
        Me.btnChoiceAdd.UseVisualStyleBackColor = True
        '
        'Choices
        '
        Me.Choices.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Choices.FormattingEnabled = True
        Me.Choices.ItemHeight = 18
        Me.Choices.Location = New System.Drawing.Point(11, 58)
        Me.Choices.Margin = New System.Windows.Forms.Padding(4)
        Me.Choices.Name = "Choices"
        Me.Choices.Size = New System.Drawing.Size(269, 94)
        Me.Choices.Sorted = True
        Me.Choices.TabIndex = 4
        '
        'ChoiceAddValue
        '
        Me.ChoiceAddValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ChoiceAddValue.Location = New System.Drawing.Point(11, 26)
        Me.ChoiceAddValue.Name = "ChoiceAddValue"
        Me.ChoiceAddValue.Size = New System.Drawing.Size(269, 25)
        Me.ChoiceAddValue.TabIndex = 3
        '
        'LinkGroupBox
        '
        Me.LinkGroupBox.Controls.Add(Me.btnLinkBrowse)
        Me.LinkGroupBox.Controls.Add(Me.LinkPath)
        Me.LinkGroupBox.Location = New System.Drawing.Point(4, 6)
        Me.LinkGroupBox.Name = "LinkGroupBox"
        Me.LinkGroupBox.Size = New System.Drawing.Size(408, 164)
        Me.LinkGroupBox.TabIndex = 13
        Me.LinkGroupBox.TabStop = False
        Me.LinkGroupBox.Text = "Link Item (URL or File Path)"
        '
        'btnLinkBrowse
        '
        Me.btnLinkBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLinkBrowse.Location = New System.Drawing.Point(149, 84)
        Me.btnLinkBrowse.Name = "btnLinkBrowse"
        Me.btnLinkBrowse.Size = New System.Drawing.Size(110, 27)
        Me.btnLinkBrowse.TabIndex = 5
        Me.btnLinkBrowse.Text = "&Browse"
        Me.btnLinkBrowse.UseVisualStyleBackColor = True
        '
        'LinkPath
        '
        Me.LinkPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LinkPath.Location = New System.Drawing.Point(11, 53)
        Me.LinkPath.Name = "LinkPath"
        Me.LinkPath.Size = New System.Drawing.Size(391, 25)
        Me.LinkPath.TabIndex = 3
        '
        'PanelChoice
        '
        Me.PanelChoice.Controls.Add(Me.ChoicesGroupBox)
        Me.PanelChoice.Location = New System.Drawing.Point(268, 91)
        Me.PanelChoice.Name = "PanelChoice"
        Me.PanelChoice.Size = New System.Drawing.Size(417, 176)
        Me.PanelChoice.TabIndex = 15
        Me.PanelChoice.Visible = False
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(699, 327)
        Me.ShapeContainer1.TabIndex = 16
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        Me.LineShape1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.LineShape1.Enabled = False
        Me.LineShape1.Name = "LineShape1"
        Me.LineShape1.Visible = False
        Me.LineShape1.X1 = 4
        Me.LineShape1.X2 = 571
        Me.LineShape1.Y1 = 15
        Me.LineShape1.Y2 = 15
        '
        'PanelText
        '
        Me.PanelText.Controls.Add(Me.FormatGroupBox)
        Me.PanelText.Location = New System.Drawing.Point(268, 91)
        Me.PanelText.Name = "PanelText"
        Me.PanelText.Size = New System.Drawing.Size(417, 176)
        Me.PanelText.TabIndex = 17
        Me.PanelText.Visible = False
        '
        'FormatGroupBox
        '
        Me.FormatGroupBox.Controls.Add(Me.FormatTypes)
        Me.FormatGroupBox.Location = New System.Drawing.Point(4, 6)
        Me.FormatGroupBox.Name = "FormatGroupBox"
        Me.FormatGroupBox.Size = New System.Drawing.Size(408, 164)
        Me.FormatGroupBox.TabIndex = 20
        Me.FormatGroupBox.TabStop = False
        Me.FormatGroupBox.Text = "Item Format"
        '
        'PanelLink
        '
        Me.PanelLink.Controls.Add(Me.LinkGroupBox)
        Me.PanelLink.Location = New System.Drawing.Point(268, 91)
        Me.PanelLink.Name = "PanelLink"
        Me.PanelLink.Size = New System.Drawing.Size(417, 176)
        Me.PanelLink.TabIndex = 18
        Me.PanelLink.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Yellow
        Me.Label3.Enabled = False
        Me.Label3.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(274, 63)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(404, 19)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Multiple Panels are stacked here, names start with 'Panel'"
        Me.Label3.Visible = False
        '
        'PanelNoSetup
        '
        Me.PanelNoSetup.Controls.Add(Me.NoSetupGroupBox)
        Me.PanelNoSetup.Location = New System.Drawing.Point(268, 91)
        Me.PanelNoSetup.Name = "PanelNoSetup"
        Me.PanelNoSetup.Size = New System.Drawing.Size(417, 176)
        Me.PanelNoSetup.TabIndex = 21
        Me.PanelNoSetup.Visible = False
        '
        'NoSetupGroupBox
        '
        Me.NoSetupGroupBox.Controls.Add(Me.Label4)
        Me.NoSetupGroupBox.Location = New System.Drawing.Point(4, 6)
        Me.NoSetupGroupBox.Name = "NoSetupGroupBox"
        Me.NoSetupGroupBox.Size = New System.Drawing.Size(408, 164)
        Me.NoSetupGroupBox.TabIndex = 13
        Me.NoSetupGroupBox.TabStop = False
        Me.NoSetupGroupBox.Text = "Item"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(107, 73)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(194, 18)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "(no additional setup required)"
        '
        'PanelJobItem
        '
        Me.PanelJobItem.Controls.Add(Me.JobItemGroupBox)
        Me.PanelJobItem.Location = New System.Drawing.Point(268, 91)
        Me.PanelJobItem.Name = "PanelJobItem"
        Me.PanelJobItem.Size = New System.Drawing.Size(417, 176)
        Me.PanelJobItem.TabIndex = 22
        Me.PanelJobItem.Visible = False
        '
        'JobItemGroupBox
        '
        Me.JobItemGroupBox.Controls.Add(Me.chkJobWasTriggered)
        Me.JobItemGroupBox.Controls.Add(Me.RadioButtonJobItemTrigger)
        Me.JobItemGroupBox.Controls.Add(Me.RadioButtonJobItemEnable)
        Me.JobItemGroupBox.Location = New System.Drawing.Point(4, 6)
        Me.JobItemGroupBox.Name = "JobItemGroupBox"
        Me.JobItemGroupBox.Size = New System.Drawing.Size(408, 164)
        Me.JobItemGroupBox.TabIndex = 13
        Me.JobItemGroupBox.TabStop = False
        Me.JobItemGroupBox.Text = "Job Item"
        '
        'chkJobWasTriggered
        '
        Me.chkJobWasTriggered.AutoSize = True
        Me.chkJobWasTriggered.Location = New System.Drawing.Point(36, 106)
        Me.chkJobWasTriggered.Name = "chkJobWasTriggered"
        Me.chkJobWasTriggered.Size = New System.Drawing.Size(183, 17)
        Me.chkJobWasTriggered.TabIndex = 2
        Me.chkJobWasTriggered.Text = "Job Creation Has Been Triggered"
        Me.ToolTip1.SetToolTip(Me.chkJobWasTriggered, resources.GetString("chkJobWasTriggered.ToolTip"))
        Me.chkJobWasTriggered.UseVisualStyleBackColor = True
        '
        'RadioButtonJobItemTrigger
        '
        Me.RadioButtonJobItemTrigger.AutoSize = True
        Me.RadioButtonJobItemTrigger.Location = New System.Drawing.Point(36, 66)
        Me.RadioButtonJobItemTrigger.Name = "RadioButtonJobItemTrigger"
        Me.RadioButtonJobItemTrigger.Size = New System.Drawing.Size(265, 17)
        Me.RadioButtonJobItemTrigger.TabIndex = 1
        Me.RadioButtonJobItemTrigger.Text = "Prerequisites Enable and Trigger New Job Creation"
        Me.ToolTip1.SetToolTip(Me.RadioButtonJobItemTrigger, "Note: If no prerequisites are created for this job item, the new job creation wil" & _
        "l not be triggered.")
        Me.RadioButtonJobItemTrigger.UseVisualStyleBackColor = True
        '
        'RadioButtonJobItemEnable
        '
        Me.RadioButtonJobItemEnable.AutoSize = True
        Me.RadioButtonJobItemEnable.Checked = True
        Me.RadioButtonJobItemEnable.Location = New System.Drawing.Point(36, 36)
        Me.RadioButtonJobItemEnable.Name = "RadioButtonJobItemEnable"
        Me.RadioButtonJobItemEnable.Size = New System.Drawing.Size(164, 17)
        Me.RadioButtonJobItemEnable.TabIndex = 0
        Me.RadioButtonJobItemEnable.TabStop = True
        Me.RadioButtonJobItemEnable.Text = "Prerequisites Enable Job Item"
        Me.RadioButtonJobItemEnable.UseVisualStyleBackColor = True
        '
        'PanelEmailItem
        '
        Me.PanelEmailItem.Controls.Add(Me.EmailItemGroupBox)
        Me.PanelEmailItem.Location = New System.Drawing.Point(268, 91)
        Me.PanelEmailItem.Name = "PanelEmailItem"
        Me.PanelEmailItem.Size = New System.Drawing.Size(417, 176)
        Me.PanelEmailItem.TabIndex = 23
        Me.PanelEmailItem.Visible = False
        '
        'EmailItemGroupBox
        '
        Me.EmailItemGroupBox.Controls.Add(Me.chkEmailConfirmation)
        Me.EmailItemGroupBox.Controls.Add(Me.chkEmailWasTriggered)
        Me.EmailItemGroupBox.Controls.Add(Me.RadioButtonEmailItemTrigger)
        Me.EmailItemGroupBox.Controls.Add(Me.RadioButtonEmailItemEnable)
        Me.EmailItemGroupBox.Location = New System.Drawing.Point(4, 6)
        Me.EmailItemGroupBox.Name = "EmailItemGroupBox"
        Me.EmailItemGroupBox.Size = New System.Drawing.Size(408, 164)
        Me.EmailItemGroupBox.TabIndex = 13
        Me.EmailItemGroupBox.TabStop = False
        Me.EmailItemGroupBox.Text = "Email Item"
        '
        'chkEmailWasTriggered
        '
        Me.chkEmailWasTriggered.AutoSize = True
        Me.chkEmailWasTriggered.Location = New System.Drawing.Point(36, 94)
        Me.chkEmailWasTriggered.Name = "chkEmailWasTriggered"
        Me.chkEmailWasTriggered.Size = New System.Drawing.Size(216, 22)
        Me.chkEmailWasTriggered.TabIndex = 2
        Me.chkEmailWasTriggered.Text = "Send Email Has Been Triggered"
        Me.ToolTip1.SetToolTip(Me.chkEmailWasTriggered, resources.GetString("chkEmailWasTriggered.ToolTip"))
        Me.chkEmailWasTriggered.UseVisualStyleBackColor = True
        '
        'RadioButtonEmailItemTrigger
        '
        Me.RadioButtonEmailItemTrigger.AutoSize = True
        Me.RadioButtonEmailItemTrigger.Location = New System.Drawing.Point(36, 54)
        Me.RadioButtonEmailItemTrigger.Name = "RadioButtonEmailItemTrigger"
        Me.RadioButtonEmailItemTrigger.Size = New System.Drawing.Size(315, 22)
        Me.RadioButtonEmailItemTrigger.TabIndex = 1
        Me.RadioButtonEmailItemTrigger.Text = "Prerequisites Enable and Trigger Sending Email"
        Me.ToolTip1.SetToolTip(Me.RadioButtonEmailItemTrigger, "Note: If no prerequisites are created for this email item, the email will not be " & _
        "sent automatically.")
        Me.RadioButtonEmailItemTrigger.UseVisualStyleBackColor = True
        '
        'RadioButtonEmailItemEnable
        '
        Me.RadioButtonEmailItemEnable.AutoSize = True
        Me.RadioButtonEmailItemEnable.Checked = True
        Me.RadioButtonEmailItemEnable.Location = New System.Drawing.Point(36, 24)
        Me.RadioButtonEmailItemEnable.Name = "RadioButtonEmailItemEnable"
        Me.RadioButtonEmailItemEnable.Size = New System.Drawing.Size(223, 22)
        Me.RadioButtonEmailItemEnable.TabIndex = 0
        Me.RadioButtonEmailItemEnable.TabStop = True
        Me.RadioButtonEmailItemEnable.Text = "Prerequisites Enable Email Item"
        Me.RadioButtonEmailItemEnable.UseVisualStyleBackColor = True
        '
        'chkEmailConfirmation
        '
        Me.chkEmailConfirmation.AutoSize = True
        Me.chkEmailConfirmation.Checked = True
        Me.chkEmailConfirmation.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEmailConfirmation.Location = New System.Drawing.Point(36, 122)
        Me.chkEmailConfirmation.Name = "chkEmailConfirmation"
        Me.chkEmailConfirmation.Size = New System.Drawing.Size(257, 22)
        Me.chkEmailConfirmation.TabIndex = 3
        Me.chkEmailConfirmation.Text = "Require Confirmation Before Sending"
        Me.ToolTip1.SetToolTip(Me.chkEmailConfirmation, "If this is unchecked and the other requirements are met, the email will be sent w" & _
        "ithout prior notification.")
        Me.chkEmailConfirmation.UseVisualStyleBackColor = True
        '
        'EditItemForm
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(699, 327)
        Me.Controls.Add(Me.PanelEmailItem)
        Me.Controls.Add(Me.PanelJobItem)
        Me.Controls.Add(Me.PanelLink)
        Me.Controls.Add(Me.PanelNoSetup)
        Me.Controls.Add(Me.PanelChoice)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.PanelText)
        Me.Controls.Add(Me.ItemTypes)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.ItemLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ShapeContainer1)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EditItemForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add / Edit Item"
        Me.ChoicesGroupBox.ResumeLayout(False)
        Me.ChoicesGroupBox.PerformLayout()
        Me.LinkGroupBox.ResumeLayout(False)
        Me.LinkGroupBox.PerformLayout()
        Me.PanelChoice.ResumeLayout(False)
        Me.PanelText.ResumeLayout(False)
        Me.FormatGroupBox.ResumeLayout(False)
        Me.PanelLink.ResumeLayout(False)
        Me.PanelNoSetup.ResumeLayout(False)
        Me.NoSetupGroupBox.ResumeLayout(False)
        Me.NoSetupGroupBox.PerformLayout()
        Me.PanelJobItem.ResumeLayout(False)
        Me.JobItemGroupBox.ResumeLayout(False)
        Me.JobItemGroupBox.PerformLayout()
        Me.PanelEmailItem.ResumeLayout(False)
        Me.EmailItemGroupBox.ResumeLayout(False)
        Me.EmailItemGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ItemTypes As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ItemLabel As System.Windows.Forms.TextBox
    Friend WithEvents FormatTypes As System.Windows.Forms.ListBox
    Friend WithEvents ChoicesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnChoiceDelete As System.Windows.Forms.Button
    Friend WithEvents btnChoiceAdd As System.Windows.Forms.Button
    Friend WithEvents Choices As System.Windows.Forms.ListBox
    Friend WithEvents ChoiceAddValue As System.Windows.Forms.TextBox
    Friend WithEvents LinkGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents btnLinkBrowse As System.Windows.Forms.Button
    Friend WithEvents LinkPath As System.Windows.Forms.TextBox
    Friend WithEvents PanelChoice As System.Windows.Forms.Panel
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents PanelText As System.Windows.Forms.Panel
    Friend WithEvents PanelLink As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FormatGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents PanelNoSetup As System.Windows.Forms.Panel
    Friend WithEvents NoSetupGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PanelJobItem As System.Windows.Forms.Panel
    Friend WithEvents JobItemGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButtonJobItemTrigger As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonJobItemEnable As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkJobWasTriggered As System.Windows.Forms.CheckBox
    Friend WithEvents PanelEmailItem As System.Windows.Forms.Panel
    Friend WithEvents EmailItemGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents chkEmailConfirmation As System.Windows.Forms.CheckBox
    Friend WithEvents chkEmailWasTriggered As System.Windows.Forms.CheckBox
    Friend WithEvents RadioButtonEmailItemTrigger As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonEmailItemEnable As System.Windows.Forms.RadioButton
End Class
