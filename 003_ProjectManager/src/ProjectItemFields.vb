''' <summary>
''' Column names for a stored project item. They match the ItemBase constructor arguments of the
''' same names, such as Id, ParentId and IType.
''' </summary>
Public Structure ProjectItemFields
    Public Const ID As String = "Id"
    Public Const PARENTID As String = "ParentId"
    Public Const ITYPE As String = "IType"
    Public Const ILABEL As String = "ILabel"
    Public Const IVALUE As String = "IValue"
    Public Const ISORT As String = "ISort"
    Public Const IENABLED As String = "IEnabled"
    Public Const IREQOR As String = "IReqOr"
    Public Const IEXTRAINFO As String = "IExtraInfo"
End Structure
