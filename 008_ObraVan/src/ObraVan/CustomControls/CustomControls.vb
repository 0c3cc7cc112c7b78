' Small WinForms controls. ImageButton is a PictureBox that shows a translucent highlight and a
' one-pixel border while the mouse is over it. ToggleButton adds an on/off state, shown as a
' FixedSingle border and flipped on click. ToggleButtonGroup takes over its buttons' clicks so
' that exactly one stays toggled, and raises SelectedIndexChanged. MultiColumnComboBox owner-draws
' ListViewItem entries in columns and widens its drop-down to fit them. The highlight colours are
' read from the Shared fields of CustomColors at paint time, so changing those fields changes
' every button.
Namespace ObraVan.CustomControls

''' <summary>
''' Shared mutable colours in FromArgb(alpha, red, green, blue) order; ButtonHilight has alpha 200,
''' so the parent shows faintly through the hover background.
''' </summary>
Public Class CustomColors
    Public Shared ButtonHilight As Color = Color.FromArgb(200, 255, 197, 21)
    Public Shared ButtonHilightBorder As Color = Color.FromArgb(255, 121, 167, 227)
    Public Shared BorderColor As Color = Color.FromArgb(255, 121, 167, 227)
    Public Shared LabelColor As Color = Color.FromArgb(255, 32, 77, 137)
End Class

Public Class ImageButton
    Inherits PictureBox

    ''' <summary>
    ''' True only while the mouse is inside the control; OnPaintBackground reads it to decide
    ''' whether to draw the hover border.
    ''' </summary>
    Private m_Hilight As Boolean = False

    Public Sub New(ByVal pImage As System.Drawing.Image)
        Me.Image = pImage
        Me.Padding = New Padding(0)
        Me.Margin = New Padding(2)
        ' CenterImage shows the image at its own size in the middle of the control, without
        ' scaling or clipping to fit.
        Me.SizeMode = PictureBoxSizeMode.CenterImage
        Me.Cursor = Cursors.Hand
        Me.BackColor = Color.Transparent
    End Sub

    Private Sub ImageButton_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        ' Changing BackColor invalidates the control, so the highlight and the border from
        ' OnPaintBackground appear without an explicit refresh.
        Me.BackColor = CustomColors.ButtonHilight
        m_Hilight = True
    End Sub

    Private Sub ImageButton_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        Me.BackColor = Color.Transparent
        m_Hilight = False
    End Sub

    ''' <summary>
    ''' The border is drawn only when BorderStyle is None, so a toggled ToggleButton (FixedSingle)
    ''' keeps its built-in border instead. Right and Bottom lie one pixel outside the client area,
    ''' hence the -1: for a 24x24 client the lines run from 0 to 23.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If m_Hilight = True AndAlso Me.BorderStyle = BorderStyle.None Then
            Dim client As Rectangle = Me.ClientRectangle
            Dim pen As New Pen(CustomColors.ButtonHilightBorder)
            e.Graphics.DrawLine(pen, client.Left, client.Top, client.Right - 1, client.Top)
            e.Graphics.DrawLine(pen, client.Left, client.Top, client.Left, client.Bottom - 1)
            e.Graphics.DrawLine(pen, client.Left, client.Bottom - 1, client.Right - 1, client.Bottom - 1)
            e.Graphics.DrawLine(pen, client.Right - 1, client.Top, client.Right - 1, client.Bottom - 1)
            pen.Dispose()
        End If
    End Sub

End Class

Public Class ToggleButton
    Inherits ImageButton

    ''' <summary>
    ''' Plain state flag; the Toggled setter keeps BorderStyle matching it.
    ''' </summary>
    Private m_Toggled As Boolean = False

    Public Sub New(ByVal pImage As System.Drawing.Image)
        MyBase.New(pImage)
    End Sub

    Public Property Toggled As Boolean
        Get
            Return m_Toggled
        End Get
        Set(value As Boolean)
            m_Toggled = value
            If m_Toggled = True Then
                Me.BorderStyle = BorderStyle.FixedSingle
            Else
                Me.BorderStyle = BorderStyle.None
            End If
        End Set
    End Property

    ''' <summary>
    ''' Wired by Handles when the button is created, so a standalone ToggleButton flips on every
    ''' click.
    ''' </summary>
    Private Sub ToggleButton_Click(sender As Object, e As EventArgs) Handles Me.Click
        Me.Toggled = Not Me.Toggled
    End Sub

    ''' <summary>
    ''' Lets a ToggleButtonGroup detach the self-toggling click so that only the group decides the
    ''' state.
    ''' </summary>
    Public Sub Remove_Click_Handler()
        RemoveHandler Me.Click, AddressOf ToggleButton_Click
    End Sub

End Class

''' <summary>
''' Makes a set of ToggleButtons act like radio buttons. A button's index is the order in which Add
''' was called.
''' </summary>
Public Class ToggleButtonGroup
    Private m_Buttons As New List(Of ToggleButton)
    ''' <summary>
    ''' -1 means nothing is selected; passing -1 to toggle_Buttons untoggles every button.
    ''' </summary>
    Private m_SelectedIndex As Integer = -1

    Public Event SelectedIndexChanged(sender As Object, e As EventArgs)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub Add(ByVal pToggleButton As ToggleButton)
        ' The button's own handler must be removed first; otherwise it would also flip Toggled on
        ' each click and fight the group's state.
        pToggleButton.Remove_Click_Handler()
        AddHandler pToggleButton.Click, AddressOf btn_Click
        m_Buttons.Add(pToggleButton)
    End Sub

    ''' <summary>
    ''' Clicking the button that is already toggled does nothing, so the user cannot clear the
    ''' selection. For example, with three buttons and index 1 selected, clicking button 2 toggles
    ''' it, untoggles buttons 0 and 1, and raises the event because the index changed.
    ''' </summary>
    Private Sub btn_Click(sender As Object, e As EventArgs)
        Dim btn As ToggleButton = CType(sender, ToggleButton)
        If btn.Toggled Then
            Return
        End If
        Dim index As Integer = m_Buttons.IndexOf(btn)
        Dim change_me As Boolean = (m_SelectedIndex <> index)
        m_SelectedIndex = index
        toggle_Buttons(index)
        If change_me Then
            RaiseEvent SelectedIndexChanged(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Setting the index from code does not raise SelectedIndexChanged and does no range check; a
    ''' value outside the list simply untoggles every button.
    ''' </summary>
    Public Property SelectedIndex As Integer
        Get
            Return m_SelectedIndex
        End Get
        Set(value As Integer)
            m_SelectedIndex = value
            toggle_Buttons(value)
        End Set
    End Property

    ''' <summary>
    ''' Toggled is written only when it differs, so buttons that are already correct are not
    ''' touched.
    ''' </summary>
    Private Sub toggle_Buttons(ByVal pNewIndex As Integer)
        For I As Integer = 0 To m_Buttons.Count - 1
            If I = pNewIndex Then
                If m_Buttons(I).Toggled = False Then
                    m_Buttons(I).Toggled = True
                End If
            Else
                If m_Buttons(I).Toggled = True Then
                    m_Buttons(I).Toggled = False
                End If
            End If
        Next
    End Sub

End Class


''' <summary>
''' Pairs display text with a value; ComboBox shows the ToString result as the item text.
''' </summary>
Public Class ComboBoxItem
    Private m_Text As String
    Private m_Value As Object = Nothing

    Public Sub New(ByVal pText As String, ByVal pValue As Object)
        m_Text = pText
        m_Value = pValue
    End Sub

    Public Overrides Function ToString() As String
        Return m_Text
    End Function

    ''' <summary>
    ''' Returns 0 when there is no value; otherwise CInt converts it, which throws
    ''' InvalidCastException for a value such as non-numeric text.
    ''' </summary>
    Public ReadOnly Property IntValue As Integer
        Get
            If m_Value Is Nothing Then Return 0
            Return CInt(m_Value)
        End Get
    End Property

End Class

Public Class MultiColumnComboBox
    Inherits ComboBox

    ''' <summary>
    ''' ColumnWidths is indexed by column number, but entry 0 is never read because the first column
    ''' always takes the control's full width, so the list needs at least Columns entries.
    ''' </summary>
    Public Columns As Integer = 1
    Public ColumnWidths As New List(Of Integer)

    Public Sub New()
        MyBase.New()
        ' OwnerDrawFixed makes OnDrawItem paint every item at the fixed 18-pixel ItemHeight.
        DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        ItemHeight = 18
        AutoCompleteSource = AutoCompleteSource.ListItems
        AutoCompleteMode = AutoCompleteMode.SuggestAppend
    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' Items are expected to be ListViewItems. Any exception, such as an item of another type, too
    ''' few SubItems or ColumnWidths entries, or an Index of -1, falls to the Catch, which draws
    ''' plain text instead.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(e As System.Windows.Forms.DrawItemEventArgs)
        e.DrawBackground()
        e.DrawFocusRectangle()

        Dim box As System.Windows.Forms.ListViewItem
        Dim rectangle As Rectangle = e.Bounds

        Try
            box = CType(Me.Items(e.Index), ListViewItem)
            If Columns < 2 Then
                Using brush As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(box.Text, e.Font, brush, rectangle.Left, rectangle.Top)
                End Using
            Else
                Dim vsbw As Integer = CInt(IIf(Items.Count > MaxDropDownItems, System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 0))
                ' X position of the next column. For example, with Left 0, Width 150, Columns 3
                ' and ColumnWidths {0, 80, 60}, the columns start at 0, 150 and 230, and
                ' separators are drawn at 148 and 228.
                Dim width As Integer = rectangle.Left
                For I As Integer = 0 To Columns - 1
                    Using brush As New SolidBrush(e.ForeColor)
                        e.Graphics.DrawString(box.SubItems(I).Text, e.Font, brush, width, rectangle.Top)
                    End Using
                    If I = 0 Then
                        width += Me.Width
                    Else
                        width += ColumnWidths(I)
                    End If
                    If I < Columns - 1 Then
                        e.Graphics.DrawLine(Pens.LightGray, width - 2, rectangle.Top, width - 2, rectangle.Bottom)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Index is -1 when the control paints its edit area with no item selected, so the
            ' control's Text is drawn instead.
            If e.Index <> -1 Then
                e.Graphics.DrawString(Items(e.Index).ToString, e.Font, New SolidBrush(e.ForeColor), rectangle.Left, rectangle.Top)
            Else
                e.Graphics.DrawString([Text], e.Font, New SolidBrush(e.ForeColor), rectangle.Left, rectangle.Top)
            End If
        End Try

        ' The base call raises the DrawItem event for any external handlers after the custom
        ' drawing.
        MyBase.OnDrawItem(e)
    End Sub

    ''' <summary>
    ''' The drop-down starts at the control's width and is widened only for multiple columns. For
    ''' example, Width 150, ColumnWidths {0, 80, 60}, 10 items with MaxDropDownItems 8 and a
    ''' 17-pixel scrollbar give required_width 17 + 150 + 80 + 60 = 307, so DropDownWidth becomes
    ''' 307 + 17 = 324.
    ''' </summary>
    Protected Overrides Sub OnDropDown(e As System.EventArgs)
        DropDownWidth = Me.Width
        If Columns > 1 Then
            Dim width As Integer = CInt(IIf(Items.Count > MaxDropDownItems, System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 0))
            Dim required_width As Integer = width
            For I As Integer = 0 To Columns - 1
                If I = 0 Then
                    required_width += Me.Width
                Else
                    required_width += ColumnWidths(I)
                End If
            Next
            If required_width > DropDownWidth Then
                DropDownWidth = required_width + width
            End If
        End If
        MyBase.OnDropDown(e)
    End Sub

#End Region

End Class

End Namespace
