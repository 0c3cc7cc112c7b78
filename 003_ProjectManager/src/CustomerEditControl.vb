' A control laid over a CustomerCell that shows the row's customer as a link and lets the user
' pick a different one. The select button, or the cell's BeginEdit, makes the cell current and
' opens a PickListDialog of customers. It writes the choice into the CustomerItem through
' UpdateCustomer; when the item raises ValueChanged, ItemToControls refreshes the label. The
' item's EnabledChanged drives IsReadOnly and the button state, while forwarded Enter and Leave
' calls switch the selection colours.
Imports SSDB.HelperClasses
Imports SSDB

Public Class CustomerEditControl
    Implements System.Windows.Forms.IDataGridViewEditingControl

    ''' <summary>
    ''' Set by the owning CustomerCell; used to make that cell current and to read its selection
    ''' colours.
    ''' </summary>
    Public Property Cell As CustomerCell
    Private PMC As ProjectManagerControl = Nothing

    Private ValueIsChanged As Boolean = False

    ''' <summary>
    ''' Starts True, so the select button stays disabled until an enabled-change evaluation says
    ''' otherwise.
    ''' </summary>
    Private IsReadOnly As Boolean = True
    Private RowIndex As Integer
    Private DataGridViewControl As DataGridView


#Region " IDataGridViewEditingControl interface "
    Public Function EditingControlWantsInputKey(ByVal key As System.Windows.Forms.Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Returning False leaves every key to the grid, so keyboard input never edits the customer
        ' directly.
        Return False
    End Function

    Public ReadOnly Property EditingPanelCursor() As System.Windows.Forms.Cursor Implements System.Windows.Forms.IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Me.Cursor
        End Get
    End Property

    Public Property EditingControlDataGridView() As System.Windows.Forms.DataGridView Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return DataGridViewControl
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridView)
            DataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return RowIndex
        End Get
        Set(ByVal value As Integer)
            RowIndex = value
        End Set
    End Property

    Public Property EditingControlFormattedValue() As Object Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' The formatted value is the label text: either the customer's IValue or the (none)
            ' placeholder.
            Return lblCustomerLink.Text
        End Get
        Set(ByVal value As Object)
            If TypeOf value Is String Then
                lblCustomerLink.Text = CStr(value)
            End If
        End Set
    End Property


    Public Function GetEditingControlFormattedValue(ByVal context As System.Windows.Forms.DataGridViewDataErrorContexts) As Object Implements System.Windows.Forms.IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return lblCustomerLink.Text
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements System.Windows.Forms.IDataGridViewEditingControl.PrepareEditingControlForEdit

    End Sub

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle) Implements System.Windows.Forms.IDataGridViewEditingControl.ApplyCellStyleToEditingControl
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements System.Windows.Forms.IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return ValueIsChanged
        End Get
        Set(ByVal value As Boolean)
            ValueIsChanged = value
        End Set
    End Property

#End Region

    Public Sub ClearContents()
        ' Nothing for the Guid parameter becomes Guid.Empty, so the item is updated with an empty
        ' id and no name.
        UpdateSaveCustomer(Nothing, Nothing)
    End Sub

    Private Sub ItemUpdated() Handles MyItem.ValueChanged
        'Raises when the item gets an actual update (valuechanged)
        ItemToControls()
    End Sub

    Private WithEvents MyItem As CustomerItem
    ''' <summary>
    ''' Shown when there is no item or no customer id; the link click checks for it so no filter is
    ''' sent for an empty customer.
    ''' </summary>
    Private Const DEFAULTLABEL As String = "(none)"
    ''' <summary>
    ''' Sub called to update the customer item with a new customer
    ''' </summary>
    Private Sub UpdateSaveCustomer(ByVal id As Guid, ByVal name As String)
        ' Without an item there is nothing to write, so both picks and clears are ignored.
        If MyItem Is Nothing Then Exit Sub
        MyItem.UpdateCustomer(id, name)
    End Sub

    Private DefForeColor As System.Drawing.Color
    Private DefBackColor As System.Drawing.Color
    Private DefLinkColor As System.Drawing.Color

    Public Sub New(ByVal pmc As ProjectManagerControl)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Captured after InitializeComponent, so the designer colours are what EditControl_Leave
        ' restores.
        DefForeColor = Me.ForeColor
        DefBackColor = Me.BackColor
        DefLinkColor = lblCustomerLink.LinkColor
        Me.PMC = pmc
    End Sub

    Public Property Item() As CustomerItem
        Get
            Return MyItem
        End Get
        Set(ByVal item As CustomerItem)
            MyItem = item
            ' Subscribes to the new item's enabled changes, then shows its current customer.
            UIHelper.OnEnabledChanged(MyItem, AddressOf OnItemEnabledChanged)
            ItemToControls()
        End Set
    End Property

    Private Function SyncCellWithGrid() As Boolean
        If DataGridViewControl IsNot Nothing AndAlso Cell IsNot Nothing Then
            ' Assigns CurrentCell only when it differs, so no needless current-cell change is
            ' raised on the grid.
            If Object.ReferenceEquals(DataGridViewControl.CurrentCell, Cell) = False Then
                DataGridViewControl.CurrentCell = Cell
            End If
            Return True
        End If
        ' Without a grid or an owning cell the picker can't be tied to a row, so callers stop.
        Return False
    End Function

    Public Sub BeginEdit(ByVal sender As Object, ByVal e As System.EventArgs)
        btnSelect_Click(sender, e)
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        'Raised when the select button is clicked
        If SyncCellWithGrid() = False Then Exit Sub

        ' The dialog is disposed at the end of the Using block whatever the result. Only OK with a
        ' selected entry updates the item, using the entry's Key as the id and its Value's Name as
        ' the name.
        Using dlg As New PickListDialog
            dlg.UnfilteredPickList = My.SimpleLists.GetCustomerList(PMC.DL)
            dlg.ActiveFilterVisible = True
            dlg.Text = "Select Customer"
            Dim rslt As DialogResult = dlg.ShowDialog
            If rslt = Windows.Forms.DialogResult.OK Then
                If Not dlg.SelectedItem.Equals(Nothing) Then
                    UpdateSaveCustomer(dlg.SelectedItem.Key, dlg.SelectedItem.Value.Name)
                End If
            End If
        End Using
    End Sub

    Private Sub OnItemEnabledChanged(ByVal enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        ' Any result other than PRFalse counts as enabled; UIHelper then decides read-only, with
        ' the ProjectManagerControl as context.
        IsReadOnly = UIHelper.CellIsReadOnly(MyItem, enabled <> PreReqEvalResult.PRFalse, PMC)
        btnSelect.Enabled = (Not IsReadOnly)
    End Sub

    Public Sub ItemToControls()
        ' A CustomerId equal to Nothing, its type's default, counts as no customer, so the
        ' placeholder is shown.
        If MyItem IsNot Nothing AndAlso MyItem.CustomerId <> Nothing Then
            lblCustomerLink.Text = MyItem.IValue
        Else
            lblCustomerLink.Text = DEFAULTLABEL
        End If
        ' Re-applied on every refresh so the button always follows IsReadOnly.
        btnSelect.Enabled = (Not IsReadOnly)
    End Sub


    Private Sub btn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.MouseEnter
        ' Hover shows the highlight image with black text. Leaving restores the control's current
        ' fore colour, which may be the selection colour.
        CType(sender, Button).BackgroundImage = My.Resources.Highlight
        btnSelect.ForeColor = Color.Black
    End Sub

    Private Sub btn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.MouseLeave
        CType(sender, Button).BackgroundImage = Nothing
        btnSelect.ForeColor = Me.ForeColor
    End Sub

    Private Sub CustomerEditControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Tip As New ToolTip
        Tip.SetToolTip(Me.btnSelect, "Select Customer")
        ' Ties the tooltip's lifetime to this control's lifetime.
        AddHandler Me.Disposed, Sub(s As Object, a As EventArgs) Tip.Dispose()
        ItemToControls()
    End Sub

    Private Sub lblCustomerLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblCustomerLink.LinkClicked
        If lblCustomerLink.Text <> DEFAULTLABEL Then
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso MyItem IsNot Nothing Then
                ' A filter such as [CustomerId] = '<id>' is sent with Guid.Empty in an
                ' OpenCustomerLocationOrJob interop message.
                Dim RowFilter As String = "[CustomerId] = '" & Item.CustomerId.ToString & "'"

                PMC.InteropUserControl_SendMsg(My.Globals.InteropMsgType.OpenCustomerLocationOrJob, Guid.Empty, RowFilter)
            End If
        End If
    End Sub


    Public Sub EditControl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        'Need this because the editcontrol is not getting enter events for some reason.
        'so the cell is raising the event and calling this sub directly.
        '  Also want to check if the sender is a date edit control or cell
        If Cell IsNot Nothing AndAlso sender.GetType.Name = Cell.GetType.Name Then
            Me.BorderStyle = BorderStyle.Fixed3D
            Dim FC As Color = Me.Cell.InheritedStyle.SelectionForeColor
            Dim BC As Color = Me.Cell.InheritedStyle.SelectionBackColor
            Me.BackColor = BC
            btnSelect.BackColor = BC
            Me.ForeColor = FC
            btnSelect.ForeColor = FC
            lblCustomerLink.LinkColor = FC

        End If
        'prevents accidental deselection via repaint
        SyncCellWithGrid()
    End Sub

    Public Sub EditControl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        'Need this because the editcontrol is not getting leave events for some reason.
        If Cell IsNot Nothing AndAlso sender.GetType.Name = Cell.GetType.Name Then
            Me.BorderStyle = BorderStyle.None
            Dim FC As Color = DefForeColor
            Dim BC As Color = DefBackColor

            Me.BackColor = BC
            btnSelect.BackColor = BC
            Me.ForeColor = FC
            btnSelect.ForeColor = FC
            lblCustomerLink.LinkColor = DefLinkColor
        End If
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' A right-click on the control raises the grid's custom right-click handling at the click
        ' point.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Cell IsNot Nothing AndAlso Cell.DataGridView IsNot Nothing Then
            UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)
        End If
    End Sub

    Private Sub btnSelect_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnSelect.MouseUp, lblCustomerLink.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Cell IsNot Nothing AndAlso Cell.DataGridView IsNot Nothing Then
            ' Makes the cell current first so the right-click action applies to this row.
            SyncCellWithGrid()
            UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)
        End If
    End Sub

End Class
