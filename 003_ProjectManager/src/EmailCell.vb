' A grid text cell that hosts an EmailEditControl over itself. The cell creates the control in its
' constructor and adds it to the owning grid's Controls on the first Paint. On each Paint it
' positions the control over the cell bounds. Grid enter and leave notifications are forwarded to
' the control so it can switch between selection and default colours, and ApplyFormats passes it
' the EmailItem it displays.
Imports MiroRia.DB
Imports MiroRia.DB.DataAccessor

Public Class EmailCell
    Inherits DataGridViewTextBoxCell
    Implements IPJCellInterface


    ''' <summary>
    ''' Each cell creates its own control in the constructor and disposes of it in Dispose.
    ''' </summary>
    Private ReadOnly EditControl As EmailEditControl = Nothing
    ''' <summary>
    ''' Guards the one-time add to the grid's Controls, which is deferred to Paint because the cell
    ''' has no grid yet when it is constructed.
    ''' </summary>
    Private EditControlAdded As Boolean

    Protected Overrides Sub OnLeave(rowIndex As Integer, throughMouseClick As Boolean)
        Call MyBase.OnLeave(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            ' Passes the cell as sender, because EditControl_Leave restores default colours only
            ' when the sender's type name matches the cell's.
            Call EditControl.EditControl_Leave(Me, New EventArgs)
        End If
    End Sub

    Protected Overrides Sub OnEnter(rowIndex As Integer, throughMouseClick As Boolean)
        Call MyBase.OnEnter(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            Call EditControl.EditControl_Enter(Me, New EventArgs)
        End If
    End Sub


    Public Sub New(pmc As ProjectManagerControl)
        EditControl = New EmailEditControl(pmc)
        EditControl.Cell = Me
    End Sub

    ''' <summary>
    ''' Opens the email dialog through the control, exactly as clicking its button would.
    ''' </summary>
    Public Sub BeginEdit()
        If EditControl IsNot Nothing Then
            Call EditControl.BeginEdit(Me, New EventArgs)
        End If
    End Sub

    Public Sub ClearEditControl()
        If EditControl IsNot Nothing Then
            EditControl.ClearContents()
        End If
    End Sub

    Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer, cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String, cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle, paintParts As DataGridViewPaintParts)
        Call MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        If EditControlAdded = False Then
            EditControlAdded = True
            If DataGridView IsNot Nothing Then
                EditControl.EditingControlDataGridView = DataGridView
            End If
            DataGridView.Controls.Add(EditControl)
        End If
        ' The grid hides the control when it scrolls (MainProjectForm); each repaint shows it again.
        EditControl.Visible = True
        ' Insets the control by one pixel on each side so the grid lines stay visible; a cell at
        ' (100,40) sized 200x70 gets the control at (101,41) sized 198x68.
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
        ' The cell is always read-only, so the grid never opens a text editor for it; changes go
        ' through the hosted control's dialog.
        Me.ReadOnly = True
    End Sub

    Public Sub ApplyFormats(item As ItemBase) Implements IPJCellInterface.ApplyFormats
        ' DirectCast throws InvalidCastException for any item that is not an EmailItem; setting
        ' Item also refreshes the control's fields.
        EditControl.Item = DirectCast(item, EmailItem)
    End Sub

    Protected Overrides Function GetPreferredSize(graphics As Graphics, cellStyle As DataGridViewCellStyle, rowIndex As Integer, constraintSize As Size) As Size
        Dim sz As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        ' Adds 49 pixels to the base preferred height so the row is taller than a plain text row.
        sz.Height += 49
        Return sz
    End Function

    ''' <summary>
    ''' Only delegates to the base class; the override exists to satisfy IPJCellInterface.SetValue.
    ''' </summary>
    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function

End Class
