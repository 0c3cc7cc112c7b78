' A user control, placed over an EmailCell, that shows an EmailItem's sent flag, recipient and
' subject, and opens EditEmailDialog to edit or send the email. Setting Item stores the item,
' routes its enabled state through OnItemEnabledChanged and fills the controls; the item's
' ValueChanged event refreshes them again. The sent check box is display-only: user toggles are
' reverted, and IgnoreCheckChanged brackets programmatic changes so the revert handler skips them.
' Entering the control, clicking its button or right-clicking the button first makes the owning
' cell the grid's current cell through SyncCellWithGrid. Most IDataGridViewEditingControl members
' return fixed values or do nothing.
Imports MiroRia
Imports MiroRia.DB
Imports MiroRia.DB.DataAccessor
Public Class EmailEditControl
    Implements IDataGridViewEditingControl

    Public Property Cell As EmailCell
    Private WithEvents PMC As ProjectManagerControl = Nothing

    Private MyMsgId As Guid = Nothing
    ''' <summary>
    ''' Only read and written through EditingControlValueChanged.
    ''' </summary>
    Private ValueIsChanged As Boolean = False
    ''' <summary>
    ''' Starts True, so the button stays disabled until OnItemEnabledChanged evaluates the item.
    ''' </summary>
    Private IsReadOnly As Boolean = True
    Private RowIndex As Integer
    Private DataGridViewControl As DataGridView
    Private WithEvents MyItem As EmailItem

    Private Const DEFAULTTO As String = ""
    Private Const DEFAULTSUBJECT As String = ""
    ''' <summary>
    ''' Cached subject, filled lazily from the item's template by the Subject getter or set from the
    ''' dialog.
    ''' </summary>
    Private mSubject = String.Empty
    Private SubjectWasLoaded = False

    ''' <summary>
    ''' Captured at construction and restored by EditControl_Leave.
    ''' </summary>
    Private DefForeColor As Color
    Private DefBackColor As Color

    ''' <summary>
    ''' Set while code changes chkSent, so chkSent_CheckedChanged does not revert that change.
    ''' </summary>
    Private IgnoreCheckChanged = False

    ''' <summary>
    ''' Returning False leaves every key to the grid.
    ''' </summary>
    Public Function EditingControlWantsInputKey(key As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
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
            ' The formatted value is the sent check state rather than any text.
            Return chkSent.Checked
        End Get
        Set(value As Object)
            ' Non-Boolean values are ignored; the guard keeps the revert handler from undoing the
            ' assignment.
            If TypeOf value Is Boolean Then
                IgnoreCheckChanged = True
                chkSent.Checked = value
                IgnoreCheckChanged = False
            End If
        End Set
    End Property

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return chkSent.Checked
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

    ''' <summary>
    ''' Does nothing, so the cell's ClearEditControl has no effect.
    ''' </summary>
    Public Sub ClearContents()

    End Sub

    Private WriteOnly Property Sent As Boolean
        Set(value As Boolean)
            MyItem.Sent = value
        End Set
    End Property

    ''' <summary>
    ''' Any change reported by the item is redrawn from the item itself.
    ''' </summary>
    Private Sub ItemUpdated() Handles MyItem.ValueChanged
        ItemToControls()
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Default colours are read after InitializeComponent, so Leave restores the designer's
    ''' colours; the parameterless constructor leaves them and PMC unset.
    ''' </summary>
    Public Sub New(pmc As ProjectManagerControl)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        DefForeColor = Me.ForeColor
        DefBackColor = Me.BackColor

        Me.PMC = pmc ' cache for theming
    End Sub

    Public Property Item As EmailItem
        Get
            Return MyItem
        End Get
        Set(value As EmailItem)
            MyItem = value
            ' convert enable into readonly
            Call UIHelper.OnEnabledChanged(MyItem, AddressOf OnItemEnabledChanged)
            ' Refreshes immediately so the new item's values show without waiting for
            ' ValueChanged.
            ItemToControls()
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when both the grid and the cell are known, which happens after the cell's
    ''' first Paint assigns the grid. CurrentCell is assigned only when it differs, which avoids a
    ''' redundant current-cell change.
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

    Public Sub BeginEdit(sender As Object, e As EventArgs)
        Call btnSelect_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Does nothing until SyncCellWithGrid succeeds. Both OK and a cancel after the dialog already
    ''' saved copy the dialog's subject and notify the item; any other cancel leaves the subject
    ''' untouched.
    ''' </summary>
    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        If SyncCellWithGrid() Then

            Using dlg As New EditEmailDialog
                dlg.Item = MyItem
                dlg.PMC = PMC
                If dlg.ShowDialog = DialogResult.OK Then
                    Subject = dlg.Subject
                    MyItem.NotifyOtherPropertyChanged()
                Else
                    If dlg.SavedItemInDialog Then
                        Subject = dlg.Subject
                        MyItem.NotifyOtherPropertyChanged()
                    End If
                End If
            End Using
        End If
    End Sub

    Private Sub OnItemEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        ' The item counts as enabled for every result except PRFalse; the final read-only decision
        ' is left to UIHelper.CellIsReadOnly with PMC.
        IsReadOnly = UIHelper.CellIsReadOnly(MyItem, Not enabled = PreReqEvalResult.PRFalse, PMC)
        btnSelect.Enabled = Not IsReadOnly
    End Sub

    ''' <summary>
    ''' The getter loads the template subject at most once, and only when the item has a TemplateId.
    ''' SubjectWasLoaded is set before the lookup, so a missing row or blank subject is not queried
    ''' again. A blank template subject keeps the current cached value.
    ''' </summary>
    Private Property Subject As String
        Get
            If Not SubjectWasLoaded AndAlso MyItem IsNot Nothing AndAlso MyItem.TemplateId <> Nothing Then
                SubjectWasLoaded = True
                Dim dr As DataRow = MyItem.DL.GetSingleEmailTemplate(MyItem.TemplateId)
                If dr IsNot Nothing AndAlso Not String.IsNullOrEmpty(dr("MsgSubject").ToString) Then
                    mSubject = dr("MsgSubject").ToString
                End If
            End If
            Return mSubject
        End Get
        Set(value As String)
            mSubject = value
        End Set
    End Property

    ''' <summary>
    ''' With no item, the fields show the default constants instead. The guard is held around the
    ''' check box assignment so the change is not reverted.
    ''' </summary>
    Public Sub ItemToControls()
        IgnoreCheckChanged = True
        If MyItem IsNot Nothing Then
            chkSent.Checked = MyItem.Sent
            txtTo.Text = MyItem.ToAddress
            txtSubject.Text = Subject
        Else
            chkSent.Checked = False
            txtTo.Text = DEFAULTTO
            txtSubject.Text = DEFAULTSUBJECT
        End If
        IgnoreCheckChanged = False
        ' Button state always follows IsReadOnly, whichever branch ran.
        btnSelect.Enabled = Not IsReadOnly
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnSelect.MouseEnter
        DirectCast(sender, Button).BackgroundImage = My.Resources.Highlight
        btnSelect.ForeColor = Color.Black
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnSelect.MouseLeave
        DirectCast(sender, Button).BackgroundImage = Nothing
        ' Restores the control's current ForeColor, which Enter and Leave switch between selection
        ' and default colours.
        btnSelect.ForeColor = ForeColor
    End Sub

    Private Sub EmailEditControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The tooltip is disposed together with the control through the Disposed handler.
        Dim toolTip1 As New ToolTip()
        toolTip1.SetToolTip(btnSelect, "Edit / Send Email")
        AddHandler Me.Disposed, Sub(s As Object, a As EventArgs) toolTip1.Dispose()
        ItemToControls()
    End Sub

    Public Sub EditControl_Enter(sender As Object, e As System.EventArgs) Handles Me.Enter
        ' Only calls forwarded by the cell, whose type name matches, apply selection colours. The
        ' control's own Enter event passes itself as sender and so only syncs the current cell.
        If Cell IsNot Nothing AndAlso sender.GetType().Name = Cell.GetType().Name Then
            Me.BorderStyle = BorderStyle.Fixed3D
            Dim ForeColor As Color = Cell.InheritedStyle.SelectionForeColor
            Dim BackColor As Color = Cell.InheritedStyle.SelectionBackColor

            Me.BackColor = BackColor
            btnSelect.BackColor = BackColor
            lblSubject.BackColor = BackColor
            chkSent.BackColor = BackColor
            Me.ForeColor = ForeColor
            btnSelect.ForeColor = ForeColor
            lblSubject.ForeColor = ForeColor
            chkSent.ForeColor = ForeColor
        End If
        ' Runs for both callers, so focusing the control also moves the grid's current cell to it.
        SyncCellWithGrid()
    End Sub

    Public Sub EditControl_Leave(sender As Object, e As System.EventArgs) Handles Me.Leave ' This gets passed a datagridView from the table when it's leaving
        ' Same sender check as EditControl_Enter; the control's own Leave event therefore changes
        ' nothing.
        If Cell IsNot Nothing AndAlso sender.GetType().Name = Cell.GetType().Name Then
            Me.BorderStyle = BorderStyle.None
            Dim ForeColor As Color = DefForeColor
            Dim BackColor As Color = DefBackColor
            Me.BackColor = BackColor
            btnSelect.BackColor = BackColor
            lblSubject.BackColor = BackColor
            chkSent.BackColor = BackColor
            Me.ForeColor = ForeColor
            btnSelect.ForeColor = ForeColor
            lblSubject.ForeColor = ForeColor
            chkSent.ForeColor = ForeColor
        End If
    End Sub

    Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseClick(e)
        ' A right-click on the control surface is passed to UIHelper with the grid and the click
        ' location in control coordinates.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Cell IsNot Nothing AndAlso Cell.DataGridView IsNot Nothing Then
                UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)
            End If
        End If
    End Sub

    Private Sub btnSelect_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnSelect.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Cell IsNot Nothing AndAlso Cell.DataGridView IsNot Nothing Then
                ' Unlike the surface right-click, a right-click on the button makes the owning
                ' cell current before raising the event.
                SyncCellWithGrid()
                UIHelper.RaiseCustomEditControlRightClick(True, False, Cell.DataGridView, Me, e.Location)
            End If
        End If
    End Sub

    Private Sub chkSent_CheckedChanged(sender As Object, e As EventArgs) Handles chkSent.CheckedChanged
        If IgnoreCheckChanged Then
            Exit Sub
        End If
        ' Reverting the check raises CheckedChanged again, so the guard stops that second call
        ' from flipping it back.
        IgnoreCheckChanged = True
        chkSent.Checked = Not chkSent.Checked  ' Revert back, only DB code updating structure to avoid timing issues
        IgnoreCheckChanged = False
    End Sub
End Class
