' Text cell that shows an item's prerequisite status. ApplyStyles stores the item, counts its
' prerequisites from the parent project and applies the enabled styling. The item's EnabledChanged
' event then reruns that styling and recounts. Painting adds a blue check or a stop icon at the
' right edge only when the item has prerequisites, choosing between them by the item's evaluated
' enabled state. The normal and italic fonts are shared by all instances and are captured from the
' first cell styled while an inherited style is available.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows.Forms.DataGridViewElementStates
Imports ObraVan


Public Class LabelCell
    Inherits DataGridViewTextBoxCell
    Implements IPJCellInterface


    ''' <summary>
    ''' Shared by every LabelCell and filled once in ApplyStyles; until then OnEnabledChanged
    ''' changes nothing.
    ''' </summary>
    Private Shared OriginalFont As Font = Nothing
    Private Shared OriginalForeColor As Color
    Private Shared DisabledFont As Font = Nothing
    Private Shared DisabledColor As Color

    ''' <summary>
    ''' WithEvents, so reassigning it in ApplyStyles moves the EnabledChanged subscription to the
    ''' new item.
    ''' </summary>
    Private WithEvents MyItem As ItemBase = Nothing
    Public Property PreReqCount As Integer = 0

    Protected Overrides Sub OnEnter(rowIndex As Integer, throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
    End Sub

    Public Sub ApplyStyles(item As ItemBase) Implements IPJCellInterface.ApplyStyles
        Style.WrapMode = DataGridViewTriState.True
        ' Only the first cell whose InheritedStyle is available sets the shared fonts and colours;
        ' later cells reuse them.
        If OriginalFont Is Nothing AndAlso InheritedStyle IsNot Nothing Then
            OriginalFont = InheritedStyle.Font
            OriginalForeColor = InheritedStyle.ForeColor
            DisabledFont = New Font(OriginalFont, FontStyle.Italic)
            DisabledColor = Color.DarkSlateGray
        End If
        MyItem = item
        If (MyItem IsNot Nothing) AndAlso (MyItem.ParentProject IsNot Nothing) Then
            PreReqCount = MyItem.ParentProject.PreReqList(MyItem).Count
        End If
        UpdateEnabled()
    End Sub

    Public Sub ApplyFormats(item As ItemBase) Implements IPJCellInterface.ApplyFormats
    End Sub

    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function

    Public Sub UpdateEnabled()
        ' Runs, through UIHelper, the same OnEnabledChanged handler that the item's EnabledChanged
        ' event calls.
        UIHelper.OnEnabledChanged(MyItem, New UIHelper.OnEnabledChangedSub(AddressOf OnEnabledChanged))
    End Sub

    Protected Overrides Sub PaintErrorIcon(graphics As Graphics, clipBounds As Rectangle, cellValueBounds As Rectangle, errorText As String)
        MyBase.PaintErrorIcon(graphics, clipBounds, cellValueBounds, errorText)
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
        ' An icon is drawn only when there are prerequisites and an item: a blue check when
        ' IEnabled is PRTrue, and a stop icon for any other result; otherwise the cell paints
        ' plainly.
        If (PreReqCount > 0) AndAlso (MyItem IsNot Nothing) AndAlso (MyItem.IEnabled = PreReqEvalResult.PRTrue) Then
            PaintWithIcon(My.Resources.BlueCheckIcon, graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue,
                           errorText, cellStyle, advancedBorderStyle, paintParts)
        ElseIf (PreReqCount > 0) AndAlso (MyItem IsNot Nothing) Then
            PaintWithIcon(My.Resources.StopIcon, graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue,
                           errorText, cellStyle, advancedBorderStyle, paintParts)
        Else
            MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue,
                           errorText, cellStyle, advancedBorderStyle, paintParts)
        End If
    End Sub

    Protected Sub PaintWithIcon(
        icon As Icon,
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
        ' The error icon part is left out of the base paint; the status icon takes the right edge
        ' instead.
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue,
                           errorText, cellStyle, advancedBorderStyle, paintParts And Not DataGridViewPaintParts.ErrorIcon)
        With graphics
            Dim state As GraphicsState = .Save()
            ' A 16×16 square 4 pixels in from the right edge and centred vertically: for Top 10
            ' and Height 30, y is 10 + 15 − 8 = 17.
            Dim rect As Rectangle = New Rectangle(cellBounds.Right - 20, cellBounds.Top + cellBounds.Height \ 2 - 8, 16, 16)
            Dim cellBackColor As Color
            ' The background under the icon uses the selection colour when the cell is selected,
            ' so the square blends with the painted cell.
            If (cellState And Selected) = Selected Then
                cellBackColor = cellStyle.SelectionBackColor
            Else cellBackColor = cellStyle.BackColor
            End If
            .SetClip(clipBounds)
            Using cellBackGroundBrush As SolidBrush = New SolidBrush(cellBackColor)
                .FillRectangle(cellBackGroundBrush, rect)
            End Using

            .DrawIcon(icon, rect)
            ' Restore undoes the SetClip above, leaving the grid's Graphics as it was.
            .Restore(state)
        End With
    End Sub

    Private Sub OnEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        If OriginalFont IsNot Nothing Then
            If (MyItem IsNot Nothing) AndAlso (MyItem.ParentProject IsNot Nothing) Then
                PreReqCount = MyItem.ParentProject.PreReqList(MyItem).Count
            End If
            With Style
                ' Every result except PRFalse is passed as enabled; when UIHelper reports the cell
                ' read-only it gets the italic dark slate gray look, otherwise the captured
                ' original font and colour.
                If UIHelper.CellIsReadOnly(MyItem, Not (enabled = PreReqEvalResult.PRFalse), DataGridView) Then
                    .Font = DisabledFont
                    .ForeColor = DisabledColor
                Else
                    .Font = OriginalFont
                    .ForeColor = OriginalForeColor
                End If
            End With
        End If
    End Sub

End Class
