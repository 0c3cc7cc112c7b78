' Hosts an employee picker inside a grid cell: a label shows the chosen employee's name and a
' button opens a pick-list dialog. The grid editing-control contract is met mostly by passing
' values through to private fields and the label text. A pick runs from the button click or
' BeginEdit, through making the grid's current cell this control's cell, to the dialog, and then
' to UpdateSaveEmployee on the bound item. The item's ValueChanged event calls ItemToControls to
' refresh the label. Its EnabledChanged event sets the read-only flag that gates the button, and
' Enter/Leave swap between the cell's selection colors and the designer defaults.
Imports System.Drawing.Drawing2D
Public Class EmployeeEditControl
    Inherits UserControl
    Implements IDataGridViewEditingControl
    ''' <summary>
    ''' Must be set before the control gets focus, because EditControl_Enter reads this cell's
    ''' style; the other handlers do nothing while it is Nothing.
    ''' </summary>
    Public Property Cell As EmployeeCell = Nothing
    Private ParentControl As ProjectManagerControl = Nothing
    ''' <summary>
    ''' Held only for the grid, which reads and writes it through EditingControlValueChanged.
    ''' </summary>
    Private ValueIsChanged As Boolean = False
    ''' <summary>
    ''' Starts True, so the button stays disabled until an EnabledChanged result is evaluated in
    ''' OnItemEnabledChanged.
    ''' </summary>
    Private IsReadOnly As Boolean = True
    Private RowIndex As Integer
    Private DataGridViewControl As DataGridView 'coming from IDataGridViewEditingControl
    ''' <summary>
    ''' WithEvents ties ItemUpdated and OnItemEnabledChanged to whichever item is currently
    ''' assigned; assigning another item moves the handlers to it.
    ''' </summary>
    Private WithEvents MyItem As EmployeeItem = Nothing

    ''' <summary>
    ''' Shown when there is no item or its EmployeeId is not positive.
    ''' </summary>
    Private Const DEFAULTLABEL As String = "(none)"
    ''' <summary>
    ''' Captured in the constructor after InitializeComponent so EditControl_Leave can restore the
    ''' designer colors.
    ''' </summary>
    Private DefForeColor As Color
    Private DefBackColor As Color

    Public Function EditingControlWantsInputKey(key As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        'this is necessary to get the Select button to work when Enter is pressed
        Return False
    End Function

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursor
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

    ''' <summary>
    ''' The setter ignores values that are not strings and leaves the label as it was.
    ''' </summary>
    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return lblEmployee.Text
        End Get
        Set(value As Object)
            If TypeOf value Is String Then
                lblEmployee.Text = value
            End If
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return lblEmployee.Text
    End Function

    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        'no preparation needed
    End Sub

    Public Sub ApplyCellStyleToEditingControl(dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        'use controls default styling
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
        ' Id 0 is outside the positive range that ItemToControls treats as an assigned employee.
        UpdateSaveEmployee(0, Nothing)
    End Sub

    Private Sub ItemUpdated() Handles MyItem.ValueChanged
        ItemToControls()
    End Sub

    ''' <summary>
    ''' Does nothing without an item; the label is not set here but refreshed when the item raises
    ''' ValueChanged.
    ''' </summary>
    Private Sub UpdateSaveEmployee(id As Integer, name As String)
        If MyItem IsNot Nothing Then
            MyItem.UpdateEmployee(id, name)
        End If
    End Sub

    ''' <summary>
    ''' pmc supplies the DL used to load the employee list and is passed to the read-only
    ''' evaluation.
    ''' </summary>
    Public Sub New(ByVal pmc As ProjectManagerControl)
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        DefForeColor = ForeColor
        DefBackColor = BackColor
        ParentControl = pmc
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Item() As EmployeeItem
        Get
            Return MyItem
        End Get
        Set(ByVal value As EmployeeItem)
            ' After assigning, passes the item and OnItemEnabledChanged to
            ' UIHelper.OnEnabledChanged, then refreshes the label and button.
            MyItem = value
            UIHelper.OnEnabledChanged(MyItem, AddressOf OnItemEnabledChanged)
            ItemToControls()
        End Set
    End Property

    ''' <summary>
    ''' Returns False when the control is not attached to a grid and a cell. CurrentCell is assigned
    ''' only when it differs, so the grid's current-cell change is not repeated needlessly.
    ''' </summary>
    Private Function SyncCellWithGrid() As Boolean
        If DataGridViewControl IsNot Nothing AndAlso Cell IsNot Nothing Then
            If Not Object.ReferenceEquals(DataGridViewControl.CurrentCell, Cell) Then
                DataGridViewControl.CurrentCell = Cell
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs the same path as clicking the select button.
    ''' </summary>
    Public Sub BeginEdit(sender As Object, e As EventArgs)
        btnSelect_Click(sender, e)
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        ' The dialog opens only when attached, so the pick always applies to the grid's current
        ' cell.
        If SyncCellWithGrid() Then
            Using Picker As New PickListDialog
                Picker.UnfilteredPickList = My.SimpleLists.GetEmployeeList(ParentControl.DL)
                Picker.ActiveFilterVisible = True
                Picker.Text = "Select Employee"
                Dim r As DialogResult = Picker.ShowDialog
                If r = DialogResult.OK Then
                    If Not Picker.SelectedItem.Equals(Nothing) Then
                        ' The key is a Guid converted with GuidToInt32; the display name is taken
                        ' from the selected value.
                        UpdateSaveEmployee(My.Globals.GuidToInt32(Picker.SelectedItem.Key), Picker.SelectedItem.Value.Name)
                    End If
                End If
            End Using
        End If
    End Sub

    Private Sub OnItemEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        ' Only PRFalse counts as disabled; every other result is passed as enabled to
        ' CellIsReadOnly, which makes the final decision.
        IsReadOnly = UIHelper.CellIsReadOnly(MyItem, enabled <> PreReqEvalResult.PRFalse, ParentControl)
        btnSelect.Enabled = Not IsReadOnly
    End Sub

    Public Sub ItemToControls()
        ' For example, an item with EmployeeId 0 shows "(none)" even if IValue holds text.
        If Not MyItem Is Nothing AndAlso MyItem.EmployeeId > 0 Then
            lblEmployee.Text = MyItem.IValue
        Else
            lblEmployee.Text = DEFAULTLABEL
        End If
        ' Reapplies the button state because IsReadOnly may have changed since the last refresh.
        btnSelect.Enabled = Not IsReadOnly
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnSelect.MouseEnter
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
        btnSelect.ForeColor = Color.Black
    End Sub
    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnSelect.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
        ' Restores the control's current ForeColor, which is the selection color while the control
        ' has focus.
        btnSelect.ForeColor = ForeColor
    End Sub

    Private Sub EmployeeEditControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim toolTip1 As New ToolTip()
        toolTip1.SetToolTip(btnSelect, "Select Employee")
        ' The tooltip is disposed together with this control.
        AddHandler Me.Disposed, Sub(s As Object, a As EventArgs) toolTip1.Dispose()
        ' Refreshes on load so an Item assigned before the handle existed is displayed.
        ItemToControls()
    End Sub

    Public Sub EditControl_Enter(sender As Object, e As EventArgs) Handles MyBase.Enter
        BorderStyle = BorderStyle.Fixed3D

        ' Uses the cell's inherited selection colors so the focused control looks like a selected
        ' cell.
        Dim fc As Color = Cell.InheritedStyle.SelectionForeColor

        Dim bc As Color = Cell.InheritedStyle.SelectionBackColor

        BackColor = bc
        btnSelect.BackColor = bc
        ForeColor = fc
        btnSelect.ForeColor = fc
        SyncCellWithGrid()
    End Sub
    Public Sub EditControl_Leave(sender As Object, e As EventArgs) Handles MyBase.Leave
        ' Reverts to the colors captured in the constructor.
        BorderStyle = BorderStyle.None
        BackColor = DefBackColor
        btnSelect.BackColor = DefBackColor
        ForeColor = DefForeColor
        btnSelect.ForeColor = DefForeColor
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        If e.Button = MouseButtons.Right Then
            If Cell IsNot Nothing Then
                If Cell.DataGridView IsNot Nothing Then
                    UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicks on the button or label go to those child controls and never reach this control's
    ''' OnMouseClick, so their right clicks are handled here.
    ''' </summary>
    Private Sub btnSelect_MouseUp(sender As Object, e As MouseEventArgs) Handles btnSelect.MouseUp, lblEmployee.MouseUp 'listed for Both Button and Label
        If e.Button = MouseButtons.Right Then 'raise the right click event
            If Cell IsNot Nothing Then
                If Cell.DataGridView IsNot Nothing Then
                    'first make the DGV select the cell associated with this control.
                    SyncCellWithGrid()
                    'now raise the event
                    UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)
                End If
            End If
        End If
    End Sub

End Class
