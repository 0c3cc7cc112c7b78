''' <summary>
''' A project item whose choices are kept as one string under the CHOICES named value. Clone passes
''' the current base fields, including extra info, to a new instance.
''' </summary>
Public Class ChoiceItem
    Inherits ItemBase

    Public Property Choices As String
        Get
            Dim s As String = NamedValues("CHOICES")
            ' Gives back an empty string rather than Nothing when no choices are stored, so
            ' callers need no null check.
            If s Is Nothing Then Return String.Empty
            Return s
        End Get
        Set(value As String)
            NamedValues("CHOICES") = value
        End Set
    End Property
    Public Sub New(ParentProject As Project, Id As Guid, ParentId As Guid, ILabel As String, IValue As String, ISort As Integer, IEnabled As PreReqEvalResult, IReqOr As Boolean, IExtraInfo As String, DL As PJDAL)
        MyBase.New(ParentProject, Id, ParentId, ItemType.ChoiceItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Sub

    Public Overrides Function Clone() As ItemBase
        Return New ChoiceItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function
End Class
