<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainProjectForm
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.BaseSplit = New System.Windows.Forms.SplitContainer()
        Me.PanelMenu1 = New System.Windows.Forms.Panel()
        Me.btnTestStuff = New System.Windows.Forms.Button()
        Me.btnProjectList = New System.Windows.Forms.Button()
        Me.btnSaveExit = New System.Windows.Forms.Button()
        Me.linkCustomer = New System.Windows.Forms.LinkLabel()
        Me.ProjectNameLabel = New System.Windows.Forms.Label()
        Me.PanelMenu2 = New System.Windows.Forms.Panel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnUndo = New System.Windows.Forms.Button()
        Me.btnRename = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.btnEditMode = New System.Windows.Forms.Button()
        Me.chkActive = New System.Windows.Forms.CheckBox()
        Me.chkTemplate = New System.Windows.Forms.CheckBox()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.PhasesItemsSplit = New System.Windows.Forms.SplitContainer()
        Me.PhasesControlsSplit = New System.Windows.Forms.SplitContainer()
        Me.btnPhaseEdit = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnPhaseDown = New System.Windows.Forms.Button()
        Me.btnPhaseUp = New System.Windows.Forms.Button()
        Me.PhasesGrid = New System.Windows.Forms.DataGridView()
        Me.PhaseItemsControlsSplit = New System.Windows.Forms.SplitContainer()
        Me.btnPhaseItemEdit = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnItemDown = New System.Windows.Forms.Button()
        Me.btnItemUp = New System.Windows.Forms.Button()
        Me.PhaseItemsGrid = New System.Windows.Forms.DataGridView()
        Me.ItemSetupContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ItemSetupEditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ItemSetupInsertBeforeMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ItemSetupInsertAfterMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ItemSetupDeleteMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.GridSetupContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.GridSetupAddMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ItemDataContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ItemDataClearMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ItemDataEditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.GridEditToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.PreReqDataContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PreReqValuesEditMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomerLinkToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ActionBufferTimer = New System.Windows.Forms.Timer(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PhaseSortColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PhaseLabelColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PhaseItemSortColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PhaseItemLabelColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PhaseItemValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.BaseSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BaseSplit.Panel1.SuspendLayout()
        Me.BaseSplit.Panel2.SuspendLayout()
        Me.BaseSplit.SuspendLayout()
        Me.PanelMenu1.SuspendLayout()
        Me.PanelMenu2.SuspendLayout()
        CType(Me.PhasesItemsSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PhasesItemsSplit.Panel1.SuspendLayout()
        Me.PhasesItemsSplit.Panel2.SuspendLayout()
        Me.PhasesItemsSplit.SuspendLayout()
        CType(Me.PhasesControlsSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PhasesControlsSplit.Panel1.SuspendLayout()
        Me.PhasesControlsSplit.Panel2.SuspendLayout()
        Me.PhasesControlsSplit.SuspendLayout()
        CType(Me.PhasesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PhaseItemsControlsSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PhaseItemsControlsSplit.Panel1.SuspendLayout()
        Me.PhaseItemsControlsSplit.Panel2.SuspendLayout()
        Me.PhaseItemsControlsSplit.SuspendLayout()
        CType(Me.PhaseItemsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ItemSetupContextMenu.SuspendLayout()
        Me.GridSetupContextMenu.SuspendLayout()
        Me.ItemDataContextMenu.SuspendLayout()
        Me.PreReqDataContextMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'BaseSplit
        '
        Me.BaseSplit.BackColor = System.Drawing.SystemColors.Window
        Me.BaseSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BaseSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.BaseSplit.IsSplitterFixed = True
        Me.BaseSplit.Location = New System.Drawing.Point(0, 0)
        Me.BaseSplit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BaseSplit.Name = "BaseSplit"
        Me.BaseSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'BaseSplit.Panel1
        '
        Me.BaseSplit.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.BaseSplit.Panel1.Controls.Add(Me.PanelMenu1)
        Me.BaseSplit.Panel1.Controls.Add(Me.PanelMenu2)
        '
        'BaseSplit.Panel2
        '
        Me.BaseSplit.Panel2.Controls.Add(Me.PhasesItemsSplit)
        Me.BaseSplit.Size = New System.Drawing.Size(1000, 443)
        Me.BaseSplit.SplitterDistance = 80
        Me.BaseSplit.TabIndex = 5
        '
        'PanelMenu1
        '
        Me.PanelMenu1.BackColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(78, Byte), Integer), CType(CType(148, Byte), Integer))
        Me.PanelMenu1.Controls.Add(Me.btnTestStuff)
        Me.PanelMenu1.Controls.Add(Me.btnProjectList)
        Me.PanelMenu1.Controls.Add(Me.btnSaveExit)
        Me.PanelMenu1.Controls.Add(Me.linkCustomer)
        Me.PanelMenu1.Controls.Add(Me.ProjectNameLabel)
        Me.PanelMenu1.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelMenu1.Location = New System.Drawing.Point(0, 0)
        Me.PanelMenu1.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelMenu1.Name = "PanelMenu1"
        Me.PanelMenu1.Size = New System.Drawing.Size(1000, 47)
        Me.PanelMenu1.TabIndex = 1
        Me.PanelMenu1.Tag = "Header1"
        '
        'btnTestStuff
        '
        Me.btnTestStuff.BackColor = System.Drawing.Color.Yellow
        Me.btnTestStuff.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnTestStuff.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTestStuff.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnTestStuff.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnTestStuff.Location = New System.Drawing.Point(484, 15)
        Me.btnTestStuff.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnTestStuff.Name = "btnTestStuff"
        Me.btnTestStuff.Size = New System.Drawing.Size(78, 27)
        Me.btnTestStuff.TabIndex = 8
        Me.btnTestStuff.Text = "&Test Stuff"
        Me.btnTestStuff.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnTestStuff.UseVisualStyleBackColor = False
        Me.btnTestStuff.Visible = False
        '
        'btnProjectList
        '
        Me.btnProjectList.BackColor = System.Drawing.Color.Transparent
        Me.btnProjectList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnProjectList.ForeColor = System.Drawing.Color.White
        Me.btnProjectList.Image = My.Resources.ProjectList3
        Me.btnProjectList.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnProjectList.Location = New System.Drawing.Point(314, 3)
        Me.btnProjectList.Margin = New System.Windows.Forms.Padding(0)
        Me.btnProjectList.Name = "btnProjectList"
        Me.btnProjectList.Size = New System.Drawing.Size(224, 27)
        Me.btnProjectList.TabIndex = 3
        Me.btnProjectList.Text = "&Project List Not Visible"
        Me.btnProjectList.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnProjectList.UseVisualStyleBackColor = False
        Me.btnProjectList.Visible = False
        '
        'btnSaveExit
        '
        Me.btnSaveExit.BackColor = System.Drawing.Color.Transparent
        Me.btnSaveExit.Enabled = False
        Me.btnSaveExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSaveExit.ForeColor = System.Drawing.Color.White
        Me.btnSaveExit.Image = My.Resources.Check2
        Me.btnSaveExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSaveExit.Location = New System.Drawing.Point(287, 15)
        Me.btnSaveExit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnSaveExit.Name = "btnSaveExit"
        Me.btnSaveExit.Size = New System.Drawing.Size(211, 27)
        Me.btnSaveExit.TabIndex = 5
        Me.btnSaveExit.Text = "Save &And Close Not Visible"
        Me.btnSaveExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSaveExit.UseVisualStyleBackColor = False
        Me.btnSaveExit.Visible = False
        '
        'linkCustomer
        '
        Me.linkCustomer.ActiveLinkColor = System.Drawing.Color.White
        Me.linkCustomer.BackColor = System.Drawing.Color.Transparent
        Me.linkCustomer.DisabledLinkColor = System.Drawing.SystemColors.Control
        Me.linkCustomer.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkCustomer.ForeColor = System.Drawing.Color.White
        Me.linkCustomer.LinkColor = System.Drawing.Color.White
        Me.linkCustomer.Location = New System.Drawing.Point(618, 11)
        Me.linkCustomer.Name = "linkCustomer"
        Me.linkCustomer.Size = New System.Drawing.Size(379, 23)
        Me.linkCustomer.TabIndex = 19
        Me.linkCustomer.TabStop = True
        Me.linkCustomer.Text = "(none)"
        Me.CustomerLinkToolTip.SetToolTip(Me.linkCustomer, "Click to open the project customer.")
        Me.linkCustomer.VisitedLinkColor = System.Drawing.Color.White
        '
        'ProjectNameLabel
        '
        Me.ProjectNameLabel.Font = New System.Drawing.Font("Calibri", 21.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProjectNameLabel.ForeColor = System.Drawing.Color.White
        Me.ProjectNameLabel.Location = New System.Drawing.Point(3, 3)
        Me.ProjectNameLabel.Name = "ProjectNameLabel"
        Me.ProjectNameLabel.Size = New System.Drawing.Size(609, 39)
        Me.ProjectNameLabel.TabIndex = 13
        Me.ProjectNameLabel.Text = "Project Name"
        '
        'PanelMenu2
        '
        Me.PanelMenu2.BackColor = System.Drawing.Color.FromArgb(CType(CType(70, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(149, Byte), Integer))
        Me.PanelMenu2.Controls.Add(Me.btnSave)
        Me.PanelMenu2.Controls.Add(Me.btnUndo)
        Me.PanelMenu2.Controls.Add(Me.btnRename)
        Me.PanelMenu2.Controls.Add(Me.btnCopy)
        Me.PanelMenu2.Controls.Add(Me.btnDelete)
        Me.PanelMenu2.Controls.Add(Me.btnExit)
        Me.PanelMenu2.Controls.Add(Me.btnEditMode)
        Me.PanelMenu2.Controls.Add(Me.chkActive)
        Me.PanelMenu2.Controls.Add(Me.chkTemplate)
        Me.PanelMenu2.Controls.Add(Me.lblTemplate)
        Me.PanelMenu2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelMenu2.Location = New System.Drawing.Point(0, 47)
        Me.PanelMenu2.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelMenu2.Name = "PanelMenu2"
        Me.PanelMenu2.Size = New System.Drawing.Size(1000, 33)
        Me.PanelMenu2.TabIndex = 2
        Me.PanelMenu2.Tag = "Header2"
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.Transparent
        Me.btnSave.Enabled = False
        Me.btnSave.FlatAppearance.BorderSize = 0
        Me.btnSave.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSave.ForeColor = System.Drawing.Color.White
        Me.btnSave.Image = My.Resources.Check2
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.Location = New System.Drawing.Point(3, 3)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(115, 27)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = " &Save Project"
        Me.btnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSave.UseVisualStyleBackColor = False
        Me.btnSave.Visible = False
        '
        'btnUndo
        '
        Me.btnUndo.BackColor = System.Drawing.Color.Transparent
        Me.btnUndo.Enabled = False
        Me.btnUndo.FlatAppearance.BorderSize = 0
        Me.btnUndo.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnUndo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUndo.ForeColor = System.Drawing.Color.White
        Me.btnUndo.Image = My.Resources.EditUndo
        Me.btnUndo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnUndo.Location = New System.Drawing.Point(126, 3)
        Me.btnUndo.Margin = New System.Windows.Forms.Padding(0)
        Me.btnUndo.Name = "btnUndo"
        Me.btnUndo.Size = New System.Drawing.Size(104, 27)
        Me.btnUndo.TabIndex = 5
        Me.btnUndo.Text = " &Undo Edits"
        Me.btnUndo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnUndo.UseVisualStyleBackColor = False
        '
        'btnRename
        '
        Me.btnRename.BackColor = System.Drawing.Color.Transparent
        Me.btnRename.FlatAppearance.BorderSize = 0
        Me.btnRename.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnRename.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRename.ForeColor = System.Drawing.Color.White
        Me.btnRename.Image = My.Resources.RenameImage
        Me.btnRename.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRename.Location = New System.Drawing.Point(238, 3)
        Me.btnRename.Margin = New System.Windows.Forms.Padding(0)
        Me.btnRename.Name = "btnRename"
        Me.btnRename.Size = New System.Drawing.Size(89, 27)
        Me.btnRename.TabIndex = 6
        Me.btnRename.Text = " &Rename"
        Me.btnRename.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRename.UseVisualStyleBackColor = False
        '
        'btnCopy
        '
        Me.btnCopy.BackColor = System.Drawing.Color.Transparent
        Me.btnCopy.FlatAppearance.BorderSize = 0
        Me.btnCopy.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnCopy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCopy.ForeColor = System.Drawing.Color.White
        Me.btnCopy.Image = My.Resources.editcopy7
        Me.btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopy.Location = New System.Drawing.Point(335, 3)
        Me.btnCopy.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(82, 27)
        Me.btnCopy.TabIndex = 7
        Me.btnCopy.Text = "Save &As"
        Me.btnCopy.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCopy.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete.FlatAppearance.BorderSize = 0
        Me.btnDelete.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete.ForeColor = System.Drawing.Color.White
        Me.btnDelete.Image = My.Resources.editdelete7
        Me.btnDelete.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelete.Location = New System.Drawing.Point(425, 3)
        Me.btnDelete.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(80, 27)
        Me.btnDelete.TabIndex = 8
        Me.btnDelete.Text = " &Delete"
        Me.btnDelete.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.Transparent
        Me.btnExit.FlatAppearance.BorderSize = 0
        Me.btnExit.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.ForeColor = System.Drawing.Color.White
        Me.btnExit.Image = My.Resources.doorout
        Me.btnExit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExit.Location = New System.Drawing.Point(513, 3)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(0)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(72, 27)
        Me.btnExit.TabIndex = 1
        Me.btnExit.Text = " C&lose"
        Me.btnExit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'btnEditMode
        '
        Me.btnEditMode.BackColor = System.Drawing.Color.Transparent
        Me.btnEditMode.FlatAppearance.BorderSize = 0
        Me.btnEditMode.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.btnEditMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEditMode.ForeColor = System.Drawing.Color.White
        Me.btnEditMode.Image = My.Resources.ProjectEdit2
        Me.btnEditMode.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditMode.Location = New System.Drawing.Point(593, 3)
        Me.btnEditMode.Margin = New System.Windows.Forms.Padding(0)
        Me.btnEditMode.Name = "btnEditMode"
        Me.btnEditMode.Size = New System.Drawing.Size(164, 27)
        Me.btnEditMode.TabIndex = 10
        Me.btnEditMode.Text = " &Enter Project Design"
        Me.btnEditMode.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEditMode.UseVisualStyleBackColor = False
        Me.btnEditMode.Visible = False
        '
        'chkActive
        '
        Me.chkActive.AutoSize = True
        Me.chkActive.BackColor = System.Drawing.Color.Transparent
        Me.chkActive.Enabled = False
        Me.chkActive.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.chkActive.ForeColor = System.Drawing.Color.White
        Me.chkActive.Location = New System.Drawing.Point(821, 6)
        Me.chkActive.Margin = New System.Windows.Forms.Padding(0)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(78, 22)
        Me.chkActive.TabIndex = 16
        Me.chkActive.Text = "Is Active"
        Me.chkActive.UseVisualStyleBackColor = False
        '
        'chkTemplate
        '
        Me.chkTemplate.AutoSize = True
        Me.chkTemplate.BackColor = System.Drawing.Color.Transparent
        Me.chkTemplate.Enabled = False
        Me.chkTemplate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.chkTemplate.ForeColor = System.Drawing.Color.White
        Me.chkTemplate.Location = New System.Drawing.Point(905, 6)
        Me.chkTemplate.Margin = New System.Windows.Forms.Padding(0)
        Me.chkTemplate.Name = "chkTemplate"
        Me.chkTemplate.Size = New System.Drawing.Size(85, 22)
        Me.chkTemplate.TabIndex = 15
        Me.chkTemplate.Text = "Template"
        Me.chkTemplate.UseVisualStyleBackColor = False
        '
        'lblTemplate
        '
        Me.lblTemplate.AutoSize = True
        Me.lblTemplate.BackColor = System.Drawing.Color.Transparent
        Me.lblTemplate.ForeColor = System.Drawing.Color.White
        Me.lblTemplate.Location = New System.Drawing.Point(920, 7)
        Me.lblTemplate.Margin = New System.Windows.Forms.Padding(0)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(66, 18)
        Me.lblTemplate.TabIndex = 17
        Me.lblTemplate.Text = "Template"
        Me.lblTemplate.Visible = False
        '
        'PhasesItemsSplit
        '
        Me.PhasesItemsSplit.BackColor = System.Drawing.SystemColors.Window
        Me.PhasesItemsSplit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PhasesItemsSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PhasesItemsSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.PhasesItemsSplit.Location = New System.Drawing.Point(0, 0)
        Me.PhasesItemsSplit.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PhasesItemsSplit.Name = "PhasesItemsSplit"
        '
        'PhasesItemsSplit.Panel1
        '
        Me.PhasesItemsSplit.Panel1.Controls.Add(Me.PhasesControlsSplit)
        '
        'PhasesItemsSplit.Panel2
        '
        Me.PhasesItemsSplit.Panel2.Controls.Add(Me.PhaseItemsControlsSplit)
        Me.PhasesItemsSplit.Size = New System.Drawing.Size(1000, 359)
        Me.PhasesItemsSplit.SplitterDistance = 249
        Me.PhasesItemsSplit.SplitterWidth = 5
        Me.PhasesItemsSplit.TabIndex = 0
        '
        'PhasesControlsSplit
        '
        Me.PhasesControlsSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PhasesControlsSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.PhasesControlsSplit.IsSplitterFixed = True
        Me.PhasesControlsSplit.Location = New System.Drawing.Point(0, 0)
        Me.PhasesControlsSplit.Name = "PhasesControlsSplit"
        Me.PhasesControlsSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'PhasesControlsSplit.Panel1
        '
        Me.PhasesControlsSplit.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.PhasesControlsSplit.Panel1.Controls.Add(Me.btnPhaseEdit)
        Me.PhasesControlsSplit.Panel1.Controls.Add(Me.Label2)
        Me.PhasesControlsSplit.Panel1.Controls.Add(Me.btnPhaseDown)
        Me.PhasesControlsSplit.Panel1.Controls.Add(Me.btnPhaseUp)
        '
        'PhasesControlsSplit.Panel2
        '
        Me.PhasesControlsSplit.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.PhasesControlsSplit.Panel2.Controls.Add(Me.PhasesGrid)
        Me.PhasesControlsSplit.Size = New System.Drawing.Size(245, 355)
        Me.PhasesControlsSplit.SplitterDistance = 33
        Me.PhasesControlsSplit.TabIndex = 0
        '
        'btnPhaseEdit
        '
        Me.btnPhaseEdit.BackColor = System.Drawing.Color.Transparent
        Me.btnPhaseEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPhaseEdit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnPhaseEdit.Image = My.Resources.edit4
        Me.btnPhaseEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPhaseEdit.Location = New System.Drawing.Point(156, 3)
        Me.btnPhaseEdit.Margin = New System.Windows.Forms.Padding(0)
        Me.btnPhaseEdit.Name = "btnPhaseEdit"
        Me.btnPhaseEdit.Size = New System.Drawing.Size(86, 27)
        Me.btnPhaseEdit.TabIndex = 7
        Me.btnPhaseEdit.Text = " Ed&it"
        Me.btnPhaseEdit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPhaseEdit.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(3, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 18)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Phases"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnPhaseDown
        '
        Me.btnPhaseDown.BackColor = System.Drawing.Color.Transparent
        Me.btnPhaseDown.Enabled = False
        Me.btnPhaseDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPhaseDown.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnPhaseDown.Image = My.Resources.ArrowDown2
        Me.btnPhaseDown.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPhaseDown.Location = New System.Drawing.Point(112, 3)
        Me.btnPhaseDown.Margin = New System.Windows.Forms.Padding(0)
        Me.btnPhaseDown.Name = "btnPhaseDown"
        Me.btnPhaseDown.Size = New System.Drawing.Size(27, 27)
        Me.btnPhaseDown.TabIndex = 6
        Me.btnPhaseDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPhaseDown.UseVisualStyleBackColor = False
        '
        'btnPhaseUp
        '
        Me.btnPhaseUp.BackColor = System.Drawing.Color.Transparent
        Me.btnPhaseUp.Enabled = False
        Me.btnPhaseUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPhaseUp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnPhaseUp.Image = My.Resources.ArrowUp2
        Me.btnPhaseUp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPhaseUp.Location = New System.Drawing.Point(77, 3)
        Me.btnPhaseUp.Margin = New System.Windows.Forms.Padding(0)
        Me.btnPhaseUp.Name = "btnPhaseUp"
        Me.btnPhaseUp.Size = New System.Drawing.Size(27, 27)
        Me.btnPhaseUp.TabIndex = 5
        Me.btnPhaseUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPhaseUp.UseVisualStyleBackColor = False
        '
        'PhasesGrid
        '
        Me.PhasesGrid.AllowUserToAddRows = False
        Me.PhasesGrid.AllowUserToDeleteRows = False
        Me.PhasesGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.PhasesGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.PhasesGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.PhasesGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PhasesGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.PhasesGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PhasesGrid.ColumnHeadersVisible = False
        Me.PhasesGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PhaseSortColumn, Me.PhaseLabelColumn})
        Me.PhasesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PhasesGrid.GridColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.PhasesGrid.Location = New System.Drawing.Point(0, 0)
        Me.PhasesGrid.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PhasesGrid.MultiSelect = False
        Me.PhasesGrid.Name = "PhasesGrid"
        Me.PhasesGrid.RowHeadersVisible = False
        Me.PhasesGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.PhasesGrid.ShowCellToolTips = False
        Me.PhasesGrid.Size = New System.Drawing.Size(245, 318)
        Me.PhasesGrid.TabIndex = 0
        '
        'PhaseItemsControlsSplit
        '
        Me.PhaseItemsControlsSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PhaseItemsControlsSplit.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.PhaseItemsControlsSplit.IsSplitterFixed = True
        Me.PhaseItemsControlsSplit.Location = New System.Drawing.Point(0, 0)
        Me.PhaseItemsControlsSplit.Name = "PhaseItemsControlsSplit"
        Me.PhaseItemsControlsSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'PhaseItemsControlsSplit.Panel1
        '
        Me.PhaseItemsControlsSplit.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(214, Byte), Integer), CType(CType(223, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.PhaseItemsControlsSplit.Panel1.Controls.Add(Me.btnPhaseItemEdit)
        Me.PhaseItemsControlsSplit.Panel1.Controls.Add(Me.Label1)
        Me.PhaseItemsControlsSplit.Panel1.Controls.Add(Me.btnItemDown)
        Me.PhaseItemsControlsSplit.Panel1.Controls.Add(Me.btnItemUp)
        '
        'PhaseItemsControlsSplit.Panel2
        '
        Me.PhaseItemsControlsSplit.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.PhaseItemsControlsSplit.Panel2.Controls.Add(Me.PhaseItemsGrid)
        Me.PhaseItemsControlsSplit.Size = New System.Drawing.Size(742, 355)
        Me.PhaseItemsControlsSplit.SplitterDistance = 33
        Me.PhaseItemsControlsSplit.TabIndex = 1
        '
        'btnPhaseItemEdit
        '
        Me.btnPhaseItemEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPhaseItemEdit.BackColor = System.Drawing.Color.Transparent
        Me.btnPhaseItemEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPhaseItemEdit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnPhaseItemEdit.Image = My.Resources.edit4
        Me.btnPhaseItemEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPhaseItemEdit.Location = New System.Drawing.Point(644, 3)
        Me.btnPhaseItemEdit.Margin = New System.Windows.Forms.Padding(0)
        Me.btnPhaseItemEdit.Name = "btnPhaseItemEdit"
        Me.btnPhaseItemEdit.Size = New System.Drawing.Size(86, 27)
        Me.btnPhaseItemEdit.TabIndex = 9
        Me.btnPhaseItemEdit.Text = " Edi&t"
        Me.btnPhaseItemEdit.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPhaseItemEdit.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(3, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 18)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Phase Items"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnItemDown
        '
        Me.btnItemDown.BackColor = System.Drawing.Color.Transparent
        Me.btnItemDown.Enabled = False
        Me.btnItemDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnItemDown.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnItemDown.Image = My.Resources.ArrowDown2
        Me.btnItemDown.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnItemDown.Location = New System.Drawing.Point(297, 3)
        Me.btnItemDown.Margin = New System.Windows.Forms.Padding(0)
        Me.btnItemDown.Name = "btnItemDown"
        Me.btnItemDown.Size = New System.Drawing.Size(27, 27)
        Me.btnItemDown.TabIndex = 8
        Me.btnItemDown.UseVisualStyleBackColor = False
        '
        'btnItemUp
        '
        Me.btnItemUp.BackColor = System.Drawing.Color.Transparent
        Me.btnItemUp.Enabled = False
        Me.btnItemUp.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnItemUp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(73, Byte), Integer), CType(CType(165, Byte), Integer))
        Me.btnItemUp.Image = My.Resources.ArrowUp2
        Me.btnItemUp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnItemUp.Location = New System.Drawing.Point(262, 3)
        Me.btnItemUp.Margin = New System.Windows.Forms.Padding(0)
        Me.btnItemUp.Name = "btnItemUp"
        Me.btnItemUp.Size = New System.Drawing.Size(27, 27)
        Me.btnItemUp.TabIndex = 7
        Me.btnItemUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnItemUp.UseVisualStyleBackColor = False
        '
        'PhaseItemsGrid
        '
        Me.PhaseItemsGrid.AllowUserToAddRows = False
        Me.PhaseItemsGrid.AllowUserToDeleteRows = False
        Me.PhaseItemsGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
        Me.PhaseItemsGrid.BackgroundColor = System.Drawing.SystemColors.Window
        Me.PhaseItemsGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PhaseItemsGrid.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.PhaseItemsGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.PhaseItemsGrid.ColumnHeadersVisible = False
        Me.PhaseItemsGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PhaseItemSortColumn, Me.PhaseItemLabelColumn, Me.PhaseItemValueColumn})
        Me.PhaseItemsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PhaseItemsGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.PhaseItemsGrid.GridColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(167, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.PhaseItemsGrid.Location = New System.Drawing.Point(0, 0)
        Me.PhaseItemsGrid.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PhaseItemsGrid.MultiSelect = False
        Me.PhaseItemsGrid.Name = "PhaseItemsGrid"
        Me.PhaseItemsGrid.RowHeadersVisible = False
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PhaseItemsGrid.RowsDefaultCellStyle = DataGridViewCellStyle1
        Me.PhaseItemsGrid.RowTemplate.DefaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.PhaseItemsGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.PhaseItemsGrid.ShowCellToolTips = False
        Me.PhaseItemsGrid.Size = New System.Drawing.Size(742, 318)
        Me.PhaseItemsGrid.TabIndex = 0
        '
        'ItemSetupContextMenu
        '
        Me.ItemSetupContextMenu.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ItemSetupContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ItemSetupEditMenu, Me.ItemSetupInsertBeforeMenu, Me.ItemSetupInsertAfterMenu, Me.ItemSetupDeleteMenu})
        Me.ItemSetupContextMenu.Name = "ItemContextMenu"
        Me.ItemSetupContextMenu.Size = New System.Drawing.Size(190, 92)
        '
        'ItemSetupEditMenu
        '
        Me.ItemSetupEditMenu.Name = "ItemSetupEditMenu"
        Me.ItemSetupEditMenu.Size = New System.Drawing.Size(189, 22)
        Me.ItemSetupEditMenu.Text = "Edit Item"
        '
        'ItemSetupInsertBeforeMenu
        '
        Me.ItemSetupInsertBeforeMenu.Name = "ItemSetupInsertBeforeMenu"
        Me.ItemSetupInsertBeforeMenu.Size = New System.Drawing.Size(189, 22)
        Me.ItemSetupInsertBeforeMenu.Text = "Insert Item Before"
        '
        'ItemSetupInsertAfterMenu
        '
        Me.ItemSetupInsertAfterMenu.Name = "ItemSetupInsertAfterMenu"
        Me.ItemSetupInsertAfterMenu.Size = New System.Drawing.Size(189, 22)
        Me.ItemSetupInsertAfterMenu.Text = "Insert Item After"
        '
        'ItemSetupDeleteMenu
        '
        Me.ItemSetupDeleteMenu.Name = "ItemSetupDeleteMenu"
        Me.ItemSetupDeleteMenu.Size = New System.Drawing.Size(189, 22)
        Me.ItemSetupDeleteMenu.Text = "Delete Item"
        '
        'GridSetupContextMenu
        '
        Me.GridSetupContextMenu.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.GridSetupContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GridSetupAddMenu})
        Me.GridSetupContextMenu.Name = "ItemContextMenu"
        Me.GridSetupContextMenu.Size = New System.Drawing.Size(102, 26)
        '
        'GridSetupAddMenu
        '
        Me.GridSetupAddMenu.Name = "GridSetupAddMenu"
        Me.GridSetupAddMenu.Size = New System.Drawing.Size(101, 22)
        Me.GridSetupAddMenu.Text = "Add"
        '
        'ItemDataContextMenu
        '
        Me.ItemDataContextMenu.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.ItemDataContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ItemDataClearMenu, Me.ItemDataEditMenu})
        Me.ItemDataContextMenu.Name = "ItemContextMenu"
        Me.ItemDataContextMenu.Size = New System.Drawing.Size(147, 48)
        '
        'ItemDataClearMenu
        '
        Me.ItemDataClearMenu.Name = "ItemDataClearMenu"
        Me.ItemDataClearMenu.Size = New System.Drawing.Size(146, 22)
        Me.ItemDataClearMenu.Text = "Clear Value"
        '
        'ItemDataEditMenu
        '
        Me.ItemDataEditMenu.Name = "ItemDataEditMenu"
        Me.ItemDataEditMenu.Size = New System.Drawing.Size(146, 22)
        Me.ItemDataEditMenu.Text = "Edit Value"
        '
        'PreReqDataContextMenu
        '
        Me.PreReqDataContextMenu.Font = New System.Drawing.Font("Calibri", 11.0!)
        Me.PreReqDataContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PreReqValuesEditMenu})
        Me.PreReqDataContextMenu.Name = "ItemContextMenu"
        Me.PreReqDataContextMenu.Size = New System.Drawing.Size(225, 26)
        '
        'PreReqValuesEditMenu
        '
        Me.PreReqValuesEditMenu.Name = "PreReqValuesEditMenu"
        Me.PreReqValuesEditMenu.Size = New System.Drawing.Size(224, 22)
        Me.PreReqValuesEditMenu.Text = "Edit Prerequisite Values"
        '
        'ActionBufferTimer
        '
        Me.ActionBufferTimer.Interval = 500
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Sort"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Visible = False
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.HeaderText = "PhaseObject"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn2.Visible = False
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn3.FillWeight = 1.0!
        Me.DataGridViewTextBoxColumn3.HeaderText = "Phase"
        Me.DataGridViewTextBoxColumn3.MinimumWidth = 2
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn3.Visible = False
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn4.DividerWidth = 5
        Me.DataGridViewTextBoxColumn4.FillWeight = 30.0!
        Me.DataGridViewTextBoxColumn4.HeaderText = "Sort"
        Me.DataGridViewTextBoxColumn4.MinimumWidth = 200
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.ReadOnly = True
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn4.Visible = False
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn5.DividerWidth = 5
        Me.DataGridViewTextBoxColumn5.FillWeight = 30.0!
        Me.DataGridViewTextBoxColumn5.HeaderText = "PhaseItemObject"
        Me.DataGridViewTextBoxColumn5.MinimumWidth = 544
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.ReadOnly = True
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn5.Visible = False
        '
        'PhaseSortColumn
        '
        Me.PhaseSortColumn.HeaderText = "Sort"
        Me.PhaseSortColumn.Name = "PhaseSortColumn"
        Me.PhaseSortColumn.ReadOnly = True
        Me.PhaseSortColumn.Visible = False
        '
        'PhaseLabelColumn
        '
        Me.PhaseLabelColumn.HeaderText = "Phase"
        Me.PhaseLabelColumn.Name = "PhaseLabelColumn"
        Me.PhaseLabelColumn.ReadOnly = True
        Me.PhaseLabelColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'PhaseItemSortColumn
        '
        Me.PhaseItemSortColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.PhaseItemSortColumn.FillWeight = 1.0!
        Me.PhaseItemSortColumn.HeaderText = "Sort"
        Me.PhaseItemSortColumn.MinimumWidth = 2
        Me.PhaseItemSortColumn.Name = "PhaseItemSortColumn"
        Me.PhaseItemSortColumn.ReadOnly = True
        Me.PhaseItemSortColumn.Visible = False
        Me.PhaseItemSortColumn.Width = 2
        '
        'PhaseItemLabelColumn
        '
        Me.PhaseItemLabelColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.PhaseItemLabelColumn.FillWeight = 30.0!
        Me.PhaseItemLabelColumn.HeaderText = "Label"
        Me.PhaseItemLabelColumn.MinimumWidth = 200
        Me.PhaseItemLabelColumn.Name = "PhaseItemLabelColumn"
        Me.PhaseItemLabelColumn.ReadOnly = True
        Me.PhaseItemLabelColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.PhaseItemLabelColumn.Width = 200
        '
        'PhaseItemValueColumn
        '
        Me.PhaseItemValueColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.PhaseItemValueColumn.FillWeight = 70.0!
        Me.PhaseItemValueColumn.HeaderText = "Value"
        Me.PhaseItemValueColumn.MinimumWidth = 540
        Me.PhaseItemValueColumn.Name = "PhaseItemValueColumn"
        Me.PhaseItemValueColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.PhaseItemValueColumn.Width = 540
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn6.ContextMenuStrip = Me.ItemSetupContextMenu
        Me.DataGridViewTextBoxColumn6.FillWeight = 30.0!
        Me.DataGridViewTextBoxColumn6.HeaderText = "Label"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.ReadOnly = True
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn7.FillWeight = 70.0!
        Me.DataGridViewTextBoxColumn7.HeaderText = "Value"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'MainProjectForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Controls.Add(Me.BaseSplit)
        Me.Font = New System.Drawing.Font("Calibri", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "MainProjectForm"
        Me.Size = New System.Drawing.Size(1000, 443)
        Me.BaseSplit.Panel1.ResumeLayout(False)
        Me.BaseSplit.Panel2.ResumeLayout(False)
        CType(Me.BaseSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BaseSplit.ResumeLayout(False)
        Me.PanelMenu1.ResumeLayout(False)
        Me.PanelMenu2.ResumeLayout(False)
        Me.PanelMenu2.PerformLayout()
        Me.PhasesItemsSplit.Panel1.ResumeLayout(False)
        Me.PhasesItemsSplit.Panel2.ResumeLayout(False)
        CType(Me.PhasesItemsSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PhasesItemsSplit.ResumeLayout(False)
        Me.PhasesControlsSplit.Panel1.ResumeLayout(False)
        Me.PhasesControlsSplit.Panel1.PerformLayout()
        Me.PhasesControlsSplit.Panel2.ResumeLayout(False)
        CType(Me.PhasesControlsSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PhasesControlsSplit.ResumeLayout(False)
        CType(Me.PhasesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PhaseItemsControlsSplit.Panel1.ResumeLayout(False)
        Me.PhaseItemsControlsSplit.Panel1.PerformLayout()
        Me.PhaseItemsControlsSplit.Panel2.ResumeLayout(False)
        CType(Me.PhaseItemsControlsSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PhaseItemsControlsSplit.ResumeLayout(False)
        CType(Me.PhaseItemsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ItemSetupContextMenu.ResumeLayout(False)
        Me.GridSetupContextMenu.ResumeLayout(False)
        Me.ItemDataContextMenu.ResumeLayout(False)
        Me.PreReqDataContextMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WibtnEditProjectSetupditDesign As Button
    Friend WithEvents btnProjectList As System.Windows.Forms.Button
    Friend WithEvents BaseSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents PhasesItemsSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents PhasesGrid As System.Windows.Forms.DataGridView
    Friend WithEvents btnSaveExit As Button
    Friend WithEvents btnTestStuff As Button
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnSave As Button
    Friend WithEvents btnExit As Button
    Friend WithEvents ItemSetupContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ItemSetupEditMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ItemSetupInsertBeforeMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ItemSetupInsertAfterMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ItemSetupDeleteMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GridSetupContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents GridSetupAddMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnPhaseDown As System.Windows.Forms.Button
    Friend WithEvents btnPhaseUp As System.Windows.Forms.Button
    Friend WithEvents btnItemDown As System.Windows.Forms.Button
    Friend WithEvents btnItemUp As System.Windows.Forms.Button
    Friend WithEvents PhaseItemsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents PhasesControlsSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents PhaseItemsControlsSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents ItemDataContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ItemDataClearMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PhaseSortColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PhaseLabelColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProjectNameLabel As Label
    Friend WithEvents btnUndo As System.Windows.Forms.Button
    Friend WithEvents GridEditToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents PhaseItemSortColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PhaseItemLabelColumn As DataGridViewTextBoxColumn
    Friend WithEvents PhaseItemValueColumn As DataGridViewTextBoxColumn
    Friend WithEvents btnEditMode As Button
    Friend WithEvents chkActive As CheckBox
    Friend WithEvents chkTemplate As CheckBox
    Friend WithEvents lblTemplate As Label
    Friend WithEvents ItemDataEditMenu As ToolStripMenuItem
    Friend WithEvents PreReqDataContextMenu As ContextMenuStrip
    Friend WithEvents PreReqValuesEditMenu As ToolStripMenuItem
    Friend WithEvents btnRename As System.Windows.Forms.Button
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnCopy As Button
    Friend WithEvents btnPhaseEdit As Button
    Friend WithEvents btnPhaseItemEdit As System.Windows.Forms.Button
    Friend WithEvents linkCustomer As LinkLabel
    Friend WithEvents CustomerLinkToolTip As ToolTip
    Friend WithEvents ActionBufferTimer As Timer
    Friend WithEvents PanelMenu1 As Panel
    Friend WithEvents PanelMenu2 As Panel
End Class
