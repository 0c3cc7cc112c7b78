''' <summary>
''' Represents a phase item that carries no value: IValue is overridden with a private field that
''' only accepts Nothing or an empty string.
''' </summary>
Public Class PhaseItem
    Inherits ItemBase

    Private mIValue As String
    Public Overrides Property IValue As String
        Get
            Return mIValue
        End Get
        Set(value As String)
            ' Any other text is passed to ThrowInvalidDataEx before the field is written.
            If value IsNot Nothing AndAlso value <> String.Empty Then
                ThrowInvalidDataEx("IValue")
            End If
            mIValue = value
        End Set
    End Property

    Public Sub New(
                  ParentProject As Project,
                  Id As Guid,
                  ParentId As Guid,
                  ILabel As String,
                  ISort As Integer,
                  IEnabled As PreReqEvalResult,
                  IReqOr As Boolean,
                  DL As PJDAL)
        ' Value and extra info are always passed as Nothing.
        MyBase.New(ParentProject, Id, ParentId, ItemType.PhaseItem, ILabel, Nothing, ISort, IEnabled, IReqOr, Nothing, DL)
    End Sub

    Public Overrides Function Clone() As ItemBase
        Return New PhaseItem(ParentProject, Id, ParentId, ILabel, ISort, IEnabled, IReqOr, DL)
    End Function
End Class
