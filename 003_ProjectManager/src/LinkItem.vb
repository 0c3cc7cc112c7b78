''' <summary>
''' Represents a link step whose visit marker is kept as text in NamedValues next to the link held
''' in IValue.
''' </summary>
Public Class LinkItem
    Inherits ItemBase

    Public Property LinkVisited As String
        Get
            ' A Nothing entry reads back as String.Empty.
            Dim val As String = NamedValues("LINKVISITED")
            If val Is Nothing Then
                Return String.Empty
            Else
                Return val
            End If
        End Get
        Set(value As String)
            NamedValues("LINKVISITED") = value
        End Set
    End Property
    Public Sub New(
                  ParentProject As Project,
                  Id As Guid,
                  ParentId As Guid,
                  ILabel As String,
                  IValue As String,
                  ISort As Integer,
                  IEnabled As PreReqEvalResult,
                  IReqOr As Boolean,
                  IExtraInfo As String,
                  DL As PJDAL)
        MyBase.New(ParentProject, Id, ParentId, ItemType.LinkItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
        ' The marker is reset after base construction, so every new instance, including one made
        ' by Clone, starts with LinkVisited reading as empty.
        LinkVisited = Nothing
    End Sub

    Public Overrides Function Clone() As ItemBase
        Return New LinkItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function

End Class
