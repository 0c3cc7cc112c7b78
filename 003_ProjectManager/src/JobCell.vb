''' <summary>
''' A text-box grid cell that owns a JobEditControl and overlays it on the cell's area. The control
''' is created in the constructor and linked back to the cell, added to the grid's Controls on the
''' first paint, and re-shown and resized on every paint. Enter and Leave are forwarded to the
''' control's focus styling. ApplyFormats hands the row item to the control, while ApplyStyles makes
''' the cell itself read-only, so the overlay is the only way to edit. Disposing the cell disposes
''' the control.
''' </summary>
Public Class JobCell
    Inherits DataGridViewTextBoxCell
    Implements IPJCellInterface
    Private ReadOnly EditControl As JobEditControl = Nothing
    ''' <summary>
    ''' Set on the first Paint so the control is added to the grid's Controls only once.
    ''' </summary>
    Private EditControlAdded As Boolean
    Protected Overrides Sub OnLeave(rowIndex As Integer, throughMouseClick As Boolean)
        MyBase.OnLeave(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            EditControl.EditControl_Leave(Me, New EventArgs)
        End If
    End Sub
    Protected Overrides Sub OnEnter(rowIndex As Integer, throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            EditControl.EditControl_Enter(Me, New EventArgs)
        End If
    End Sub
    Public Sub New(pmc As ProjectManagerControl)
        MyBase.New()
        EditControl = New JobEditControl(pmc)
        EditControl.Cell = Me
    End Sub

    Public Sub BeginEdit()
        If EditControl IsNot Nothing Then
            EditControl.BeginEdit(Me, New EventArgs)
        End If
    End Sub

    Public Sub ClearEditControl()
        If EditControl IsNot Nothing Then
            EditControl.ClearContents()
        End If
    End Sub
    Protected Overloads Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
        ' The base draws the cell first, and the overlay is then placed on top.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        If Not EditControlAdded Then
            EditControlAdded = True
            If DataGridView IsNot Nothing Then
                ' Hooks the control to the grid so its current-cell sync and right-click routing
                ' can find it.
                EditControl.EditingControlDataGridView = DataGridView
            End If
            DataGridView.Controls.Add(EditControl)
        End If
        ' The grid hides the control when it scrolls (MainProjectForm); each repaint shows it again.
        EditControl.Visible = True
        ' Insets by one pixel on every side. For example, a cell at (100,40) sized 120x24 gives
        ' the control (101,41) sized 118x22, which keeps the grid lines visible.
        EditControl.Location = New Point(cellBounds.Location.X + 1, cellBounds.Location.Y + 1)
        EditControl.Size = New Size(cellBounds.Size.Width - 2, cellBounds.Size.Height - 2)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso EditControl IsNot Nothing Then
            EditControl.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Sub ApplyStyles(item As ItemBase) Implements IPJCellInterface.ApplyStyles
        ' The item is ignored; the grid's own editing is switched off because the overlay handles
        ' edits.
        Me.ReadOnly = True
    End Sub
    Public Sub ApplyFormats(item As ItemBase) Implements IPJCellInterface.ApplyFormats
        EditControl.Item = item
    End Sub

    Protected Overrides Function GetPreferredSize(graphics As Graphics, cellStyle As DataGridViewCellStyle, rowIndex As Integer, constraintSize As Size) As Size
        Dim result As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        ' Adds 22 pixels to the base height so row autosizing leaves room for the overlaid
        ' control.
        result.Height += 22
        Return result
    End Function
    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean Implements IPJCellInterface.SetValue
        ' Passes straight through to the base so the interface call stores the value the usual
        ' way.
        Return MyBase.SetValue(rowIndex, value)
    End Function

End Class
