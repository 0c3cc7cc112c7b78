' Hosts a DateTimePicker in short-date format as a DataGridView cell editor through
' IDataGridViewEditingControl. The grid assigns the owning grid and row index and applies the cell
' style. It reads the value back as a short date string and writes it back as a string to be
' parsed. Each picker value change sets the changed flag and marks the current cell dirty, so the
' owning grid must already be set when that happens. Delete moves focus one column over and clears
' the edited cell, using the same rule as ComboBoxEditControl.
Imports System.Windows.Forms

Public Class DateEditControl
    Inherits DateTimePicker
    Implements IDataGridViewEditingControl

    ''' <summary>
    ''' Owning grid, set through EditingControlDataGridView; OnKeyDown, OnValueChanged and
    ''' ApplyCellStyleToEditingControl all dereference it.
    ''' </summary>
    Private DataGridViewControl As DataGridView

    ''' <summary>
    ''' Set true on every value change in OnValueChanged; only the EditingControlValueChanged setter
    ''' clears it again.
    ''' </summary>
    Private ValueIsChanged As Boolean = False

    Private RowIndex As Integer

    Public Sub New()
        Format = DateTimePickerFormat.Short
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)

        If e.KeyCode = Keys.Delete Then
            Dim Col = EditingControlDataGridView.CurrentCell.ColumnIndex
            ' Column to the left, or column 1 from column 0; focus moves off the edited cell
            ' before its value is cleared.
            Dim NewCol = IIf(Col <= 0, 1, Col - 1)
            If (EditingControlDataGridView.Columns.Count > NewCol) Then
                Try
                    EditingControlDataGridView.CurrentCell = EditingControlDataGridView.CurrentRow.Cells(NewCol)
                    EditingControlDataGridView.CurrentRow.Cells(Col).Value = Nothing
                Catch
                    ' Who Cares.
                End Try
            End If
        End If
    End Sub

    ' Implements the IDataGridViewEditingControl.EditingControlFormattedValue property.
    Property EditingControlFormattedValue() As Object Implements _
	    IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            ' Uses the current culture's short date pattern, which matches the picker's Short
            ' format.
            Return [Value].ToShortDateString()
        End Get
        Set
            ' Values that are not strings are ignored, and a string that DateTime.Parse cannot
            ' read throws.
            If TypeOf value Is String Then
                Me.Value = DateTime.Parse(CType(value, String))
            End If
        End Set
    End Property

    ' Implements the IDataGridViewEditingControl.GetEditingControlFormattedValue method.
    Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object _
	    Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return [Value].ToShortDateString()
    End Function

    ' Implements the IDataGridViewEditingControl.ApplyCellStyleToEditingControl method.
    Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) _
	    Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        ' Comparing a Color with Nothing tests for Color.Empty, so unset colours fall back to the
        ' grid's; the passed style object is changed in place.
        If dataGridViewCellStyle.ForeColor = Nothing Then
            dataGridViewCellStyle.ForeColor = DataGridViewControl.ForeColor
        End If
        If dataGridViewCellStyle.BackColor = Nothing Then
            dataGridViewCellStyle.BackColor = DataGridViewControl.BackColor
        End If
        CalendarForeColor = dataGridViewCellStyle.ForeColor
        CalendarMonthBackground = dataGridViewCellStyle.BackColor
    End Sub

    'Implements the IDataGridViewEditingControl.EditingControlRowIndex property.
    Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return RowIndex
        End Get
        Set
            RowIndex = value
        End Set
    End Property

    ' Implements the IDataGridViewEditingControl.EditingControlWantsInputKey method.
    Function EditingControlWantsInputKey(ByVal key As Keys, _
            ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements _
            IDataGridViewEditingControl.EditingControlWantsInputKey
        ' Let the DateTimePicker handle the keys listed.
        Select Case key And Keys.KeyCode
            ' Masking with Keys.KeyCode drops modifiers, so Shift+Left also stays with the picker;
            ' every other key returns False and is left to the grid.
            Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, _
                Keys.Home, Keys.End, Keys.PageDown, Keys.PageUp
                Return True
            Case Else
                Return False
        End Select
    End Function

    ' Implements the IDataGridViewEditingControl.PrepareEditingControlForEdit method.
    Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) _
	    Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' No preparation needs to be done.
    End Sub

    ' Implements the IDataGridViewEditingControl.RepositionEditingControlOnValueChange property.
    ReadOnly Property RepositionEditingControlOnValueChange() As Boolean _
	    Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    ' Implements the IDataGridViewEditingControl.EditingControlDataGridView property.
    Property EditingControlDataGridView() As DataGridView Implements _
	    IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return DataGridViewControl
        End Get
        Set
            DataGridViewControl = value
        End Set
    End Property

    ' Implements the IDataGridViewEditingControl.EditingControlValueChanged property.
    Property EditingControlValueChanged() As Boolean Implements _
	    IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return ValueIsChanged
        End Get
        Set
            ValueIsChanged = value
        End Set
    End Property

    ' Implements the IDataGridViewEditingControl.EditingPanelCursor property.
    ReadOnly Property EditingPanelCursor() As Cursor Implements _
	    IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
        ' Notify the DataGridView that the contents of the cell have changed.
        ValueIsChanged = True
        ' Marks the cell dirty so the grid treats it as edited and will commit the value; the grid
        ' must be set before the first change.
        EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(eventargs)
    End Sub
End Class
