' A user control that serves as a grid editing control, showing an AssetItem's asset in a label
' next to a select button. Setting Item registers for the item's enabled-state changes and
' refreshes the label, and the label refreshes again whenever the item raises ValueChanged. The
' select button, or BeginEdit called from AssetCell, first makes the owning cell the grid's
' current cell. It then shows a PickListDialog of assets and writes the choice back through the
' item's UpdateAsset. Enter and Leave switch between the cell's selection colours and the defaults
' captured at construction. Right clicks are passed to UIHelper for a context menu.
Imports SSDB
Imports ObraVan

Partial Public Class AssetEditControl
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' Set by AssetCell's constructor; grid syncing, colour switching and right-click forwarding
    ''' all do nothing while it is Nothing.
    ''' </summary>
    Public Property Cell As AssetCell
    Private PMC As ProjectManagerControl = Nothing
    Private ValueIsChanged As Boolean = False
    ''' <summary>
    ''' Starts True, so the button stays disabled until OnItemEnabledChanged works out otherwise.
    ''' </summary>
    Private IsReadOnly As Boolean = True
    Private RowIndex As Integer
    Private DataGridViewControl As DataGridView
    Private WithEvents MyItem As AssetItem
    Private Const DEFAULTLABEL As String = "(none)"
    ''' <summary>
    ''' Captured right after InitializeComponent and restored on Leave, so the control returns to
    ''' its designer colours.
    ''' </summary>
    Private DefForeColor As Color
    Private DefBackColor As Color

    Public Function EditingControlWantsInputKey(key As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Returning False leaves every key with the grid; the control reacts only to mouse input.
        Return False
    End Function

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return DataGridViewControl
        End Get
        Set(value As DataGridView)
            DataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return RowIndex
        End Get
        Set(value As Integer)
            RowIndex = value
        End Set
    End Property

    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return lblAsset.Text
        End Get
        Set(value As Object)
            ' Values that are not strings are ignored and the label keeps its text.
            If TypeOf value Is String Then
                lblAsset.Text = CStr(value)
            End If
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return lblAsset.Text
    End Function

    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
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
        Set(value As Boolean)
            ValueIsChanged = value
        End Set
    End Property

    Public Sub ClearContents()
        ' Clears the asset on the bound item by passing Guid.Empty and no name; with no item
        ' bound, nothing happens.
        UpdateSaveAsset(Guid.Empty, Nothing)
    End Sub

    Private Sub ItemUpdated() Handles MyItem.ValueChanged
        ItemToControls()
    End Sub

    Private Sub UpdateSaveAsset(id As Guid, name As String)
        If MyItem IsNot Nothing Then
            ' The label is not set here; it changes only when the item raises ValueChanged and
            ' ItemToControls runs.
            MyItem.UpdateAsset(id, name)
        End If
    End Sub

    Public Sub New(pmc As ProjectManagerControl)
        InitializeComponent()
        DefForeColor = Me.ForeColor
        DefBackColor = Me.BackColor
        Me.PMC = pmc
    End Sub

    Public Property Item As AssetItem
        Get
            Return MyItem
        End Get
        Set(value As AssetItem)
            MyItem = value
            ' The enabled-state handler is registered before the label is drawn, and
            ' ItemToControls then uses the current IsReadOnly for the button.
            UIHelper.OnEnabledChanged(MyItem, AddressOf OnItemEnabledChanged)
            ItemToControls()
        End Set
    End Property

    ''' <summary>
    ''' Returns False when the control has no grid or no cell. Otherwise it moves the grid's current
    ''' cell to this one, only if it is not already there, so that later actions apply to this row.
    ''' </summary>
    Private Function SyncCellWithGrid() As Boolean
        If DataGridViewControl IsNot Nothing AndAlso Cell IsNot Nothing Then
            If DataGridViewControl.CurrentCell IsNot Cell Then
                DataGridViewControl.CurrentCell = Cell
            End If
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub BeginEdit(sender As Object, e As EventArgs)
        btnSelect_Click(sender, e)
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        ' The dialog opens only when the cell could be synced with a grid, so a control not yet
        ' painted into a grid ignores clicks.
        If SyncCellWithGrid() Then
            Using dlg As New PickListDialog
                dlg.UnfilteredPickList = My.SimpleLists.GetAssetList(PMC.DL)
                dlg.Text = "Select Asset"
                dlg.ActiveFilterVisible = False
                If dlg.ShowDialog() = DialogResult.OK Then
                    If Not dlg.SelectedItem.Equals(Nothing) Then
                        ' The chosen entry's key becomes the asset id and its value's Name becomes
                        ' the stored name.
                        UpdateSaveAsset(dlg.SelectedItem.Key, dlg.SelectedItem.Value.Name)
                    End If
                End If
            End Using
        End If
    End Sub

    Private Sub OnItemEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        ' The item counts as enabled unless the result is PRFalse; UIHelper then decides read-only
        ' from that flag, the item and PMC.
        IsReadOnly = UIHelper.CellIsReadOnly(MyItem, Not (enabled = PreReqEvalResult.PRFalse), PMC)
        btnSelect.Enabled = Not IsReadOnly
    End Sub

    Public Sub ItemToControls()
        ' A bound item with a non-empty AssetId shows its IValue; no item, or an empty id, shows
        ' "(none)".
        If MyItem IsNot Nothing AndAlso MyItem.AssetId <> Guid.Empty Then
            lblAsset.Text = MyItem.IValue
        Else
            lblAsset.Text = DEFAULTLABEL
        End If
        btnSelect.Enabled = Not IsReadOnly
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnSelect.MouseEnter
        ' The hover highlight is removed again in btn_MouseLeave, which restores the control's
        ' current fore colour.
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
        btnSelect.ForeColor = Color.Black
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnSelect.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
        btnSelect.ForeColor = Me.ForeColor
    End Sub

    Private Sub AssetEditControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim tip As New ToolTip
        tip.SetToolTip(btnSelect, "Select Asset")
        ' The tooltip is disposed together with the control.
        AddHandler Me.Disposed, Sub(s As Object, a As EventArgs) tip.Dispose()
        ' Redraws after load so an Item assigned before the control was shown appears at once.
        ItemToControls()
    End Sub

    Public Sub EditControl_Enter(sender As Object, e As EventArgs) Handles Me.Enter
        ' This handler runs both for the control's own Enter event, where the sender is the
        ' control and colours stay as they are, and when AssetCell calls it with itself as sender,
        ' which applies the selection colours. In both cases the grid's current cell is synced.
        If Cell IsNot Nothing AndAlso sender.GetType().Name = Cell.GetType().Name Then
            BorderStyle = BorderStyle.Fixed3D
            Dim fore As Color = Cell.InheritedStyle.SelectionForeColor
            Dim back As Color = Cell.InheritedStyle.SelectionBackColor
            Me.BackColor = back
            btnSelect.BackColor = back
            Me.ForeColor = fore
            btnSelect.ForeColor = fore
        End If
        SyncCellWithGrid()
    End Sub

    Public Sub EditControl_Leave(sender As Object, e As EventArgs) Handles Me.Leave
        ' Mirrors EditControl_Enter: only calls from AssetCell restore the default colours and
        ' remove the border.
        If Cell IsNot Nothing AndAlso sender.GetType().Name = Cell.GetType().Name Then
            BorderStyle = BorderStyle.None
            Dim fore As Color = DefForeColor
            Dim back As Color = DefBackColor
            Me.BackColor = back
            btnSelect.BackColor = back
            Me.ForeColor = fore
            btnSelect.ForeColor = fore
        End If
    End Sub

    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' Right clicks on the control's own surface go straight to UIHelper, without syncing the
        ' current cell first.
        If e.Button = MouseButtons.Right AndAlso Cell IsNot Nothing AndAlso Cell.DataGridView IsNot Nothing Then
            UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)
        End If
    End Sub

    Private Sub btnSelect_MouseUp(sender As Object, e As MouseEventArgs) Handles lblAsset.MouseUp, btnSelect.MouseUp
        If e.Button = MouseButtons.Right AndAlso Cell IsNot Nothing AndAlso Cell.DataGridView IsNot Nothing Then
            ' For the label and the button, the owning cell is made current before the right-click
            ' is raised.
            SyncCellWithGrid()
            UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)
        End If
    End Sub
End Class
