' A grid check-box cell whose read-only state follows its bound item's enabled state, and which
' turns unparseable values into False. ApplyStyles binds the item and registers OnEnabledChanged,
' which recomputes ReadOnly from the result, the item and the grid.
Imports SSDB
Imports ObraVan

Public Class CheckCell
    Inherits DataGridViewCheckBoxCell
    Implements IPJCellInterface

    Private WithEvents MyItem As ItemBase = Nothing

    Protected Overrides Sub OnEnter(rowIndex As Integer, throughMouseClick As Boolean)
        MyBase.OnEnter(rowIndex, throughMouseClick)
    End Sub

    Public Sub ApplyStyles(item As ItemBase) Implements IPJCellInterface.ApplyStyles
        MyItem = item
        UIHelper.OnEnabledChanged(MyItem, AddressOf OnEnabledChanged)
    End Sub

    Public Sub ApplyFormats(item As ItemBase) Implements IPJCellInterface.ApplyFormats
    End Sub

    Private Sub OnEnabledChanged(enabled As PreReqEvalResult) Handles MyItem.EnabledChanged
        ' Only PRFalse counts as disabled; every other result is passed to UIHelper as enabled.
        Me.ReadOnly = UIHelper.CellIsReadOnly(MyItem, Not (enabled = PreReqEvalResult.PRFalse), Me.DataGridView)
    End Sub

    Protected Overrides Function SetValue(rowIndex As Integer, value As Object) As Boolean Implements IPJCellInterface.SetValue
        Dim parsed As Boolean
        ' Any value whose string form does not parse as a Boolean is stored as "False"; for
        ' example "1" fails TryParse and becomes "False", while "True" is kept.
        If Not Boolean.TryParse(CStr(value), parsed) Then
            value = Boolean.FalseString
        End If
        Return MyBase.SetValue(rowIndex, value)
    End Function
End Class
