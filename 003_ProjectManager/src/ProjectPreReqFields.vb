''' <summary>
''' Column names for stored prerequisite rows, one constant per column.
''' </summary>
Public Structure ProjectPreReqFields
    Public Const ITEMID As String = "ItemId"
    Public Const RITEMID As String = "RItemId"
    Public Const RSORT As String = "RSort"
    Public Const ROPERATOR As String = "ROperator"
    Public Const RNOT As String = "RNot"
    Public Const RVALUE As String = "RValue"
End Structure
