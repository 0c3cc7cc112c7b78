''' <summary>
''' A project item typed as a date item. Its constructor always passes Nothing as extra info, and
''' Clone builds a new instance from the current base fields.
''' </summary>
Public Class DateItem
    Inherits ItemBase

    Public Sub New(ParentProject As Project, Id As Guid, ParentId As Guid, ILabel As String, IValue As String, ISort As Integer, IEnabled As PreReqEvalResult, IReqOr As Boolean, DL As PJDAL)
        MyBase.New(ParentProject, Id, ParentId, ItemType.DateItem, ILabel, IValue, ISort, IEnabled, IReqOr, Nothing, DL)
    End Sub

    Public Overrides Function Clone() As ItemBase
        Return New DateItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, DL)
    End Function
End Class
