''' <summary>
''' Represents a location step: UpdateLocation stores the chosen id in CustomerId and the display
''' name in IValue, both kept in the base item's storage.
''' </summary>
Public Class LocationItem
    Inherits ItemBase

    Public Sub UpdateLocation(id As Guid, name As String)
        ' With an empty id the name argument is ignored and IValue is cleared; unlike
        ' JobItem.UpdateJob, no change event is raised and values are written even when unchanged.
        CustomerId = id
        Select Case id
            Case Is = Nothing
                IValue = Nothing
            Case Else
                IValue = name
        End Select
    End Sub
    Public Property CustomerId As Guid
        Get
            Return My.Globals.StringToGuid(CStr(My.Globals.Nz(NamedValues("CUSTOMERID"), "")))
        End Get
        Set(value As Guid)
            ' Guid.Empty is written as Nothing, so an unset location and an empty id are stored
            ' alike.
            Select Case value
                Case Nothing
                    NamedValues("CUSTOMERID") = Nothing
                Case Else
                    NamedValues("CUSTOMERID") = value.ToString
            End Select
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
        MyBase.New(ParentProject, Id, ParentId, ItemType.LocationItem, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Sub

    Public Overrides Function Clone() As ItemBase
        Return New LocationItem(ParentProject, Id, ParentId, ILabel, IValue, ISort, IEnabled, IReqOr, IExtraInfo, DL)
    End Function

End Class
