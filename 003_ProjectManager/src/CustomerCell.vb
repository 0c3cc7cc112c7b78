' A read-only text cell that hosts a CustomerEditControl as a child control of the grid instead of
' using the grid's own editing. The constructor creates the control and links it back to this
' cell. The first Paint adds it to the grid's Controls, and every Paint moves it over the cell.
' Enter and Leave are forwarded to the control with the cell as sender. ApplyFormats hands the
' row's item to the control, which carries out customer selection.
Imports SSDB

Public Class CustomerCell
    Inherits DataGridViewTextBoxCell
    Implements IPJCellInterface
    ''' <summary>
    ''' Created and owned by this cell, and disposed in Dispose.
    ''' </summary>
    Private ReadOnly EditControl As CustomerEditControl = Nothing

    ''' <summary>
    ''' Set on the first Paint so the control is added to the grid's Controls only once.
    ''' </summary>
    Private EditControlAdded As Boolean
    Protected Overrides Sub OnLeave(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnLeave(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            ' Passing Me as sender lets the control's type-name check recognise a call from the
            ' cell and restore its default colours.
            EditControl.EditControl_Leave(Me, New EventArgs)
        End If

    End Sub
    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)

        If EditControl IsNot Nothing Then
            EditControl.EditControl_Enter(Me, New EventArgs)
        End If
    End Sub


    Public Sub New(ByVal pmc As ProjectManagerControl)
        EditControl = New CustomerEditControl(pmc)
        EditControl.Cell = Me

    End Sub

    Public Sub BeginEdit()
        If EditControl IsNot Nothing Then
            ' Opens the control's customer picker, just as clicking its select button does.
            EditControl.BeginEdit(Me, New EventArgs)
        End If
    End Sub

    Public Sub ClearEditControl()
        If EditControl IsNot Nothing Then
            EditControl.ClearContents()
        End If
    End Sub

    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal cellBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal cellState As System.Windows.Forms.DataGridViewElementStates, ByVal value As Object, ByVal formattedValue As Object, ByVal errorText As String, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal advancedBorderStyle As System.Windows.Forms.DataGridViewAdvancedBorderStyle, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        If Not EditControlAdded Then
            EditControlAdded = True
            If Me.DataGridView IsNot Nothing Then EditControl.EditingControlDataGridView = Me.DataGridView
            Me.DataGridView.Controls.Add(EditControl)
        End If
        ' The grid hides the control when it scrolls (MainProjectForm); each repaint shows it again.
        EditControl.Visible = True
        ' Inset by one pixel on each side so the cell border stays visible; e.g. bounds at (10,20)
        ' sized 100x30 place the control at (11,21) sized 98x28.
        EditControl.Location = New Point(cellBounds.Location.X + 1, cellBounds.Location.Y + 1)
        EditControl.Size = New Size(cellBounds.Size.Width - 2, cellBounds.Size.Height - 2)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso EditControl IsNot Nothing Then EditControl.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Public Sub ApplyStyles(ByVal item As ItemBase) Implements IPJCellInterface.ApplyStyles
        ' Read-only, so the grid never opens its own text editor here; changes go through the
        ' hosted control.
        Me.ReadOnly = True
    End Sub

    Public Sub ApplyFormats(ByVal item As ItemBase) Implements IPJCellInterface.ApplyFormats
        EditControl.Item = item
    End Sub

    Protected Overrides Function GetPreferredSize(ByVal graphics As System.Drawing.Graphics, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As System.Drawing.Size) As System.Drawing.Size
        Dim rtn As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        ' Adds 22 pixels to the text-based height so the row is tall enough for the hosted
        ' control.
        rtn.Height += 22
        Return rtn
    End Function

    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function
End Class
