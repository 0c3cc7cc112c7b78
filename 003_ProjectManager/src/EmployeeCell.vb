' Grid cell that hosts its own EmployeeEditControl instead of the grid's usual editor. Each cell
' builds its control in the constructor, adds it to the grid's Controls on the first paint, and
' moves it over the cell bounds on every paint. Focus, begin-edit and clear calls are forwarded to
' that control. ApplyFormats hands the control the row's item, while the cell itself is kept
' read-only.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Public Class EmployeeCell
    Inherits DataGridViewTextBoxCell
    Implements IPJCellInterface

    Private ReadOnly EditControl As EmployeeEditControl = Nothing
    ''' <summary>
    ''' Set on the first Paint so the control is added to the grid only once.
    ''' </summary>
    Private EditControlAdded As Boolean

    Protected Overrides Sub OnLeave(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnLeave(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            ' Forwards the cell's loss of focus to the control's Leave handler; OnEnter does the
            ' same for Enter.
            EditControl.EditControl_Leave(Me, New EventArgs())
        End If
    End Sub

    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            EditControl.EditControl_Enter(Me, New EventArgs())
        End If
    End Sub

    Public Sub New(pmc As ProjectManagerControl)
        Me.EditControl = New EmployeeEditControl(pmc)
        Me.EditControl.Cell = Me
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

    Protected Overrides Sub Paint(
        ByVal graphics As Graphics,
        ByVal clipBounds As Rectangle,
        ByVal cellBounds As Rectangle,
        ByVal rowIndex As Integer,
        ByVal cellState As DataGridViewElementStates,
        ByVal value As Object,
        ByVal formattedValue As Object,
        ByVal errorText As String,
        ByVal cellStyle As DataGridViewCellStyle,
        ByVal advancedBorderStyle As DataGridViewAdvancedBorderStyle,
        ByVal paintParts As DataGridViewPaintParts
    )
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
        If Not Me.EditControlAdded Then
            Me.EditControlAdded = True
            If Me.DataGridView IsNot Nothing Then EditControl.EditingControlDataGridView = Me.DataGridView
            ' Add the control to the DataGridView's Controls collection if it hasn't already been added
            Me.DataGridView.Controls.Add(EditControl)
        End If
        ' The grid hides the control when it scrolls (MainProjectForm); each repaint shows it again.
        EditControl.Visible = True

        ' Position the editing control over the cell
        EditControl.Location = New Point(cellBounds.Location.X + 1, cellBounds.Location.Y + 1)
        ' Inset by one pixel on each side so the cell's border stays uncovered: a 100×24 cell at
        ' (50,30) gives a 98×22 control at (51,31).
        EditControl.Size = New Size(cellBounds.Size.Width - 2, cellBounds.Size.Height - 2)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso Me.EditControl IsNot Nothing Then
            ' Disposes the hosted control together with the cell, since the cell created it.
            Me.EditControl.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Sub ApplyStyles(item As ItemBase) Implements IPJCellInterface.ApplyStyles
        ' Read-only keeps the grid from opening its text-box editor; input goes through the hosted
        ' control instead.
        Me.ReadOnly = True
    End Sub

    Public Sub ApplyFormats(item As ItemBase) Implements IPJCellInterface.ApplyFormats
        Me.EditControl.Item = item
    End Sub

    Protected Overrides Function GetPreferredSize(ByVal graphics As Graphics, ByVal cellStyle As DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As Size) As Size
        Dim preferredSize As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        ' Adds 22 pixels to the text-box cell's preferred height, so a base of 20 becomes 42 when
        ' rows autosize.
        preferredSize.Height = preferredSize.Height + 22
        Return preferredSize
    End Function

    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function

End Class
