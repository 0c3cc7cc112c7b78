Imports System.Windows.Forms

''' <summary>
''' Editing control hosted in a JobCell. It shows the job name as a link and the job's status, and
''' its "..." button opens a pick list for choosing or creating a job.
''' </summary>
Public Class JobEditControl
    Inherits System.Windows.Forms.UserControl
    Implements System.Windows.Forms.IDataGridViewEditingControl

    Private _Cell As JobCell
    ''' <summary> This JobCell </summary>
    ''' <value></value>
    Public Property Cell() As JobCell
        Get
            Return _Cell
        End Get
        Set(ByVal Value As JobCell)
            _Cell = Value
        End Set
    End Property

    Private WithEvents PMC As ProjectManagerControl = Nothing
    ''' <summary>
    ''' Guid = Nothing is Guid.Empty. The id is replaced only when a create-new request is sent, and
    ''' replies are matched against it.
    ''' </summary>
    Private MyMsgId As Guid = Nothing
    Private ValueIsChanged As Boolean = False
    ''' <summary>
    ''' Starts True so the select button stays disabled until an EnabledChanged result says
    ''' otherwise. ItemToControls reapplies it on every refresh.
    ''' </summary>
    Private IsReadOnly As Boolean = True

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    Public Function EditingControlWantsInputKey(ByVal key As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Returning False leaves every key to the grid, since this control has no text input of
        ' its own.
        Return False
    End Function

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property EditingPanelCursor As Cursor Implements System.Windows.Forms.IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property EditingControlDataGridView As System.Windows.Forms.DataGridView Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return DataGridViewControl
        End Get
        Set(ByVal Value As System.Windows.Forms.DataGridView)
            DataGridViewControl = Value
        End Set
    End Property
    Private DataGridViewControl As DataGridView

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property EditingControlRowIndex As Integer Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return RowIndex
        End Get
        Set(ByVal Value As Integer)
            RowIndex = Value
        End Set
    End Property
    Private RowIndex As Integer

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property EditingControlFormattedValue() As Object Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return lblJobLink.Text
        End Get
        Set(ByVal Value As Object)
            ' Values that are not strings are ignored, and the label keeps its current text.
            If TypeOf Value Is [String] Then
                lblJobLink.Text = CStr(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <param name="context"></param>
    ''' <returns></returns>
    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements System.Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return lblJobLink.Text
    End Function

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <param name="selectAll"></param>
    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <param name="dataGridViewCellStyle"></param>
    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
    End Sub

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Required by IDataGridViewEditingControl interface
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Property EditingControlValueChanged As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return ValueIsChanged
        End Get
        Set(ByVal Value As Boolean)
            ValueIsChanged = Value
        End Set
    End Property

    ''' <summary>
    ''' Public API: clears the cell value
    ''' </summary>
    Public Sub ClearContents()
        ' Guid Nothing is Guid.Empty, so the item is cleared to no job. This does nothing while no
        ' item is assigned.
        Me.UpdateSaveJob(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Updates the associated JobItem value.
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="name"></param>
    Private Sub UpdateSaveJob(ByVal id As Guid, ByVal name As String)
        If Me.MyItem IsNot Nothing Then Me.MyItem.UpdateJob(id, name)
    End Sub

    Private WithEvents MyItem As JobItem
    ''' <summary>
    ''' Any change to the job on the item, including a NewJobCreated reply, redraws both labels.
    ''' </summary>
    Private Sub JobItemUpdated() Handles MyItem.JobValueChanged
        ItemToControls()
    End Sub

    Private Const DEFAULTLABEL As String = "(none)"
    Private Const DEFAULTSTATUS As String = "(N/A)"

    Private DefForeColor As Color
    Private DefBackColor As Color
    Private DefLinkColor As Color

    ''' <summary>
    ''' PMC and the saved default colours stay unset here. The pick list, the link and the Leave
    ''' restore all read them.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Constructor requires PMC reference too
    ''' </summary>
    ''' <param name="pmc"></param>
    Public Sub New(pmc As ProjectManagerControl)
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()
        ' Captures the designer colours before Enter swaps in selection colours, so Leave can put
        ' them back.
        Me.DefForeColor = Me.ForeColor
        Me.DefBackColor = Me.BackColor
        Me.DefLinkColor = Me.lblJobLink.LinkColor
        Me.PMC = pmc
    End Sub

    ''' <summary>
    ''' Public API used by the JobCell to fit the Editing Control to the cell.
    ''' Calls parent EditControl.ItemToCell to load GUI control from the Item.
    ''' The Item is retrieved by the Cell when it gets the Datasource Value during Paint.
    ''' </summary>
    Public Property Item() As JobItem
        Get
            Return Me.MyItem
        End Get
        Set(ByVal Value As JobItem)
            Me.MyItem = Value

            ' MyItem is assigned first because OnItemEnabledChanged and ItemToControls both read
            ' it.
            UIHelper.OnEnabledChanged(Me.MyItem, AddressOf Me.OnItemEnabledChanged)
            ItemToControls()
        End Set
    End Property


#Region "EditControl Selection"
    ''' <summary>
    ''' Makes this control's cell the grid's current cell before acting. It returns False when no
    ''' grid or cell is set, and callers then skip the action.
    ''' </summary>
    Private Function SyncCellWithGrid() As Boolean
        If Me.DataGridViewControl IsNot Nothing AndAlso Cell IsNot Nothing Then
            'Cell. This is because it's the contained control that responds to editing events such as clicks. 
            If Not ReferenceEquals(Me.DataGridViewControl.CurrentCell, Cell) Then
                ' The reference check avoids reassigning CurrentCell when it is already this cell,
                ' since each assignment makes the grid run its cell change.
                Me.DataGridViewControl.CurrentCell = Cell
            End If

            Return True
        End If

        Return False
    End Function

    Public Sub BeginEdit(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.btnSelect_Click(sender, e)

    End Sub
#End Region

#Region "btnSelect"
    ''' <summary>
    ''' PMC fires this event handler after receiving an InteropUserControl_SendMsg
    ''' call from a PickList control when the user selects the [Create New] button.
    ''' PMC matches the msgId against its collection of InteropUserControls that issued
    ''' the most recent NewDocumentRequest. If a match is found, PMC calls the NewDocument
    ''' method for that InteropUserControl.
    ''' </summary>
    ''' <param name="msgId">matches this UserControl's MyMsgId, above</param>
    ''' <param name="msg"></param>
    Private Sub NewJobCreatedByMe(ByVal msgId As System.Guid, ByVal msg As String) Handles PMC.InteropUserControl_MessageReceived
        ' Every control hosted by the PMC receives this event, so only the one that sent the
        ' request acts on the reply. The Empty check keeps controls that never sent a request,
        ' whose MyMsgId is still Empty, from matching a message with an empty id.
        If (Not msgId.Equals(Guid.Empty)) AndAlso msgId = Me.MyMsgId AndAlso Me.MyItem IsNot Nothing Then
            Me.MyItem.NewJobCreated(msgId, msg)
        End If
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As System.EventArgs) Handles btnSelect.Click
        If Me.SyncCellWithGrid Then
            ' Show the Picklist dialog
            Using plDialog As New PickListDialog
                ' Guid.Empty means no customer is linked, so every job is offered instead of that
                ' customer's jobs.
                If Me.PMC.LinkedCustomerId <> Guid.Empty Then
                    plDialog.UnfilteredPickList = My.SimpleLists.GetCustomerJobList(Me.PMC.LinkedCustomerId,
                                                                                Me.PMC.DL)
                Else
                    plDialog.UnfilteredPickList = My.SimpleLists.GetJobList(Me.PMC.DL)
                End If

                plDialog.ActiveFilterVisible = True
                plDialog.ButtonNewVisible = True
                plDialog.Text = "Select Job"
                If plDialog.ShowDialog = DialogResult.OK Then
                    If plDialog.CreateNew Then
                        ' Clears the cell first, so it shows "(none)" until the create reply arrives.
                        Me.ClearContents()
                        ' Picklist has OK'd a create new record action.
                        ' Ask PMC to start a new record create dialog. 
                        ' Response comes to PMC.InteropUserControl_MessageReceived, via
                        ' PMC.NewRecordStart_Sub, for the NewRecord message type.
                        ' The reply contains the assigned ID for the record that's being created.
                        Me.MyMsgId = Guid.NewGuid()
                        Me.PMC.InteropUserControl_SendMsg(My.Globals.InteropMsgType.CreateNewJob, Me.MyMsgId, String.Empty)
                    Else    'The picklist selected an item, if any.
                        If plDialog.SelectedItem.Key <> Guid.Empty Then
                            Me.UpdateSaveJob(plDialog.SelectedItem.Key, plDialog.SelectedItem.Value.Name)
                        End If
                    End If
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Updates the read-only state when the Item's enabled state changes.
    ''' </summary>
    ''' <param name="enabled"></param>
    Private Sub OnItemEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        ' Only PRFalse counts as disabled. Every other result is passed to CellIsReadOnly as
        ' enabled.
        Me.IsReadOnly = UIHelper.CellIsReadOnly(Me.MyItem, enabled <> PreReqEvalResult.PRFalse, Me.PMC)
        Me.btnSelect.Enabled = Not Me.IsReadOnly
    End Sub

    Public Sub ItemToControls()
        ' A job is shown only when the item has a customer. Otherwise the defaults are shown, and
        ' because the label then reads "(none)", the link click is blocked too.
        If Me.MyItem IsNot Nothing AndAlso Me.MyItem.CustomerId <> Guid.Empty Then
            Me.lblJobLink.Text = MyItem.IValue
            Me.lblJobStatus.Text = MyItem.JobStatusString
        Else
            Me.lblJobLink.Text = DEFAULTLABEL
            Me.lblJobStatus.Text = DEFAULTSTATUS
        End If

        Me.btnSelect.Enabled = Not Me.IsReadOnly
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnSelect.MouseEnter
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
        Me.btnSelect.ForeColor = Color.Black
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnSelect.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
        ' Restores to the control's current ForeColor, which is the selection colour while the
        ' cell is being edited.
        Me.btnSelect.ForeColor = Me.ForeColor
    End Sub

    Private Sub JobEditControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Attach ToolTip to Edit button
        Dim tt As New ToolTip
        tt.SetToolTip(btnSelect, "Select Job")
        AddHandler Me.Disposed, Sub(s As Object, a As EventArgs) tt.Dispose()
        ItemToControls()
    End Sub

    Private Sub lblJobLink_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblJobLink.LinkClicked
        ' Show the jobs of the linked customer
        If Me.lblJobLink.Text <> DEFAULTLABEL AndAlso
            e.Button = Windows.Forms.MouseButtons.Left AndAlso
            Me.Item IsNot Nothing Then
            ' Guid.ToString gives the hyphenated form, e.g. [CustomerId] =
            ' 'xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx'.
            Dim WhereFilter As String = "[CustomerId] = '" & Me.Item.CustomerId.ToString & "'"

            'Send a message to PMC to forward this filter to the PMC control that can display it.
            Me.PMC.InteropUserControl_SendMsg(My.Globals.InteropMsgType.OpenCustomerLocationOrJob, Guid.Empty, WhereFilter)
        End If
    End Sub
#End Region

#Region "GotFocus() / Leave()"

    ''' <summary>
    ''' Determines whether the focused control is this text cell or some other cell
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub EditControl_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        ' The styling runs only when the sender has the cell's type name, as when a cell passes
        ' itself from its OnEnter. The control's own Enter event passes Me, so on that path it
        ' only syncs the current cell.
        If Me.Cell IsNot Nothing AndAlso sender.GetType().Name = Cell.GetType().Name Then
            'Change the appearance of the contained controls to make it appear in EditMode
            'the control is identified as "cell" or "linkcell" 

            Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D

            Dim clrBack As Color = Me.Cell.InheritedStyle.SelectionBackColor
            Dim clrFore As Color = Me.Cell.InheritedStyle.SelectionForeColor

            Me.BackColor = clrBack
            Me.btnSelect.BackColor = clrBack
            Me.ForeColor = clrFore
            Me.btnSelect.ForeColor = clrFore
            ' The link colour is switched as well, or the link would keep its default colour
            ' against the selection background.
            Me.lblJobLink.LinkColor = clrFore
        End If

        Me.SyncCellWithGrid()
    End Sub

    ''' <summary>
    ''' Determines whether the focused control is this text cell or some other cell
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Sub EditControl_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        ' Same sender rule as Enter. The colours restored here are the ones captured in the
        ' constructor.
        If Me.Cell IsNot Nothing AndAlso sender.GetType().Name = Cell.GetType().Name Then
            'Change the appearance of the contained controls to make it look like part of the cell
            'the control is identified as either "cell", or "linkcell" 
            Me.BorderStyle = Windows.Forms.BorderStyle.None

            Dim clrBack As Color = Me.DefBackColor
            Dim clrFore As Color = Me.DefForeColor

            Me.BackColor = clrBack
            Me.btnSelect.BackColor = clrBack
            Me.ForeColor = clrFore
            Me.btnSelect.ForeColor = clrFore
            Me.lblJobLink.LinkColor = Me.DefLinkColor
        End If
    End Sub
#End Region

#Region "OnMouseUp() right-click handler"
    ''' <summary>
    ''' Check for right mouse clicks on the Edit button.
    ''' Raise the RightClick event on the associated Cell's DataGridView to display the context menu. 
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        ' The base runs first so other MouseClick handlers still fire. A right click on the
        ' control's own surface raises the grid's context menu.
        MyBase.OnMouseClick(e)
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Me.Cell IsNot Nothing AndAlso
            Me.Cell.DataGridView IsNot Nothing Then
            UIHelper.RaiseCustomEditControlRightClick(True, False, Me.Cell.DataGridView, Me, e.Location)
        End If
    End Sub


    ''' <summary>
    ''' Attached to the edit button and label MouseUp events
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnSelect.MouseUp, lblJobStatus.MouseUp, lblJobLink.MouseUp 'MouseUp instead of MouseClick
        ' Ensure the Cell is active and current before entering data
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Me.Cell IsNot Nothing AndAlso
            Me.Cell.DataGridView IsNot Nothing Then

            ' A right click on a child control does not reach this control's OnMouseClick, so
            ' MouseUp on each child raises the menu instead, after making this cell current.
            Me.SyncCellWithGrid()

            UIHelper.RaiseCustomEditControlRightClick(True, False, Me.Cell.DataGridView, Me, e.Location)
        End If
    End Sub
#End Region

End Class
