' A DataGridView editing control for a location cell, which shows the chosen location's text in a
' link label and lets the user pick a new one from a pick-list dialog. The pick list is limited to
' the linked customer's locations when one is set. The choice is written to the bound
' LocationItem, whose ValueChanged event calls ItemToControls to refresh the label, so the display
' always follows the item rather than the dialog. The item's EnabledChanged event sets the
' read-only flag that enables or disables the select button. Focus entry applies the grid's
' selection colors, and focus exit restores the defaults captured in the constructor.
Imports SSDBHelper
Imports System.Windows.Forms

Public Class LocationEditControl
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' The grid cell this control edits; without it, syncing the current cell, focus styling and
    ''' right-click forwarding do nothing.
    ''' </summary>
    Public Property Cell As LocationCell

    Private PMC As ProjectManagerControl = Nothing
    Private ValueIsChanged As Boolean = False
    ''' <summary>
    ''' Starts True so the select button stays disabled until OnItemEnabledChanged has evaluated the
    ''' item.
    ''' </summary>
    Private IsReadOnly As Boolean = True
    Private RowIndex As Integer
    Private DataGridViewControl As DataGridView

    ''' <summary>
    ''' Declared WithEvents so ValueChanged and EnabledChanged of whichever item is assigned reach
    ''' the handlers below; assigning a new Item moves them to that item.
    ''' </summary>
    Private WithEvents MyItem As LocationItem

    ''' <summary>
    ''' Shown when there is no item or no customer; the link click handler treats this text as
    ''' nothing to open.
    ''' </summary>
    Private Const DEFAULTLABEL As String = "(none)"

    ''' <summary>
    ''' Captured in the constructor and put back by EditControl_Leave after EditControl_Enter
    ''' applied selection colors.
    ''' </summary>
    Private DefForeColor As Color
    Private DefBackColor As Color
    Private DefLinkColor As Color

    Public Overloads Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean _
        Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Returning False for every key leaves all keyboard handling to the grid; this control is
        ' driven by the mouse and BeginEdit.
        Return False
    End Function

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Me.Cursor
        End Get
    End Property

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return DataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            DataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return RowIndex
        End Get
        Set(ByVal value As Integer)
            RowIndex = value
        End Set
    End Property

    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' The formatted value is the displayed label text, not the location id.
            Return Me.lblLocationLink.Text
        End Get
        Set(ByVal _value As Object)
            ' Values that are not strings are ignored and the current label is kept.
            If TypeOf _value Is String Then
                Me.lblLocationLink.Text = CStr(_value)
            End If
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(ByVal _context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Me.lblLocationLink.Text
    End Function


    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit

    End Sub

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl

    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return ValueIsChanged
        End Get
        Set(ByVal value As Boolean)
            ValueIsChanged = value
        End Set
    End Property

    Public Sub ClearContents()
        ' Nothing converts to Guid.Empty for the id; when no item is bound, the call has no
        ' effect.
        UpdateSaveLocation(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Because the label is refreshed from the item's own event, edits made elsewhere to the item
    ''' show here too.
    ''' </summary>
    Private Sub ItemUpdated() Handles MyItem.ValueChanged
        ItemToControls()
    End Sub

    ''' <summary>
    ''' Writes go only to the item; the label changes later, when the item raises ValueChanged.
    ''' </summary>
    Private Sub UpdateSaveLocation(id As Guid, name As String)

        If MyItem Is Nothing Then
            Exit Sub
        End If

        MyItem.UpdateLocation(id, name)

    End Sub

    Public Sub New(ByVal pmc As ProjectManagerControl)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DefForeColor = Me.ForeColor
        DefBackColor = Me.BackColor
        DefLinkColor = lblLocationLink.LinkColor
        Me.PMC = pmc
    End Sub

    Public Property Item As LocationItem
        Get
            Return MyItem
        End Get
        Set(value As LocationItem)

            MyItem = value

            UIHelper.OnEnabledChanged(MyItem, New UIHelper.OnEnabledChangedSub(AddressOf OnItemEnabledChanged))

            ' Refreshes the label immediately, since assigning the item does not raise
            ' ValueChanged.
            ItemToControls()

        End Set
    End Property

    ''' <summary>
    ''' Makes this control's cell the grid's current cell so grid actions apply to the edited row;
    ''' returns False when no grid or cell is attached, which makes btnSelect_Click abort.
    ''' </summary>
    Private Function SyncCellWithGrid() As Boolean


        If DataGridViewControl IsNot Nothing AndAlso Cell IsNot Nothing Then

            ' Assigning only when different skips a redundant CurrentCell change.
            If Not Object.ReferenceEquals(DataGridViewControl.CurrentCell, Cell) Then
                DataGridViewControl.CurrentCell = Cell
            End If
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Lets outside code start the same selection flow as clicking the button.
    ''' </summary>
    Public Sub BeginEdit(sender As Object, e As EventArgs)
        btnSelect_Click(sender, e)
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        If Not SyncCellWithGrid() Then
            Exit Sub
        End If

        Using pickListdialog As New PickListDialog
            ' With a linked customer the list holds only that customer's locations; otherwise it
            ' holds every location from PMC.DL.
            If PMC.LinkedCustomerId <> Nothing Then
                pickListdialog.UnfilteredPickList = My.SimpleLists.GetCustomerLocationList(PMC.LinkedCustomerId, PMC.DL)
            Else
                pickListdialog.UnfilteredPickList = My.SimpleLists.GetLocationList(PMC.DL)
            End If
            pickListdialog.ActiveFilterVisible = True
            pickListdialog.Text = "Select Location"

            ' Cancelling the dialog leaves the item unchanged.
            If pickListdialog.ShowDialog = DialogResult.OK Then

                If pickListdialog.SelectedItem.Equals(Nothing) Then
                    Exit Sub
                End If

                ' The pair's Key is saved as the location id and its Value.Name as the display
                ' name.
                UpdateSaveLocation(pickListdialog.SelectedItem.Key, pickListdialog.SelectedItem.Value.Name)

            End If
        End Using
    End Sub

    Private Sub OnItemEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged

        ' Every result other than PRFalse is passed as enabled, so a result that is neither true
        ' nor false still counts as enabled; CellIsReadOnly makes the final decision using the
        ' item and PMC.
        Me.IsReadOnly = UIHelper.CellIsReadOnly(MyItem, enabled <> PreReqEvalResult.PRFalse, PMC)
        btnSelect.Enabled = Not IsReadOnly

    End Sub

    ''' <summary>
    ''' Shows IValue only when the item has a non-empty CustomerId; for example, an item whose
    ''' CustomerId is Guid.Empty shows the placeholder. The button state is reapplied from
    ''' IsReadOnly each time.
    ''' </summary>
    Public Sub ItemToControls()

        If Not MyItem Is Nothing Then
            If Not MyItem.CustomerId = Nothing Then
                Me.lblLocationLink.Text = MyItem.IValue
            Else
                Me.lblLocationLink.Text = DEFAULTLABEL
            End If
        Else
            Me.lblLocationLink.Text = DEFAULTLABEL
        End If
        btnSelect.Enabled = Not IsReadOnly
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnSelect.MouseEnter
        ' Hover highlight; btn_MouseLeave removes it.
        DirectCast(sender, Button).BackgroundImage = My.Resources.Highlight
        Me.btnSelect.ForeColor = Color.Black
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnSelect.MouseLeave
        DirectCast(sender, Button).BackgroundImage = Nothing
        ' Uses the control's current ForeColor, which is the selection color while the control has
        ' focus.
        Me.btnSelect.ForeColor = Me.ForeColor
    End Sub

    Private Sub LocationEditControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The tooltip is disposed together with this control through the Disposed handler added
        ' below.
        Dim tips As New ToolTip


        tips.SetToolTip(Me.btnSelect, "Select Location")
        AddHandler Me.Disposed, Sub(s As Object, a As EventArgs) tips.Dispose()

        ' Refreshes on load so the label matches an item that was assigned before the control was
        ' shown.
        ItemToControls()
    End Sub

    Private Sub lblLocationLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblLocationLink.LinkClicked

        Dim msg As String
        Dim id As Guid

        If Me.lblLocationLink.Text = DEFAULTLABEL Then
            Exit Sub
        End If

        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        If Item Is Nothing Then
            Exit Sub
        End If

        id = Item.CustomerId
        ' Builds a filter-style text naming the item's CustomerId, which is passed to the interop
        ' message below.
        msg = "[CustomerId] = '" & id.ToString & "'"

        PMC.InteropUserControl_SendMsg(My.Globals.InteropMsgType.OpenCustomerLocationOrJob, Guid.Empty, msg)

    End Sub

    Public Sub EditControl_Enter(sender As Object, e As EventArgs) Handles Me.Enter

        If Not Me.Cell Is Nothing AndAlso sender.GetType.Name = Me.Cell.GetType.Name Then

            Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
            ' Takes the grid's selection colors so the focused control looks like a selected cell.
            Dim fc As Color = Me.Cell.InheritedStyle.SelectionForeColor
            Dim bc As Color = Me.Cell.InheritedStyle.SelectionBackColor
            Me.BackColor = bc
            btnSelect.BackColor = bc
            Me.ForeColor = fc
            btnSelect.ForeColor = fc
            lblLocationLink.LinkColor = fc

        End If
        ' Entering the control makes its cell current even when the styling branch is skipped.
        SyncCellWithGrid()
    End Sub

    Public Sub EditControl_Leave(sender As Object, e As EventArgs) Handles Me.Leave

        If Not Me.Cell Is Nothing AndAlso sender.GetType.Name = Me.Cell.GetType.Name Then
            Me.BorderStyle = BorderStyle.None
            Dim fc As Color = DefForeColor
            Dim bc As Color = DefBackColor
            Me.BackColor = bc
            btnSelect.BackColor = bc
            Me.ForeColor = fc
            btnSelect.ForeColor = fc
            lblLocationLink.LinkColor = DefLinkColor
        End If

    End Sub

    Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.MouseEventArgs)

        MyBase.OnMouseClick(e)
        ' Right-clicks on the control's own surface go through UIHelper so the grid's context
        ' handling also covers this embedded control.
        If e.Button = System.Windows.Forms.MouseButtons.Right AndAlso Not Cell Is Nothing AndAlso Not Cell.DataGridView Is Nothing Then

            UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)

        End If

    End Sub

    ''' <summary>
    ''' Handles both child controls because they receive their own mouse events; the cell is synced
    ''' first so the menu acts on this row.
    ''' </summary>
    Private Sub btnSelect_MouseUp(sender As Object, e As MouseEventArgs) Handles btnSelect.MouseUp, lblLocationLink.MouseUp

        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not Cell Is Nothing AndAlso Not Cell.DataGridView Is Nothing Then

            SyncCellWithGrid()

            UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)

        End If

    End Sub

End Class
