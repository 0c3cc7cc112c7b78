' A combo-box grid cell bound to a choice item. ApplyFormats stores the item, checks its current
' value against the delimited choices string and loads the choices as the drop-down source.
' ApplyStyles subscribes to the stored item's enabled changes so the cell's read-only state
' follows it. The two shared helpers convert between the delimited string and an array.
Imports SSDB.HelperClasses
Imports SSDB

Public Class ComboBoxCell
    Inherits DataGridViewComboBoxCell
    Implements IPJCellInterface

    Private WithEvents MyItem As ItemBase = Nothing

    Protected Overrides Sub OnEnter(ByVal rowIndex As Integer, ByVal throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)

    End Sub

    Public Sub ApplyStyles(ByVal item As ItemBase) Implements IPJCellInterface.ApplyStyles
        Me.Style.WrapMode = DataGridViewTriState.True
        ' Uses MyItem rather than the item parameter, and only ApplyFormats assigns MyItem, so
        ' calling this before ApplyFormats passes Nothing.
        UIHelper.OnEnabledChanged(MyItem, AddressOf OnEnabledChanged)
    End Sub

    Public Sub ApplyFormats(ByVal item As ItemBase) Implements IPJCellInterface.ApplyFormats
        MyItem = item
        ' The item must be a ChoiceItem; this assignment converts it.
        Dim ci As ChoiceItem = item
        If Not String.IsNullOrEmpty(ci.IValue) Then
            Dim currentChoices() As String = ChoicesStringToStringArray(ci.Choices)
            ' A value not found among the choices is cleared on both the item and the cell; e.g.
            ' choices A and B with value C leaves both Nothing. An empty choices string also
            ' clears any value.
            If currentChoices Is Nothing OrElse Array.IndexOf(currentChoices, ci.IValue) < 0 Then
                ci.IValue = Nothing
                Me.Value = Nothing
            End If
        End If

        Dim choiceAry() As String = ChoicesStringToStringArray(ci.Choices)
        ' With no choices, the previous DataSource is kept.
        If choiceAry IsNot Nothing Then Me.DataSource = choiceAry
    End Sub

    Private Sub OnEnabledChanged(ByVal enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        Me.ReadOnly = UIHelper.CellIsReadOnly(MyItem, enabled <> PreReqEvalResult.PRFalse, Me.DataGridView)
    End Sub

    Public Overrides ReadOnly Property EditType() As System.Type
        Get
            Return GetType(ComboBoxEditControl)
        End Get
    End Property

    Public Shared Function ChoicesStringToStringArray(ByVal delimitedString As String) As String()
        If String.IsNullOrEmpty(delimitedString) Then
            Return Nothing

        End If

        ' StringSplitOptions.None keeps empty entries, so the array round-trips through
        ' ChoicesStringArrayToString.
        Dim arySplitString() As String = delimitedString.Split(NameValuePairs.SAFE_DELIMITER, StringSplitOptions.None)
        Return arySplitString
    End Function

    Public Shared Function ChoicesStringArrayToString(ByVal stringArray() As String) As String
        If stringArray Is Nothing Then Return Nothing
        Dim rtn As String = String.Empty
        Dim s As String
        Dim first As Boolean = True
        ' Joins with the same delimiter, e.g. {"A","B"} gives A, then the delimiter, then B; an
        ' empty array gives String.Empty.
        For Each s In stringArray
            If Not first Then rtn &= NameValuePairs.SAFE_DELIMITER
            rtn &= s
            first = False
        Next
        Return rtn
    End Function

    Protected Overrides Function SetValue(ByVal rowIndex As Integer, ByVal value As Object) As Boolean Implements IPJCellInterface.SetValue
        Return MyBase.SetValue(rowIndex, value)
    End Function

End Class
