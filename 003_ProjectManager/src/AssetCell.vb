' A grid text cell that hosts an AssetEditControl, which stays visible over the cell in place of
' the grid's own text editing. The constructor creates the control and links it back to this cell.
' The first paint adds the control to the grid, and every paint moves it to sit just inside the
' cell. Focus changes and BeginEdit are passed on to the control. ApplyFormats hands it the row's
' AssetItem, and disposing the cell disposes the control.
Imports SSDB

Public Class AssetCell
    Inherits DataGridViewTextBoxCell
    Implements IPJCellInterface

    ''' <summary>
    ''' Created once in the constructor and given this cell as its Cell, so the control and the cell
    ''' refer to each other for the cell's lifetime.
    ''' </summary>
    Private ReadOnly EditControl As AssetEditControl = Nothing
    ''' <summary>
    ''' Set on the first paint so the control is added to the grid's Controls only once, however
    ''' often the cell repaints.
    ''' </summary>
    Private EditControlAdded As Boolean

    Protected Overrides Sub OnLeave(rowIndex As Integer, throughMouseClick As Boolean)
        MyBase.OnLeave(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            ' Passing Me as sender matters: the control changes its colours only when the sender's
            ' type name matches its Cell's type.
            EditControl.EditControl_Leave(Me, New EventArgs())
        End If
    End Sub

    Protected Overrides Sub OnEnter(rowIndex As Integer, throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            ' Passing Me as sender lets the control switch to the selection colours, which it
            ' skips for its own Enter event.
            EditControl.EditControl_Enter(Me, New EventArgs())
        End If
    End Sub

    Public Sub New(pmc As ProjectManagerControl)
        EditControl = New AssetEditControl(pmc)
        EditControl.Cell = Me
    End Sub

    Public Sub BeginEdit()
        If EditControl IsNot Nothing Then
            EditControl.BeginEdit(Me, New EventArgs())
        End If
    End Sub

    Public Sub ClearEditControl()
        If EditControl IsNot Nothing Then
            EditControl.ClearContents()
        End If
    End Sub

    Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        If Not EditControlAdded Then
            EditControlAdded = True
            If Me.DataGridView IsNot Nothing Then
                EditControl.EditingControlDataGridView = Me.DataGridView
            End If
            Me.DataGridView.Controls.Add(EditControl)
        End If
        ' The grid hides the control when it scrolls (MainProjectForm); each repaint shows it again.
        EditControl.Visible = True
        ' A 1-pixel inset keeps the grid border visible: cell bounds at (10,20) sized 100x24 put
        ' the control at (11,21) sized 98x22.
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
        ' The cell is always read-only, so the grid never opens a text editor; all changes go
        ' through the hosted control.
        Me.ReadOnly = True
    End Sub

    Public Sub ApplyFormats(item As ItemBase) Implements IPJCellInterface.ApplyFormats
        ' The cast throws InvalidCastException if the row's item is not an AssetItem.
        EditControl.Item = CType(item, AssetItem)
    End Sub

    Protected Overrides Function GetPreferredSize(graphics As Graphics, cellStyle As DataGridViewCellStyle, rowIndex As Integer, constraintSize As Size) As Size
        Dim prefSize As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        ' Auto-sized rows come out 22 pixels taller than the text alone, for example 20 becomes
        ' 42.
        prefSize.Height += 22
        Return prefSize
    End Function

    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function
End Class
