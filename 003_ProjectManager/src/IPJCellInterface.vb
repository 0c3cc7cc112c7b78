''' <summary>
''' Contract for grid cells that take their styles, formats and values from an item.
''' </summary>
Public Interface IPJCellInterface

    Sub ApplyStyles(item As ItemBase)
    Sub ApplyFormats(item As ItemBase)
    Function SetValue(rowIndex As Integer, value As Object) As Boolean

End Interface
