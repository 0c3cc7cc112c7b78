<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BingAjaxControl
    Inherits BingAjaxBaseControl

    '  Component overrrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    '  NOTE: The following procedure is required by the Component Designer
    '  It can be modified using the Component Designer.  
    '  Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SRControl = New SmartRoutesControl()
        Me.MainSplitter = New System.Windows.Forms.SplitContainer()
        Me.StopsSplitter = New System.Windows.Forms.SplitContainer()
        Me.ListSplitter = New System.Windows.Forms.SplitContainer()
        Me.TechDateList = New System.Windows.Forms.ListView()
        Me.RouteDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColorKey = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.StopsList = New System.Windows.Forms.ListView()
        Me.StopNum = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.StopName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnReverse = New System.Windows.Forms.Button()
        Me.btnCollapse = New System.Windows.Forms.Button()
        Me.btnRefreshMap = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnOptimize = New System.Windows.Forms.Button()
        Me.btnReload = New System.Windows.Forms.Button()
        Me.gboxAddAddress = New System.Windows.Forms.GroupBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.txtState = New System.Windows.Forms.TextBox()
        Me.txtZip = New System.Windows.Forms.TextBox()
        Me.txtCity = New System.Windows.Forms.TextBox()
        Me.txtStreet = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainSplitter.Panel1.SuspendLayout()
        Me.MainSplitter.Panel2.SuspendLayout()
        Me.MainSplitter.SuspendLayout()
        CType(Me.StopsSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StopsSplitter.Panel1.SuspendLayout()
        Me.StopsSplitter.Panel2.SuspendLayout()
        Me.StopsSplitter.SuspendLayout()
        CType(Me.ListSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ListSplitter.Panel1.SuspendLayout()
        Me.ListSplitter.Panel2.SuspendLayout()
        Me.ListSplitter.SuspendLayout()
        Me.gboxAddAddress.SuspendLayout()
        Me.SuspendLayout()
        '
        'SRControl
        '
        Me.SRControl.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.SRControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SRControl.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.SRControl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.SRControl.Location = New System.Drawing.Point(0, 0)
        Me.SRControl.MyObjectForScripting = Nothing
        Me.SRControl.Name = "SRControl"
        Me.SRControl.Size = New System.Drawing.Size(496, 400)
        Me.SRControl.TabIndex = 6
        Me.SRControl.Visible = False
        '
        'MainSplitter
        '
        Me.MainSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.MainSplitter.Location = New System.Drawing.Point(0, 0)
        Me.MainSplitter.Name = "MainSplitter"
        '
        'MainSplitter.Panel1
        '
        Me.MainSplitter.Panel1.Controls.Add(Me.StopsSplitter)
        '
        'MainSplitter.Panel2
        '
        Me.MainSplitter.Panel2.Controls.Add(Me.SRControl)
        Me.MainSplitter.Size = New System.Drawing.Size(800, 400)
        Me.MainSplitter.SplitterDistance = 300
        Me.MainSplitter.TabIndex = 7
        Me.MainSplitter.Visible = False
        '
        'StopsSplitter
        '
        Me.StopsSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StopsSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.StopsSplitter.Location = New System.Drawing.Point(0, 0)
        Me.StopsSplitter.Name = "StopsSplitter"
        Me.StopsSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'StopsSplitter.Panel1
        '
        Me.StopsSplitter.Panel1.Controls.Add(Me.ListSplitter)
        '
        'StopsSplitter.Panel2
        '
        Me.StopsSplitter.Panel2.Controls.Add(Me.btnOptimize)
        Me.StopsSplitter.Panel2.Controls.Add(Me.btnReload)
        Me.StopsSplitter.Panel2.Controls.Add(Me.gboxAddAddress)
        Me.StopsSplitter.Size = New System.Drawing.Size(300, 400)
        Me.StopsSplitter.SplitterDistance = 197
        Me.StopsSplitter.TabIndex = 0
        '
        'ListSplitter
        '
        Me.ListSplitter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.ListSplitter.Location = New System.Drawing.Point(0, 0)
        Me.ListSplitter.Name = "ListSplitter"
        Me.ListSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ListSplitter.Panel1
        '
        Me.ListSplitter.Panel1.Controls.Add(Me.TechDateList)
        Me.ListSplitter.Panel1Collapsed = True
        Me.ListSplitter.Panel1MinSize = 0
        '
        'ListSplitter.Panel2
        '
        Me.ListSplitter.Panel2.Controls.Add(Me.StopsList)
        Me.ListSplitter.Panel2.Controls.Add(Me.btnReverse)
        Me.ListSplitter.Panel2.Controls.Add(Me.btnCollapse)
        Me.ListSplitter.Panel2.Controls.Add(Me.btnRefreshMap)
        Me.ListSplitter.Panel2.Controls.Add(Me.btnUp)
        Me.ListSplitter.Panel2.Controls.Add(Me.btnDown)
        Me.ListSplitter.Panel2.Controls.Add(Me.btnDelete)
        Me.ListSplitter.Size = New System.Drawing.Size(300, 197)
        Me.ListSplitter.SplitterDistance = 25
        Me.ListSplitter.SplitterWidth = 1
        Me.ListSplitter.TabIndex = 0
        '
        'TechDateList
        '
        Me.TechDateList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TechDateList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.RouteDate, Me.ColorKey})
        Me.TechDateList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.TechDateList.HideSelection = False
        Me.TechDateList.LabelWrap = False
        Me.TechDateList.Location = New System.Drawing.Point(0, 0)
        Me.TechDateList.Margin = New System.Windows.Forms.Padding(0)
        Me.TechDateList.MultiSelect = False
        Me.TechDateList.Name = "TechDateList"
        Me.TechDateList.ShowGroups = False
        Me.TechDateList.Size = New System.Drawing.Size(258, 25)
        Me.TechDateList.TabIndex = 0
        Me.TechDateList.UseCompatibleStateImageBehavior = False
        Me.TechDateList.View = System.Windows.Forms.View.Details
        '
        'RouteDate
        '
        Me.RouteDate.Text = "Route Date"
        Me.RouteDate.Width = 223
        '
        'ColorKey
        '
        Me.ColorKey.Text = "Color"
        Me.ColorKey.Width = 10
        '
        'StopsList
        '
        Me.StopsList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top _
                    Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.StopNum, Me.StopName})
        Me.StopsList.FullRowSelect = True
        Me.StopsList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.StopsList.HideSelection = False
        Me.StopsList.LabelWrap = False
        Me.StopsList.Location = New System.Drawing.Point(0, 0)
        Me.StopsList.Margin = New System.Windows.Forms.Padding(0)
        Me.StopsList.MultiSelect = False
        Me.StopsList.Name = "StopsList"
        Me.StopsList.ShowGroups = False
        Me.StopsList.Size = New System.Drawing.Size(258, 197)
        Me.StopsList.TabIndex = 0
        Me.StopsList.UseCompatibleStateImageBehavior = False
        Me.StopsList.View = System.Windows.Forms.View.Details
        '
        'StopNum
        '
        Me.StopNum.Text = "000"
        Me.StopNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.StopNum.Width = 34
        '
        'StopName
        '
        Me.StopName.Text = "Stop Name"
        Me.StopName.Width = 199
        '
        'btnReverse
        '
        Me.btnReverse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReverse.BackColor = System.Drawing.Color.Transparent
        Me.btnReverse.Enabled = False
        Me.btnReverse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReverse.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnReverse.Image = My.Resources.Resources.view_refresh_8
        Me.btnReverse.Location = New System.Drawing.Point(266, 169)
        Me.btnReverse.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnReverse.Name = "btnReverse"
        Me.btnReverse.Size = New System.Drawing.Size(29, 27)
        Me.btnReverse.TabIndex = 7
        Me.btnReverse.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnReverse.UseVisualStyleBackColor = False
        '
        'btnCollapse
        '
        Me.btnCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCollapse.BackColor = System.Drawing.Color.Transparent
        Me.btnCollapse.FlatAppearance.BorderSize = 0
        Me.btnCollapse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCollapse.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnCollapse.Image = My.Resources.Resources.left_arrow
        Me.btnCollapse.Location = New System.Drawing.Point(271, 0)
        Me.btnCollapse.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCollapse.Name = "btnCollapse"
        Me.btnCollapse.Size = New System.Drawing.Size(29, 27)
        Me.btnCollapse.TabIndex = 2
        Me.btnCollapse.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCollapse.UseVisualStyleBackColor = False
        '
        'btnRefreshMap
        '
        Me.btnRefreshMap.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefreshMap.BackColor = System.Drawing.Color.Transparent
        Me.btnRefreshMap.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRefreshMap.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnRefreshMap.Image = My.Resources.Resources.view_refresh_7
        Me.btnRefreshMap.Location = New System.Drawing.Point(266, 37)
        Me.btnRefreshMap.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnRefreshMap.Name = "btnRefreshMap"
        Me.btnRefreshMap.Size = New System.Drawing.Size(29, 27)
        Me.btnRefreshMap.TabIndex = 3
        Me.btnRefreshMap.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRefreshMap.UseVisualStyleBackColor = False
        '
        'btnUp
        '
        Me.btnUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUp.BackColor = System.Drawing.Color.Transparent
        Me.btnUp.Enabled = False
        Me.btnUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnUp.Image = My.Resources.Resources.ArrowUp2
        Me.btnUp.Location = New System.Drawing.Point(265, 70)
        Me.btnUp.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(29, 27)
        Me.btnUp.TabIndex = 4
        Me.btnUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUp.UseVisualStyleBackColor = False
        '
        'btnDown
        '
        Me.btnDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDown.BackColor = System.Drawing.Color.Transparent
        Me.btnDown.Enabled = False
        Me.btnDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDown.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnDown.Image = My.Resources.Resources.ArrowDown2
        Me.btnDown.Location = New System.Drawing.Point(265, 103)
        Me.btnDown.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(29, 27)
        Me.btnDown.TabIndex = 5
        Me.btnDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDown.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete.Enabled = False
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnDelete.Image = My.Resources.Resources.editdelete7
        Me.btnDelete.Location = New System.Drawing.Point(265, 136)
        Me.btnDelete.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(29, 27)
        Me.btnDelete.TabIndex = 6
        Me.btnDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'btnOptimize
        '
        Me.btnOptimize.Enabled = False
        Me.btnOptimize.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOptimize.Image = My.Resources.Resources.ProjectEdit2
        Me.btnOptimize.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOptimize.Location = New System.Drawing.Point(124, 3)
        Me.btnOptimize.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOptimize.Name = "btnOptimize"
        Me.btnOptimize.Size = New System.Drawing.Size(133, 32)
        Me.btnOptimize.TabIndex = 1
        Me.btnOptimize.Text = "&Optimize Stops"
        Me.btnOptimize.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnOptimize.UseVisualStyleBackColor = False
        '
        'btnReload
        '
        Me.btnReload.AutoSize = True
        Me.btnReload.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnReload.Image = My.Resources.Resources.EditUndo
        Me.btnReload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnReload.Location = New System.Drawing.Point(8, 3)
        Me.btnReload.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnReload.Name = "btnReload"
        Me.btnReload.Size = New System.Drawing.Size(108, 32)
        Me.btnReload.TabIndex = 0
        Me.btnReload.Text = "&Reset Stops"
        Me.btnReload.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'gboxAddAddress
        '
        Me.gboxAddAddress.Controls.Add(Me.btnAdd)
        Me.gboxAddAddress.Controls.Add(Me.txtState)
        Me.gboxAddAddress.Controls.Add(Me.txtZip)
        Me.gboxAddAddress.Controls.Add(Me.txtCity)
        Me.gboxAddAddress.Controls.Add(Me.txtStreet)
        Me.gboxAddAddress.Controls.Add(Me.Label4)
        Me.gboxAddAddress.Controls.Add(Me.Label3)
        Me.gboxAddAddress.Controls.Add(Me.Label2)
        Me.gboxAddAddress.Controls.Add(Me.Label1)
        Me.gboxAddAddress.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.gboxAddAddress.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.gboxAddAddress.Location = New System.Drawing.Point(5, 38)
        Me.gboxAddAddress.Name = "gboxAddAddress"
        Me.gboxAddAddress.Size = New System.Drawing.Size(288, 155)
        Me.gboxAddAddress.TabIndex = 2
        Me.gboxAddAddress.TabStop = False
        Me.gboxAddAddress.Text = "Add a Stop"
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.BackColor = System.Drawing.Color.Transparent
        Me.btnAdd.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAdd.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnAdd.Image = My.Resources.Resources.list_add_6
        Me.btnAdd.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAdd.Location = New System.Drawing.Point(99, 122)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(91, 27)
        Me.btnAdd.TabIndex = 13
        Me.btnAdd.Text = "&Add Stop"
        Me.btnAdd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAdd.UseVisualStyleBackColor = False
        '
        'txtState
        '
        Me.txtState.Location = New System.Drawing.Point(165, 93)
        Me.txtState.Name = "txtState"
        Me.txtState.Size = New System.Drawing.Size(37, 25)
        Me.txtState.TabIndex = 11
        '
        'txtZip
        '
        Me.txtZip.Location = New System.Drawing.Point(206, 93)
        Me.txtZip.Name = "txtZip"
        Me.txtZip.Size = New System.Drawing.Size(77, 25)
        Me.txtZip.TabIndex = 12
        '
        'txtCity
        '
        Me.txtCity.Location = New System.Drawing.Point(4, 93)
        Me.txtCity.Name = "txtCity"
        Me.txtCity.Size = New System.Drawing.Size(157, 25)
        Me.txtCity.TabIndex = 10
        '
        'txtStreet
        '
        Me.txtStreet.Location = New System.Drawing.Point(4, 42)
        Me.txtStreet.Name = "txtStreet"
        Me.txtStreet.Size = New System.Drawing.Size(279, 25)
        Me.txtStreet.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(211, 70)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 18)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Zip"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(165, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 18)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "State"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 70)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 18)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "City"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(46, 18)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Street"
        '
        'BingAjaxControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.MainSplitter)
        Me.Name = "BingAjaxControl"
        Me.Size = New System.Drawing.Size(800, 400)
        Me.MainSplitter.Panel1.ResumeLayout(False)
        Me.MainSplitter.Panel2.ResumeLayout(False)
        CType(Me.MainSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainSplitter.ResumeLayout(False)
        Me.StopsSplitter.Panel1.ResumeLayout(False)
        Me.StopsSplitter.Panel2.ResumeLayout(False)
        Me.StopsSplitter.Panel2.PerformLayout()
        CType(Me.StopsSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StopsSplitter.ResumeLayout(False)
        Me.ListSplitter.Panel1.ResumeLayout(False)
        Me.ListSplitter.Panel2.ResumeLayout(False)
        CType(Me.ListSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ListSplitter.ResumeLayout(False)
        Me.gboxAddAddress.ResumeLayout(False)
        Me.gboxAddAddress.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SRControl As SmartRoutesControl
    Friend WithEvents StopsSplitter As SplitContainer
    Friend WithEvents StopsList As ListView
    Friend WithEvents StopNum As ColumnHeader
    Friend WithEvents StopName As ColumnHeader
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnUp As Button
    Friend WithEvents btnDown As Button
    Friend WithEvents btnReload As Button
    Friend WithEvents btnOptimize As Button
    Friend WithEvents gboxAddAddress As GroupBox
    Friend WithEvents Label1 As Label
    Friend WithEvents txtState As TextBox
    Friend WithEvents txtZip As TextBox
    Friend WithEvents txtCity As TextBox
    Friend WithEvents txtStreet As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnAdd As Button
    Friend WithEvents btnRefreshMap As Button
    Friend WithEvents btnReverse As Button
    Friend WithEvents btnCollapse As Button
    Public WithEvents MainSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents ListSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents TechDateList As System.Windows.Forms.ListView
    Friend WithEvents RouteDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColorKey As System.Windows.Forms.ColumnHeader
End Class
