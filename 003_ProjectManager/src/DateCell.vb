' A text cell holding a Date for a date item, edited with a DateEditControl. ApplyFormats stores
' the item and sets the short-date format, and ApplyStyles ties the read-only state to the item's
' enabled changes. SetValue turns date strings into Date values. InitializeEditingControl makes
' sure the editor always starts from a valid date.
Imports SSDB.HelperClasses
Imports SSDB

Public Class DateCell
    Inherits DataGridViewTextBoxCell
    Implements IPJCellInterface

    Private WithEvents MyItem As ItemBase = Nothing

    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
    End Sub

    Public Sub ApplyStyles(ByVal item As ItemBase) Implements IPJCellInterface.ApplyStyles
        ' Uses MyItem, which only ApplyFormats assigns, so it subscribes to whatever item
        ' ApplyFormats last stored.
        UIHelper.OnEnabledChanged(MyItem, AddressOf OnEnabledChanged)
    End Sub

    Public Sub ApplyFormats(ByVal item As ItemBase) Implements IPJCellInterface.ApplyFormats
        MyItem = item
        ' "d" is the current culture's standard short-date pattern.
        Me.Style.Format = "d"
    End Sub

    Private Sub OnEnabledChanged(ByVal enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        Me.ReadOnly = UIHelper.CellIsReadOnly(MyItem, (enabled <> PreReqEvalResult.PRFalse), Me.DataGridView)
    End Sub

    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean Implements IPJCellInterface.SetValue
        ' Strings that Extensions.IsDate accepts are stored as Date to match ValueType; any other
        ' value is stored unchanged.
        If value IsNot Nothing AndAlso Extensions.IsDate(CStr(value)) Then
            value = CType(value, Date)
        End If
        Return MyBase.SetValue(rowIndex, value)
    End Function

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        Dim dec As DateEditControl = TryCast(Me.DataGridView.EditingControl, DateEditControl)

        ' A missing or unparsable value is replaced with today's date before the editor reads it,
        ' so the Date conversion below succeeds.
        If Not Extensions.IsDate(CStr(Me.Value)) Then
            Me.Value = DefaultNewRowValue
        End If

        If dec IsNot Nothing Then
            dec.Value = CType(Me.Value, Date)
            ' Caps the editor at 100 pixels wide, the same width GetPreferredSize reports.
            dec.MaximumSize = New Size(100, dec.Height)
        End If
    End Sub

    Protected Overrides Function GetPreferredSize(ByVal graphics As System.Drawing.Graphics, ByVal cellStyle As System.Windows.Forms.DataGridViewCellStyle, ByVal rowIndex As Integer, ByVal constraintSize As System.Drawing.Size) As System.Drawing.Size
        Dim rtn As Size = MyBase.GetPreferredSize(graphics, cellStyle, rowIndex, constraintSize)
        rtn.Height += 5
        ' Width is fixed at 100 whatever the content, and height gains 5 pixels.
        rtn.Width = 100
        Return rtn
    End Function
    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            Return GetType(DateEditControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As System.Type
        Get
            Return GetType(Date)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            ' Today at midnight, since Date.Now.Date drops the time part.
            Return Date.Now.Date
        End Get
    End Property
End Class
