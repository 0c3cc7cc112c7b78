''' <summary>
''' Text cell that hosts a LocationEditControl drawn over its own bounds. Enter, Leave, editing and
''' clearing are forwarded to that control.
''' </summary>
Public Class LocationCell
    Inherits System.Windows.Forms.DataGridViewTextBoxCell
    Implements IPJCellInterface


    ''' <summary>
    ''' Each cell owns exactly one control, created in the constructor and disposed with the cell.
    ''' </summary>
    Private ReadOnly EditControl As LocationEditControl = Nothing
    Private EditControlAdded As Boolean

    ''' <summary>
    ''' Passes OnLeave call to EditControl
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="throughMouseClick"></param>
    Protected Overrides Sub OnLeave(rowIndex As Integer, throughMouseClick As Boolean)
        MyBase.OnLeave(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            EditControl.EditControl_Leave(Me, New System.EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Passes OnEnter call to EditControl
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="throughMouseClick"></param>
    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
        If EditControl IsNot Nothing Then
            EditControl.EditControl_Enter(Me, New System.EventArgs)
        End If
    End Sub

    Public Sub New(ByVal pmc As ProjectManagerControl)
        MyBase.New()
        Me.EditControl = New LocationEditControl(pmc)
        Me.EditControl.Cell = Me
    End Sub

    ''' <summary>
    ''' Public API to allow parent row BeginEdit method to initiate cell editing.
    ''' Sets focus to the EditControl
    ''' </summary>
    Public Sub BeginEdit()
        If EditControl IsNot Nothing Then
            Me.EditControl.BeginEdit(Me, New System.EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Clear the cell value and repopulate the Edit control.
    ''' </summary>
    Public Sub ClearEditControl()
        If EditControl IsNot Nothing Then
            Me.EditControl.ClearContents()
        End If

    End Sub

    Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle,
                                  rowIndex As Integer, cellState As DataGridViewElementStates,
                                  value As Object, formattedValue As Object, errorText As String,
                                  cellStyle As DataGridViewCellStyle,
                                  advancedBorderStyle As DataGridViewAdvancedBorderStyle,
                                  paintParts As DataGridViewPaintParts)

        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)

        ' The grid is not known at construction, so the control is added to the grid's Controls on
        ' the first paint, and only once.
        If Not EditControlAdded Then
            EditControlAdded = True
            If Me.DataGridView IsNot Nothing Then
                EditControl.EditingControlDataGridView = Me.DataGridView
            End If
            Me.DataGridView.Controls.Add(EditControl)
        End If
        ' The grid hides the control when it scrolls (MainProjectForm); each repaint shows it again.
        EditControl.Visible = True

        ' Leaves a 1-pixel margin inside the cell. A cell at (100,40) sized 200x30 gives the
        ' control (101,41) and 198x28.
        EditControl.Location = New Point(cellBounds.Location.X + 1, cellBounds.Location.Y + 1)
        EditControl.Size = New Size(cellBounds.Size.Width - 2, cellBounds.Size.Height - 2)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso Not (Me.EditControl Is Nothing) Then Me.EditControl.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Item should have already been assigned to the cell Tag property.
    ''' </summary>
    ''' <param name="item"></param>
    Public Sub ApplyStyles(ByVal item As ItemBase) Implements IPJCellInterface.ApplyStyles
        ' Read-only, so the grid never opens its own text editor over the hosted control.
        Me.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Item should have already been assigned to the cell Tag property.
    ''' </summary>
    ''' <param name="item"></param>
    Public Sub ApplyFormats(ByVal item As ItemBase) Implements IPJCellInterface.ApplyFormats
        ' A non-null item that is not a LocationItem throws InvalidCastException. Nothing is
        ' passed on as Nothing.
        EditControl.Item = CType(item, LocationItem)
    End Sub

    Protected Overrides Function GetPreferredSize(graphics As Graphics, cellStyle As DataGridViewCellStyle, rowIndex As Integer, constraintSize As Size) As Size
        Dim preferredSize As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        ' Adds 22 pixels for the hosted control, so a 20-pixel text height becomes 42.
        preferredSize.Height += 22
        Return preferredSize
    End Function

    ''' <summary>
    ''' Sets the cell value through the base cell.
    ''' </summary>
    ''' <param name="rowIndex"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function

End Class
